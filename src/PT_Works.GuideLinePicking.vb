' Lets the user pick, from the active AutoCAD drawing, the reference items that the PT_Works form
' needs: a tendon layer prefix or an Excel file path, a vertical and a plan guide line, and the
' layers that hold the section-cutting lines. Each picking handler follows the same pattern. It
' hides the form so the drawing can be clicked, prompts through the Editor, and opens the picked
' entity for read in a transaction. It then stores the result in shared form variables, updates
' labels or text boxes, and shows the form again. Helper functions measure distances along or
' between entities and detect where two Line or Polyline entities intersect.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Colors
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.AutoCAD.EditorInput.Editor
Imports System.Text.RegularExpressions.Regex
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports System.Math
Imports System.Net.Mime.MediaTypeNames
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the points where both entities actually meet, not where their extensions would cross,
    ''' and stores the count in intersection and the first point in intersecting_point. Returns 0
    ''' when they do not meet, otherwise 1. The return type is undeclared, so callers receive an
    ''' Object.
    ''' </summary>
    Private Function Line_Intersect_general(line1 As Entity, line2 As Entity)

        ' Get the current document and database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor

        ' Checking object types to dimension and counting for each type
        Dim Plines(2) As Polyline
        Dim Lines(2) As Line
        Dim i As Integer
        Dim polyline_counter As Integer
        Dim line_counter As Integer
        polyline_counter = 0
        line_counter = 0
        i = 0

        ' Add the selected object to the object of layout type variable
        Try
            If (line1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Then
                Plines(i) = line1
                i = i + 1
                polyline_counter = polyline_counter + 1

            End If
            If (line1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
                Lines(i) = line1
                i = i + 1
                line_counter = line_counter + 1

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acEd.WriteMessage(ex.ToString)
            error_occured = True
        End Try

        Dim pts_int As New Point3dCollection
        ' Intersect.OnBothOperands keeps only points lying on both curves; two parallel or
        ' disjoint segments give an empty collection.
        line1.IntersectWith(line2, Intersect.OnBothOperands, pts_int, IntPtr.Zero, IntPtr.Zero)
        intersection = pts_int.Count
        If intersection = 0 Then
            Return 0 ' No intersecting points points were found
        Else
            ' Only the first point is kept even when a polyline crosses the other entity several
            ' times.
            intersecting_point = pts_int(0)

            For i = 0 To intersection - 1

                Dim X_point As Double = pts_int(i).X
                Dim Y_point As Double = pts_int(i).Y
                Dim Z_point As Double = pts_int(i).Z

            Next

            Return 1
        End If
    End Function


    ''' <summary>
    ''' Gives the X distance from the left end of a Line, or of a Polyline's first or last vertex,
    ''' to pt2. Example: a line from (10,0) to (4,0) and pt2.X = 7 gives min(10,4) = 4, so the
    ''' result is |4 - 7| = 3. Inner vertices of a polyline are not considered. Other entity types
    ''' leave the start at 0, so the result is |pt2.X|.
    ''' </summary>
    Public Function GetLength_from_start_along_Xaxis(ent As Entity, pt2 As Point3d)
        Dim length As Double = 0.0
        Dim length_start As Double
        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Then
            Dim poly As Polyline = ent
            Dim pt_lst As New Point3dCollection
            ' EndParam is a Double that is converted to Integer here. For an open polyline with
            ' three vertices it is 2, so parameters 0, 1 and 2 give the vertex points.
            For i As Integer = 0 To poly.EndParam
                pt_lst.Add(poly.GetPointAtParameter(i))
            Next
            length = pt_lst.Item(0).X
            length_start = pt_lst.Item(pt_lst.Count - 1).X

            ' Takes the smaller of the two end X values, so the result does not depend on which
            ' way the polyline was drawn.
            If length_start < length Then
                length = length_start
            End If

        End If

        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
            Dim line As Line = ent
            length = line.StartPoint.X
            length_start = line.EndPoint.X
            If length_start < length Then
                length = length_start
            End If
        End If
        length_start = pt2.X
        Dim length_after As Double = Math.Abs(length - length_start)

        Return length_after
    End Function

    ''' <summary>
    ''' Returns the distance measured along a Line or Polyline from its start to pt2. Example: for a
    ''' line from (0,0) to (10,0) and pt2 = (3,0), the result is 3. The subtraction from a zero
    ''' start only takes the absolute value. Unsupported types return 0.
    ''' </summary>
    Public Function GetLength_from_start(ent As Entity, pt2 As Point3d)
        Dim length As Double = 0.0
        Dim length_after As Double
        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Then
            Dim poly As Polyline = ent
            Try
                ' GetParameterAtPoint throws when pt2 is not on the curve, and the Catch turns
                ' that into 0. A point off the curve is therefore indistinguishable from the start
                ' point.
                length_after = poly.GetDistanceAtParameter(poly.GetParameterAtPoint(pt2))

            Catch ex As Exception
                length_after = 0.0
            End Try

        End If
        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
            Dim line As Line = ent
            Try
                length_after = line.GetDistanceAtParameter(line.GetParameterAtPoint(pt2))
            Catch ex As Exception
                length_after = 0.0
            End Try
        End If
        Dim length_diff As Double = Math.Abs(length - length_after)
        Return length_diff

    End Function

    ''' <summary>
    ''' Total curve length of a Line or Polyline. Any other entity type, or a failure reading
    ''' Length, yields 0.
    ''' </summary>
    Public Function GetLength(ent As Entity)
        Dim length As Double = 0.0
        Dim length_after As Double

        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Then
            Dim poly As Polyline = ent
            Try
                length_after = poly.Length
            Catch ex As Exception
                length_after = 0.0
            End Try
        End If
        If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
            Dim line As Line = ent
            Try
                length_after = line.Length


            Catch ex As Exception
                length_after = 0.0
            End Try
        End If

        Dim length_difference As Double = Math.Abs(length - length_after)

        Return length_difference

    End Function

    ''' <summary>
    ''' Straight 3D Euclidean distance between pt1 and pt2; the entity passed in plays no part.
    ''' Example: (0,0,0) to (3,4,0) gives sqrt(9 + 16 + 0) = 5.
    ''' </summary>
    Public Function GetLength_after_intersection(ent As Entity, pt1 As Point3d, pt2 As Point3d)
        Dim length As Double = 0.0

        Dim length_after As Double = Math.Pow((((pt1.X - pt2.X) ^ 2) + ((pt1.Y - pt2.Y) ^ 2) + ((pt1.Z - pt2.Z) ^ 2)), 0.5)
        Return length_after

    End Function

    ''' <summary>
    ''' Same distance in 2D. Example: (1,1) to (4,5) gives sqrt(9 + 16) = 5.
    ''' </summary>
    Public Function GetLength_after_intersection_try(ent As Entity, pt1 As Point2d, pt2 As Point2d)

        Dim length_after As Double = Math.Pow((((pt1.X - pt2.X) ^ 2) + ((pt1.Y - pt2.Y) ^ 2)), 0.5)
        Return length_after

    End Function
    ''' <summary>
    ''' Behaves the same as Line_Intersect_general, setting intersection and intersecting_point and
    ''' returning 0 or 1.
    ''' </summary>
    Private Function Line_Intersect_general_try(line1 As Entity, line2 As Entity)

        ' Get the current document and database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor

        ' Checking object types to dimension and counting for each type
        Dim Plines(2) As Polyline
        Dim Lines(2) As Line
        Dim i As Integer
        Dim polyline_counter As Integer
        Dim line_counter As Integer
        polyline_counter = 0
        line_counter = 0
        i = 0

        ' Add the selected object to the object of layout type variable
        Try
            If (line1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Then
                Plines(i) = line1
                i = i + 1
                polyline_counter = polyline_counter + 1

            End If
            If (line1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
                Lines(i) = line1
                i = i + 1
                line_counter = line_counter + 1

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acEd.WriteMessage(ex.ToString)
            error_occured = True
        End Try

        Dim pts_int As New Point3dCollection
        line1.IntersectWith(line2, Intersect.OnBothOperands, pts_int, IntPtr.Zero, IntPtr.Zero)
        intersection = pts_int.Count
        If intersection = 0 Then
            Return 0 ' No intersecting points points were found
        Else
            intersecting_point = pts_int(0)

            For i = 0 To intersection - 1

                Dim X_point As Double = pts_int(i).X
                Dim Y_point As Double = pts_int(i).Y
                Dim Z_point As Double = pts_int(i).Z

            Next

            Return 1
        End If
    End Function

    ''' <summary>
    ''' Asks for a selection set, collects the Line and Polyline entities in selection order, and
    ''' tests the first two of them for intersection.
    ''' </summary>
    Public Sub intersection_lines_general()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor

        ' The modeless form is hidden so the user can click in the drawing, and it is shown again
        ' at the end.
        Me.Hide()
        Dim selection1 As PromptSelectionResult = acEd.GetSelection
        Dim i As Integer

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Try
                ' A cancelled or empty selection returns before anything is read. The Using block
                ' still disposes the transaction.
                If Not (selection1.Status = PromptStatus.OK) Then
                    Me.Show()
                    Exit Sub
                End If

                Dim num_object As Integer = selection1.Value.Count
                ' Shows the number of selected objects, including ones that will be skipped below.
                MsgBox(num_object)
                ' The array has num_object + 1 slots. Filling starts at index 1, so every selected
                ' entity fits, and slot 0 stays empty.
                Dim line(num_object) As Entity

                ' Add the selected object to the object of layout type variable
                Dim objIds As ObjectId() = selection1.Value.GetObjectIds
                i = 1

                For Each objId As ObjectId In objIds

                    Dim object1 As DBObject
                    object1 = acTrans.GetObject(objId, OpenMode.ForRead)
                    acEd.WriteMessage(object1.GetType().ToString() + vbCrLf)
                    ' The exact runtime type name is compared, so only plain Line and Polyline
                    ' pass; 2D/3D polylines and other curves are skipped.
                    If (object1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Or (object1.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
                        line(i) = object1
                        i = i + 1
                    End If
                Next objId

                ' i starts at 1 and advances once per kept entity, so i > 2 means at least two
                ' Lines or Polylines were found.
                If i > 2 Then
                    Dim intersection_get As Integer = Line_Intersect_general(line(1), line(2))
                End If

                ' Commit ends the read-only transaction; nothing in the drawing is changed.
                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acEd.WriteMessage(ex.ToString)
                acTrans.Abort()
                error_occured = True
            End Try


        End Using
        acEd.WriteMessage(vbLf)
        Me.Show()

    End Sub


    ''' <summary>
    ''' With the Excel option off, the tendon layer prefix is taken from the layer of a picked
    ''' entity. With it on, the user picks an Excel file instead and its path is stored.
    ''' </summary>
    Private Sub btnTendonLayer_Click(sender As Object, e As EventArgs) Handles btnTendonLayer.Click
        If (chbExcelDatabase.Checked = False) Then
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim acEd As Editor = acDoc.editor
            Me.Hide()
            Dim entidOpt As New PromptEntityOptions("")
            Dim per As PromptEntityResult

            entidOpt.AllowNone = True

            entidOpt.Message = vbLf & "Select any Tendon: "
            per = acDoc.Editor.GetEntity(entidOpt)

            ' Check for no input or pressing Esc
            If (per.Status <> PromptStatus.OK) Then
                acEd.WriteMessage(vbLf)
                acEd.WriteMessage("Nothing Selected.")
                acEd.WriteMessage(vbLf)
                Me.Show()
                Exit Sub
            End If

            ' Start a transaction
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

                Try
                    ' Set a variable to the selected object
                    Dim ent As Entity = acTrans.GetObject(per.ObjectId, OpenMode.ForRead)
                    ' The full layer name is kept so the prefix can be recomputed later when the
                    ' prefix length changes.
                    TendonLayer_Selected = ent.Layer
                    ' An empty prefix-length box defaults to at most 10 characters. Example: a
                    ' 15-character layer name gives 10, and a 6-character name gives 6. The chosen
                    ' number is written back into the box.
                    If (cmbPrefixNumbers.Text = Nothing) Then

                        tendonlayer_prefix_no = Min(Len(TendonLayer_Selected), 10)
                        cmbPrefixNumbers.Text = tendonlayer_prefix_no
                    Else
                        ' The box text is compared numerically with the name length. A larger
                        ' request is clamped to the whole name, so Substring never runs past the
                        ' end.
                        If (cmbPrefixNumbers.Text > Len(TendonLayer_Selected)) Then
                            tendonlayer_prefix_no = Len(TendonLayer_Selected)
                            cmbPrefixNumbers.Text = tendonlayer_prefix_no
                        Else
                            tendonlayer_prefix_no = cmbPrefixNumbers.Text
                        End If
                    End If
                    ' The prefix is the first tendonlayer_prefix_no characters of the layer name.
                    ' It is shown in the text box in place of the full name.
                    TendonLayer_Prefix = TendonLayer_Selected.Substring(0, tendonlayer_prefix_no)
                    txbTendonLayer.Text = TendonLayer_Prefix

                    ' Commit the changes

                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acEd.WriteMessage(ex.ToString)
                    acTrans.Abort()
                    error_occured = True
                End Try
            End Using
            acEd.WriteMessage(vbLf)
            Me.Show()
        Else
            With OpenFileDialog1

                ' Index 1 of this filter, chosen below, matches every .xl* extension. The other
                ' entries narrow it to one Excel format.
                .Filter = "All Excel Files(*.xl*)|*.xl*|Excel(Macro-Enabled)(*.xlsm)|*.xlsm|Excel(*.xlsx)|*.xlsx|Excel(97-2003)(*.xls)|*.xls"

                .Title = "Select File"
                .Title = "Select the Excel file containing Tendon details: "
                .FileName = "*.xl*"
                .FilterIndex = 1
                .Multiselect = False
            End With

            ' On Cancel the method returns, leaving database_file and the text box as they were.
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                database_file = OpenFileDialog1.FileName

                txbTendonLayer.Text = database_file

            Else
                Exit Sub

            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the tendon layer prefix when a new prefix length is chosen. This happens only
    ''' once the text box already holds a value.
    ''' </summary>
    Private Sub cmbPrefixNumbers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPrefixNumbers.SelectedIndexChanged
        If (txbTendonLayer.Text <> Nothing) Then
            ' Unlike the button handler, the default of at most 10 characters is not written back
            ' into the box here.
            If (cmbPrefixNumbers.Text = Nothing) Then

                tendonlayer_prefix_no = Min(Len(TendonLayer_Selected), 10)

            Else
                ' The same clamping as in btnTendonLayer_Click keeps the requested length within
                ' the stored layer name.
                If (cmbPrefixNumbers.Text > Len(TendonLayer_Selected)) Then
                    tendonlayer_prefix_no = Len(TendonLayer_Selected)
                    cmbPrefixNumbers.Text = tendonlayer_prefix_no
                Else
                    tendonlayer_prefix_no = cmbPrefixNumbers.Text
                End If
            End If
            TendonLayer_Prefix = TendonLayer_Selected.Substring(0, tendonlayer_prefix_no)
            txbTendonLayer.Text = TendonLayer_Prefix
        End If

    End Sub

    ''' <summary>
    ''' Picks the reference line for vertical coordinates. It accepts only a Line or a Polyline and
    ''' stores the entity in vertical_guideline.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnVerticalGuideLine.Click
        ' Labels are set to the not-selected state first, so a cancelled or rejected pick leaves
        ' the form showing no guide line chosen.
        lbl1.Visible = False
        lbl_Not1.Visible = True

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor
        Me.Hide()
        Dim entidOpt As New PromptEntityOptions("")

        Dim per As PromptEntityResult

        entidOpt.AllowNone = True

        entidOpt.Message = vbLf & "Select the line, to be used as reference, to calculate the Vertical Coordinate of Tendon: "
        per = acDoc.Editor.GetEntity(entidOpt)

        ' Check for no input or pressing Esc
        If (per.Status <> PromptStatus.OK) Then
            acEd.WriteMessage(vbLf)
            acEd.WriteMessage("Nothing Selected.")
            acEd.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction


            Try

                ' Set a variable to the selected object
                Dim ent As Entity = acTrans.GetObject(per.ObjectId, OpenMode.ForRead)
                ' Any other entity type shows an error, and the labels stay in the not-selected
                ' state.
                If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Or (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
                    ' If the class name is one of the accepted ones, then if will be selected as the correct guideline.
                    vertical_guideline = ent
                    lbl1.Visible = True
                    lbl_Not1.Visible = False
                Else
                    MsgBox("Please either select a Line or a Polyline.", MsgBoxStyle.Critical, CADAssist_name)

                End If

                ' Commit the changes

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acEd.WriteMessage(ex.ToString)
                acTrans.Abort()
                error_occured = True
            End Try
        End Using
        acEd.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Only the picked entity's layer is kept. It names the layer whose lines cut sections along
    ''' the vertical profile, and the entity itself may be of any type.
    ''' </summary>
    Private Sub btnVerticalIntersectLine_Click(sender As Object, e As EventArgs) Handles btnVerticalIntersectLine.Click
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor
        Me.Hide()
        Dim entidOpt As New PromptEntityOptions("")
        Dim per As PromptEntityResult

        ' AllowNone is not set here, unlike the neighbouring handlers, so the prompt keeps its
        ' default behaviour for empty input.
        entidOpt.Message = vbLf & "Select any line, to select the layer containing Lines, which will be used to cut the sections along the Vertical Profile: "
        per = acDoc.Editor.GetEntity(entidOpt)

        ' Check for no input or pressing Esc
        If (per.Status <> PromptStatus.OK) Then
            acEd.WriteMessage(vbLf)
            acEd.WriteMessage("Nothing Selected.")
            acEd.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction


            Try
                ' Set a variable to the selected object
                Dim ent As Entity = acTrans.GetObject(per.ObjectId, OpenMode.ForRead)
                vertical_intersecting_line_layer = ent.Layer
                txbVerticalLayer.Text = vertical_intersecting_line_layer
                ' Commit the changes

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acEd.WriteMessage(ex.ToString)
                acTrans.Abort()
                error_occured = True
            End Try
        End Using
        acEd.WriteMessage(vbLf)
        Me.Show()

    End Sub

    ''' <summary>
    ''' Picks the reference line for plan coordinates. The same Line or Polyline rule as the
    ''' vertical guide line applies, and the entity's layer is also stored in plan_guide_line_layer.
    ''' </summary>
    Private Sub btnPlanGuideLine_Click(sender As Object, e As EventArgs) Handles btnPlanGuideLine.Click
        ' Resetting the labels before prompting means a failed pick shows the plan guide line as
        ' not selected.
        lbl2.Visible = False
        lbl_Not2.Visible = True
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor
        Me.Hide()
        Dim entidOpt As New PromptEntityOptions("")

        Dim per As PromptEntityResult

        ' Empty input is not accepted here, so the prompt waits for an entity or a cancel.
        entidOpt.AllowNone = False

        entidOpt.Message = vbLf & "Select the line, to be used as reference, to calculate the Coordinate in Plan of Tendon: "
        per = acDoc.Editor.GetEntity(entidOpt)

        ' Check for no input or pressing Esc
        If (per.Status <> PromptStatus.OK) Then
            acEd.WriteMessage(vbLf)
            acEd.WriteMessage("Nothing Selected.")
            acEd.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Try

                ' Set a variable to the selected object
                Dim ent As Entity = acTrans.GetObject(per.ObjectId, OpenMode.ForRead)
                If (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Polyline")) Or (ent.GetType().ToString() = ("Autodesk.AutoCAD.DatabaseServices.Line")) Then
                    ' If the class name is one of the accepted ones, then if will be selected as the correct guideline.
                    plan_guideline = ent
                    plan_guide_line_layer = ent.Layer
                    lbl2.Visible = True
                    lbl_Not2.Visible = False

                Else
                    MsgBox("Please either select a Line or a Polyline.", MsgBoxStyle.Critical, CADAssist_name)

                End If
                ' Commit the changes

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acEd.WriteMessage(ex.ToString)
                acTrans.Abort()
                error_occured = True
            End Try
        End Using
        acEd.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Stores the layer of any picked entity as the layer whose lines cut sections along the plan
    ''' profile, and shows it in txbPlanLayer.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.editor
        Me.Hide()
        Dim entidOpt As New PromptEntityOptions("")
        Dim per As PromptEntityResult

        entidOpt.AllowNone = True

        entidOpt.Message = vbLf & "Select any line, to select the layer containing Lines, which will be used to cut the sections along the Plan Profile: "
        per = acDoc.Editor.GetEntity(entidOpt)

        ' Check for no input or pressing Esc
        If (per.Status <> PromptStatus.OK) Then
            acEd.WriteMessage(vbLf)
            acEd.WriteMessage("Nothing Selected.")
            acEd.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction


            Try
                ' Set a variable to the selected object
                Dim ent As Entity = acTrans.GetObject(per.ObjectId, OpenMode.ForRead)
                ' Only the layer name is read, so the entity type does not matter.
                plan_intersecting_line_layer = ent.Layer
                txbPlanLayer.Text = plan_intersecting_line_layer
                ' Commit the changes

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acEd.WriteMessage(ex.ToString)
                acTrans.Abort()
                error_occured = True
            End Try
        End Using
        acEd.WriteMessage(vbLf)
        Me.Show()
    End Sub


End Class
