' Finds where two AutoCAD lines or polylines cross and turns crossing points into lengths. The
' selection routines hide the palette, let the user pick objects, keep the first two of the wanted
' type and pass them to a pair-intersection helper inside one read transaction. The helpers call
' IntersectWith, show or store the points, and return 1 when at least one crossing exists and 0
' when there is none. Line_Intersect_general also leaves the crossing count in intersection and
' the first crossing in intersecting_point, which the class shares. The length functions then
' measure from a point: along the X axis, along the curve from its start, or as a straight span.
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl

    '//////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////
    Sub UNUSED_intersection_of_polylines()

        'attempt of intersection of polylines

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim plLine1 As Polyline
        Dim plLine2 As Polyline

        ' The palette is hidden so the user can pick in the drawing, and it is shown again after
        ' the transaction ends.
        Me.Hide()

        Dim myEntity As DBObject

        Dim intersecting_point As Point2d
        'Create an array of polylines thru selection
        Dim myLines((10)) As Polyline
        Dim acSsPrompt As PromptSelectionResult = ed.GetSelection()
        Dim intersection As Integer
        Dim accounter As Integer
        'Starting a transaction and determining the type of entity.
        Using myTransaction As Transaction = db.TransactionManager.StartTransaction()
            Try

                ' A cancelled or empty selection skips all work, so nothing is compared and
                ' nothing is reported.
                If acSsPrompt.Status = PromptStatus.OK Then
                    Dim myObjectIds() As ObjectId = acSsPrompt.Value.GetObjectIds()
                    ' The upper bound equals the selection count because filling starts at index
                    ' 1; with 3 picked objects the array runs 0..3 and slot 0 stays empty.
                    ReDim myLines(myObjectIds.Length)
                    accounter = 1
                    For Each myObjectId As ObjectId In myObjectIds
                        myEntity = myTransaction.GetObject(myObjectId, OpenMode.ForRead)

                        ed.WriteMessage(myEntity.GetType.ToString & vbCrLf)
                        ' The exact runtime type name is compared, so only objects whose class is
                        ' exactly Polyline are kept, not subclasses.
                        If myEntity.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                            myLines(accounter) = myEntity
                            accounter = accounter + 1

                        End If


                    Next
                    ' The counter starts at 1 and rises once per polyline kept, so a value above 2
                    ' means at least two were found; only the first two are tested.
                    If accounter > 2 Then intersection = UNUSED_Poly_LinesIntersect(myLines(1), myLines(2))
                    myTransaction.Commit()

                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                myTransaction.Abort()
            End Try
        End Using
        Me.Show()


    End Sub
    '//////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////
    Sub UNUSED_intersection_of_lines()

        'attempt of intersection of lines

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim plLine1 As Polyline
        Dim plLine2 As Polyline

        Me.Hide()

        Dim myEntity As DBObject

        'Create an array of lines thru selection
        Dim myLines((10)) As Line
        ' The selection is requested before the transaction opens, so the prompt runs with no
        ' transaction active.
        Dim acSsPrompt As PromptSelectionResult = ed.GetSelection()
        Dim intersection As Integer
        Dim accounter As Integer
        'Starting a transaction and determining the type of entity.
        Using myTransaction As Transaction = db.TransactionManager.StartTransaction()
            Try

                If acSsPrompt.Status = PromptStatus.OK Then
                    Dim myObjectIds() As ObjectId = acSsPrompt.Value.GetObjectIds()
                    ReDim myLines(myObjectIds.Length)
                    accounter = 1
                    For Each myObjectId As ObjectId In myObjectIds
                        myEntity = myTransaction.GetObject(myObjectId, OpenMode.ForRead)

                        ed.WriteMessage(myEntity.GetType.ToString & vbCrLf)
                        ' Only objects of the exact Line type are kept, in selection order, from
                        ' index 1 upward.
                        If myEntity.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                            myLines(accounter) = myEntity
                            accounter = accounter + 1

                        End If


                    Next
                    ' If fewer than two lines were found, intersection keeps its default 0 and the
                    ' "do not intersect" message is shown.
                    If accounter > 2 Then intersection = UNUSED_LinesIntersect2(myLines(1), myLines(2))
                    myTransaction.Commit()
                    If intersection = 1 Then
                        ' The point shown is the one the helper stored in intersecting_point, so
                        ' it is only meaningful when the helper returned 1.
                        MsgBox(intersecting_point.X & "-" & intersecting_point.Y & "-" & intersecting_point.Z)
                    Else
                        MsgBox("Lines do not intersect.")
                    End If

                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                myTransaction.Abort()
            End Try
        End Using
        Me.Show()


    End Sub
    '//////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////
    Private Function UNUSED_LinesIntersect2(ByVal line1 As Line, _
    ByVal line2 As Line)

        ' The database lines are copied into geometry segments so the crossing is computed on the
        ' bounded segments, not on infinite lines.
        Dim geLine1 As LineSegment3d = _
            New LineSegment3d(line1.StartPoint, _
                              line1.EndPoint)
        Dim geLine2 As LineSegment3d = _
            New LineSegment3d(line2.StartPoint, _
                              line2.EndPoint)
        Dim inters As Point3d()

        inters = geLine1.IntersectWith(geLine2)

        ' No result from the geometry intersection is treated as no crossing.
        If inters Is Nothing Then

            Return 0

        Else

            ' Only the first point is kept, in the class's shared intersecting_point, for the
            ' caller to read.
            intersecting_point = inters(0)

            Return 1

        End If

    End Function
    Private Function UNUSED_Poly_LinesIntersect(ByVal line1 As Polyline, ByVal line2 As Polyline)

        Dim numpoints As Integer
        Dim Intersection As Double
        Dim myPoints As Point3dCollection = New Point3dCollection
        Dim i As Integer
        Dim myx As Double
        Dim myy As Double
        Dim myz As Double

        ' OnBothOperands keeps only points lying on both entities, not on their extensions; the
        ' zero markers mean no subentity is singled out, and every crossing is appended to
        ' myPoints.
        line1.IntersectWith(line2, _
            Intersect.OnBothOperands, _
            myPoints, _
            IntPtr.Zero, _
            IntPtr.Zero)

        numpoints = myPoints.Count
        If numpoints = 0 Then
            Return 0
        Else
            ' Each crossing is shown in its own message box as X-Y-Z joined by dashes, and the
            ' return value only says whether any were found.
            For i = 0 To numpoints - 1

                myx = myPoints.Item(i).X
                myy = myPoints.Item(i).Y
                myz = myPoints.Item(i).Z

                MsgBox(myx & "-" & myy & "-" & myz)

            Next i

            Return 1
        End If


    End Function
    Private Function UNUSED_Poly_with_Line_Intersect(ByVal line1 As Line, ByVal line2 As Polyline)

        Dim numpoints As Integer
        Dim Intersection As Double
        Dim myPoints As Point3dCollection = New Point3dCollection
        Dim i As Integer
        Dim myx As Double
        Dim myy As Double
        Dim myz As Double

        ' The same entity intersection is used for a line against a polyline, since both are
        ' entities.
        line1.IntersectWith(line2, _
            Intersect.OnBothOperands, _
            myPoints, _
            IntPtr.Zero, _
            IntPtr.Zero)

        numpoints = myPoints.Count
        If numpoints = 0 Then
            Return 0
        Else
            For i = 0 To numpoints - 1

                myx = myPoints.Item(i).X
                myy = myPoints.Item(i).Y
                myz = myPoints.Item(i).Z

                MsgBox(myx & "-" & myy & "-" & myz)

            Next i

            Return 1
        End If

    End Function
    '//////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////
    Private Function UNUSED_Line_with_Line_Intersect(ByVal line1 As Line, ByVal line2 As Line)
        Dim numpoints As Integer
        Dim Intersection As Double
        Dim myPoints As Point3dCollection = New Point3dCollection
        Dim i As Integer
        Dim myx As Double
        Dim myy As Double
        Dim myz As Double

        ' Two database lines have at most one crossing under OnBothOperands, unless they overlap.
        line1.IntersectWith(line2, _
            Intersect.OnBothOperands, _
            myPoints, _
            IntPtr.Zero, _
            IntPtr.Zero)

        numpoints = myPoints.Count
        If numpoints = 0 Then
            Return 0
        Else
            For i = 0 To numpoints - 1

                myx = myPoints.Item(i).X
                myy = myPoints.Item(i).Y
                myz = myPoints.Item(i).Z

                MsgBox(myx & "-" & myy & "-" & myz)

            Next i

            Return 1
        End If

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////////
    Private Function Line_Intersect_general(ByVal line1 As Entity, ByVal line2 As Entity)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim myLines((2)) As Polyline
        Dim acSsPrompt As PromptSelectionResult
        Dim numpoints As Integer
        Dim myArr_intersection_points() As Point3d
        Dim myPoints As Point3dCollection = New Point3dCollection
        Dim i As Integer
        Dim myx As Double
        Dim myy As Double
        Dim myz As Double
        Dim mX1 As Double
        Dim myY1 As Double
        Dim myZ1 As Double
        Dim mX2 As Double
        Dim myY2 As Double
        Dim myZ2 As Double

        Dim accounter As Integer
        Dim poly_found As Integer
        Dim line_found As Integer
        Dim myLine((2)) As Line
        accounter = 0
        poly_found = 0
        line_found = 0
        Dim yup As Boolean

        Try

            ' Since accounter starts at 0 and an object can match only one of the two type names,
            ' the entity always lands in slot 0 of the array for its type.
            If line1.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                myLines(accounter) = line1
                accounter = accounter + 1
                poly_found = poly_found + 1
            End If
            If line1.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                myLine(accounter) = line1
                accounter = accounter + 1
                line_found = line_found + 1
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(ex.ToString())
            ' A failure here sets the shared error flag, but the intersection below still runs.
            error_occured = True
        End Try

        Dim pts_int As Point3dCollection = New Point3dCollection
        ' The intersection is computed for any entity types, whichever branch above matched or
        ' none did.
        line1.IntersectWith(line2, _
            Intersect.OnBothOperands, _
            pts_int, _
            IntPtr.Zero, _
            IntPtr.Zero)

        ' The crossing count goes into the shared intersection, so callers can read how many
        ' crossings there were after the call returns.
        intersection = pts_int.Count
        If intersection = 0 Then
            Return 0
        Else
            ' Only the first crossing is kept, and it is the point later measurements start from.
            intersecting_point = pts_int(0)
            For i = 0 To intersection - 1

                myx = pts_int.Item(i).X
                myy = pts_int.Item(i).Y
                myz = pts_int.Item(i).Z
            Next i
            Return 1
        End If

    End Function
    '----------------------------------------------------------------------
    Public Function GetLength_from_start_along_Xaxis(ByVal ent As Entity, ByVal pt2 As Point3d)

        Dim distance As Double = 0.0
        Dim mY1 As Double
        Dim myY2 As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim length As Double
        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then

            Dim poly_Length As Polyline = ent

            Dim ptcol As Point3dCollection = New Point3dCollection
            Dim pt1 As Point3d
            Dim x As Integer
            ' Polyline vertices sit at whole-number parameters 0 to EndParam, so this collects
            ' every vertex position, though only the first and last are used.
            For x = 0 To poly_Length.EndParam
                ptcol.Add(poly_Length.GetPointAtParameter(x))
            Next x
            distance = ptcol(0).X
            X2 = ptcol(ptcol.Count - 1).X
            ' The smaller X of the two ends is taken as the start, so the result is the same
            ' whichever way the polyline was drawn.
            If X2 < distance Then distance = X2
        End If
        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
            Dim lnLength As Line = ent
            ' Example: a line from (10,0) to (4,5) gives start X 4; with pt2.X = 7 the result is
            ' 3.
            distance = lnLength.StartPoint.X
            X2 = lnLength.EndPoint.X
            If X2 < distance Then distance = X2
        End If
        X2 = pt2.X
        ' Only X differences count, so a point above or below the start along Y adds nothing; for
        ' an entity that is neither type, distance stays 0 and the result is Abs(pt2.X).
        length = Abs(distance - X2)
        '//////////////////////////////////////////////////////////////////////////////////////////
        Return length

    End Function


    '//////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetLength_from_start(ByVal ent As Entity, ByVal pt2 As Point3d)

        Dim distance As Double = 0.0
        Dim mY1 As Double
        Dim myY2 As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim length As Double
        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
            Dim poly_Length As Polyline = ent

            Try
                ' The curve length from the polyline's start to pt2 is found through its
                ' parameter; a point not on the polyline throws, and the result becomes 0.
                distance = poly_Length.GetDistanceAtParameter(poly_Length.GetParameterAtPoint(pt2))
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                distance = 0
            End Try
        End If
        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
            Dim lnLength As Line = ent
            Try

                ' Example: a line from (0,0) to (3,4) with pt2 at (1.5,2) gives 2.5, half its
                ' length of 5.
                distance = lnLength.GetDistanceAtParameter(lnLength.GetParameterAtPoint(pt2))
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                distance = 0
            End Try
        End If
        ' Subtracting 0 changes nothing, and the distances found above are never negative, so this
        ' returns the distance itself.
        length = Abs(distance - 0)
        Return length
        '//////////////////////////////////////////////////////////////////////////////////////////
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetLength_after_intersection(ByVal ent As Entity, ByVal pt1 As Point3d, ByVal pt2 As Point3d)

        Dim distance As Double = 0.0
        Dim length As Double
        ' The straight 3D distance between the two points, whatever ent is; example: (0,0,0) and
        ' (3,4,12) give 13.
        length = ((pt1.X - pt2.X) ^ 2 + (pt1.Y - pt2.Y) ^ 2 + (pt1.Z - pt2.Z) ^ 2) ^ 0.5

        '//////////////////////////////////////////////////////////////////////////////////////////
        Return length

    End Function
    '//////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetLength_after_intersection_try(ByVal ent As Entity, ByVal pt1 As Point2d, ByVal pt2 As Point2d)

        Dim length As Double
        ' The same distance in the plane, with no Z; example: (1,1) and (4,5) give 5.
        length = ((pt1.X - pt2.X) ^ 2 + (pt1.Y - pt2.Y) ^ 2) ^ 0.5

        '//////////////////////////////////////////////////////////////////////////////////////////
        Return length

    End Function


End Class
