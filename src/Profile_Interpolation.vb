Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports CAD_Assist_Common_Library

''' <summary>
''' Dialog that collects the profile polylines of levels Y1, Y2 and Y3 and the values A1 and A2,
''' then writes at each Master Insertion point picked the chainage X, the level of each profile
''' at X and the values, as texts in the Publish Settings kept by Profile_Settings.
''' </summary>
Public Class Profile_Interpolation

    Public fid_Profile_works_pass As Integer 'Licence feature id, passed in by the calling command
    Dim profile_ids(3) As ObjectId 'Profiles of Y1, Y2 and Y3 at 1 to 3. A null id leaves that level out.
    Dim error_occured As Boolean

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        Dim Settings_Form As New Profile_Settings()
        Settings_Form.ShowDialog()
    End Sub

    Private Sub btnProfileY1_Click(sender As Object, e As EventArgs) Handles btnProfileY1.Click
        txbProfileY1.Text = prompt_for_profile(1)
    End Sub

    Private Sub btnProfileY2_Click(sender As Object, e As EventArgs) Handles btnProfileY2.Click
        txbProfileY2.Text = prompt_for_profile(2)
    End Sub

    Private Sub btnProfileY3_Click(sender As Object, e As EventArgs) Handles btnProfileY3.Click
        txbProfileY3.Text = prompt_for_profile(3)
    End Sub

    ''' <summary>
    ''' Hides the form and asks for the profile polyline of level Yk. Enter or a cancel leaves
    ''' that level out. Returns the text to show.
    ''' </summary>
    Function prompt_for_profile(k As Integer) As String
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Me.Hide()
        profile_ids(k) = ObjectId.Null

        Dim pr0 As PromptEntityResult
        Dim pr As PromptEntityOptions = New PromptEntityOptions("")
        pr.AllowNone = True
        pr.Message = vbLf & "Select the Profile polyline of Y" & k & ", or press Enter for none: "
        pr.SetRejectMessage(vbLf & "Only polylines are allowed.")
        pr.AddAllowedClass(GetType(Polyline), True)
        pr0 = ed.GetEntity(pr)

        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf & "Nothing Selected." & vbLf)
            Me.Show()
            Return ""
        End If

        profile_ids(k) = pr0.ObjectId
        ed.WriteMessage(vbLf)
        Me.Show()
        Return "Selected"
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Call data_finalisation()
        If error_occured Then
            Exit Sub
        End If
        Call publish_interpolated_values()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs every check, so the user sees a message for each missing item. error_occured is the
    ''' only result.
    ''' </summary>
    Sub data_finalisation()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        error_occured = False

        If profile_ids(1).IsNull Then
            MsgBox("Please select the Profile of Y1.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            error_occured = True
        End If

        If Not (txbA1.Text = vbNullString Or IsNumeric(txbA1.Text)) Or Not (txbA2.Text = vbNullString Or IsNumeric(txbA2.Text)) Then
            MsgBox("Please provide Numeric value only as A1 and A2.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            error_occured = True
        End If

        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
            If lyrTbl.Has(My.Settings.PISet_TextLayer) = False Then
                MsgBox("Current Dwg does not contain Layer """ & My.Settings.PISet_TextLayer & """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Asks for Master Insertion points until Enter. At each point P it writes X = P.X, the level
    ''' of each profile at X, A1 and A2, each at P moved by its offset in Y and rounded to its
    ''' precision. A level is left out where its profile does not reach X.
    ''' </summary>
    Sub publish_interpolated_values()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        ' In the order X, Y1, Y2, Y3, A1, A2.
        Dim offsets() As String = {My.Settings.PISet_OffsetX, My.Settings.PISet_OffsetY1, My.Settings.PISet_OffsetY2, My.Settings.PISet_OffsetY3, My.Settings.PISet_OffsetA1, My.Settings.PISet_OffsetA2}
        Dim precisions() As String = {My.Settings.PISet_PrecisionX, My.Settings.PISet_PrecisionY1, My.Settings.PISet_PrecisionY2, My.Settings.PISet_PrecisionY3, My.Settings.PISet_PrecisionA1, My.Settings.PISet_PrecisionA2}

        Me.Hide()

        Dim pr0 As PromptPointResult
        Dim pr As PromptPointOptions = New PromptPointOptions("")
        pr.AllowNone = True
        pr.Message = vbLf & "Select the Master Insertion point, or press Enter to finish: "

        Do
            pr0 = ed.GetPoint(pr)
            If pr0.Status <> PromptStatus.OK Then
                Exit Do
            End If
            Dim master_point As Point3d = pr0.Value

            Using doc.LockDocument
                Using trans As Transaction = db.TransactionManager.StartTransaction
                    Dim values(5) As Double?
                    values(0) = master_point.X
                    For k = 1 To 3
                        Dim level As Double
                        If Not profile_ids(k).IsNull AndAlso level_at(trans.GetObject(profile_ids(k), OpenMode.ForRead), master_point.X, level) Then
                            values(k) = level
                        End If
                    Next
                    If txbA1.Text <> vbNullString Then values(4) = CDbl(txbA1.Text)
                    If txbA2.Text <> vbNullString Then values(5) = CDbl(txbA2.Text)

                    Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    For i = 0 To 5
                        If values(i).HasValue Then
                            Dim text_point As New Point3d(master_point.X, master_point.Y + CDbl(offsets(i)), master_point.Z)
                            Dim text As String = Math.Round(values(i).Value, CInt(precisions(i)), MidpointRounding.AwayFromZero).ToString("F" & CInt(precisions(i)))
                            Dim txt As DBText = new_text(text, text_point)
                            btr.AppendEntity(txt)
                            trans.AddNewlyCreatedDBObject(txt, True)
                        End If
                    Next
                    trans.Commit()
                End Using
            End Using
        Loop

        ed.WriteMessage(vbLf)
    End Sub

    ''' <summary>
    ''' The level of a profile polyline at chainage x, linear between the vertices on either side
    ''' of x. Returns False where no segment reaches x. Vertical segments are skipped.
    ''' </summary>
    Function level_at(profile As Polyline, x As Double, ByRef level As Double) As Boolean
        For i = 0 To profile.NumberOfVertices - 2
            Dim p1 As Point2d = profile.GetPoint2dAt(i)
            Dim p2 As Point2d = profile.GetPoint2dAt(i + 1)
            If p1.X <> p2.X And Math.Min(p1.X, p2.X) <= x And x <= Math.Max(p1.X, p2.X) Then
                level = p1.Y + (p2.Y - p1.Y) * (x - p1.X) / (p2.X - p1.X)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A text in the Publish Settings: layer, height, rotation (kept in degrees) and justification.
    ''' </summary>
    Function new_text(text As String, text_point As Point3d) As DBText
        Dim txt As New DBText()
        txt.Layer = My.Settings.PISet_TextLayer
        txt.Height = CDbl(My.Settings.PISet_TextHeight)
        txt.Rotation = CDbl(My.Settings.PISet_Rotation) * Math.PI / 180
        txt.TextString = text
        Select Case My.Settings.PISet_JustifyHori
            Case "Left"
                txt.HorizontalMode = TextHorizontalMode.TextLeft
            Case "Center"
                txt.HorizontalMode = TextHorizontalMode.TextCenter
            Case "Right"
                txt.HorizontalMode = TextHorizontalMode.TextRight
        End Select
        Select Case My.Settings.PISet_JustifyVert
            Case "Top"
                txt.VerticalMode = TextVerticalMode.TextTop
            Case "Middle"
                txt.VerticalMode = TextVerticalMode.TextVerticalMid
            Case "Bottom"
                txt.VerticalMode = TextVerticalMode.TextBottom
        End Select
        ' Every setting is away from the default Left and Base, so the text hangs on its
        ' alignment point.
        txt.Position = text_point
        txt.AlignmentPoint = text_point
        Return txt
    End Function

End Class
