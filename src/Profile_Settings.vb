' A Windows Forms dialog that edits label placement settings stored in My.Settings under the
' PISet_ prefix: six offsets, six precisions, text height, rotation, two justifications and a
' layer. Load copies each stored value into its control, and OK validates the numeric fields
' before save_settings writes them all back; Cancel closes without writing. A pick button hides
' the form, lets the user select a single-line text entity in AutoCAD and copies its layer,
' height, rotation and justification into the controls, which stay unsaved until OK.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System
Imports System.Windows.Forms
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Public Class Profile_Settings
    ''' <summary>
    ''' Reset at the start of each OK click so that every check still runs and each failing one
    ''' shows its own message before the single exit test.
    ''' </summary>
    Dim error_occured As Boolean

    Private Sub Profile_Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txbOffsetX.Text = My.Settings.PISet_OffsetX
        txbOffsetY1.Text = My.Settings.PISet_OffsetY1
        txbOffsetY2.Text = My.Settings.PISet_OffsetY2
        txbOffsetY3.Text = My.Settings.PISet_OffsetY3
        txbOffsetA1.Text = My.Settings.PISet_OffsetA1
        txbOffsetA2.Text = My.Settings.PISet_OffsetA2
        cmbPrecisionX.Text = My.Settings.PISet_PrecisionX
        cmbPrecisionY1.Text = My.Settings.PISet_PrecisionY1
        cmbPrecisionY2.Text = My.Settings.PISet_PrecisionY2
        cmbPrecisionY3.Text = My.Settings.PISet_PrecisionY3
        cmbPrecisionA1.Text = My.Settings.PISet_PrecisionA1
        cmbPrecisionA2.Text = My.Settings.PISet_PrecisionA2
        txbTextHeight.Text = My.Settings.PISet_TextHeight
        txbRotation.Text = My.Settings.PISet_Rotation
        cmbJustifyVert.Text = My.Settings.PISet_JustifyVert
        cmbJustifyHori.Text = My.Settings.PISet_JustifyHori
        txbTextLayer.Text = My.Settings.PISet_TextLayer
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Copies the control text into settings without validating it; btnOK_Click runs its checks
    ''' before calling this.
    ''' </summary>
    Public Sub save_settings()
        My.Settings.PISet_OffsetX = txbOffsetX.Text
        My.Settings.PISet_OffsetY1 = txbOffsetY1.Text
        My.Settings.PISet_OffsetY2 = txbOffsetY2.Text
        My.Settings.PISet_OffsetY3 = txbOffsetY3.Text
        My.Settings.PISet_OffsetA1 = txbOffsetA1.Text
        My.Settings.PISet_OffsetA2 = txbOffsetA2.Text
        My.Settings.PISet_PrecisionX = cmbPrecisionX.Text
        My.Settings.PISet_PrecisionY1 = cmbPrecisionY1.Text
        My.Settings.PISet_PrecisionY2 = cmbPrecisionY2.Text
        My.Settings.PISet_PrecisionY3 = cmbPrecisionY3.Text
        My.Settings.PISet_PrecisionA1 = cmbPrecisionA1.Text
        My.Settings.PISet_PrecisionA2 = cmbPrecisionA2.Text
        My.Settings.PISet_TextHeight = txbTextHeight.Text
        My.Settings.PISet_Rotation = txbRotation.Text
        My.Settings.PISet_JustifyVert = cmbJustifyVert.Text
        My.Settings.PISet_JustifyHori = cmbJustifyHori.Text
        My.Settings.PISet_TextLayer = txbTextLayer.Text
        ' Persists the changed values so they survive beyond the current session.
        My.Settings.Save()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        error_occured = False

        ' Or, unlike OrElse, evaluates all six tests, and any non-numeric offset fails the whole
        ' group with one shared message.
        If Not (IsNumeric(txbOffsetX.Text)) Or
          Not (IsNumeric(txbOffsetA1.Text)) Or
           Not (IsNumeric(txbOffsetA2.Text)) Or
            Not (IsNumeric(txbOffsetY1.Text)) Or
             Not (IsNumeric(txbOffsetY2.Text)) Or
              Not (IsNumeric(txbOffsetY3.Text)) Then
            MsgBox("Please provide Numeric value only as offset distances.", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
        End If
        If Not (IsNumeric(txbTextHeight.Text)) Then
            MsgBox("Please provide Numeric value as Text Height.", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
        End If
        If Not (IsNumeric(txbRotation.Text)) Then
            MsgBox("Please provide Numeric value as Rotation angle.", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
        End If
        ' AndAlso guards the string-to-number comparison, so non-numeric text never reaches the
        ' conversion. Zero and negatives are rejected.
        If IsNumeric(txbTextHeight.Text) AndAlso txbTextHeight.Text <= 0 Then
            MsgBox("Please provide positive value as Text Height.", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
        End If
        ' Exiting here leaves the dialog open with the user's input intact so it can be corrected.
        If error_occured = True Then Exit Sub
        Call save_settings()
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        ' The form is hidden so the drawing can be picked, and every path below, including the
        ' Catch, ends by showing it again.
        Me.Hide()

        Dim res1 As PromptEntityResult
        Dim prEnt As PromptEntityOptions = New PromptEntityOptions("")
        prEnt.Message = vbLf & "Select any Text, to read its Settings: "

        'set above prEnt in Editor.
        res1 = doc.Editor.GetEntity(prEnt)

        ' Cancelling the pick or choosing nothing lands here, and the controls stay unchanged.
        If res1.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        Using trans As Transaction = db.TransactionManager.StartTransaction
            Try
                Dim ent As Entity = trans.GetObject(res1.ObjectId, OpenMode.ForRead)
                ' An exact type-name match, so anything other than DBText itself fails this test
                ' and is rejected, including MText and the attribute types derived from DBText.
                If ent.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.DBText" Then
                    Dim txt As DBText = ent
                    txbTextLayer.Text = txt.Layer
                    txbTextHeight.Text = txt.Height
                    ' DBText stores rotation in radians, and the box holds degrees; for example,
                    ' π/2 becomes 90.
                    txbRotation.Text = txt.Rotation * 180 / Math.PI
                    ' Only Left, Center and Right map to combo entries, and any other horizontal
                    ' mode is rejected.
                    Select Case txt.HorizontalMode
                        Case TextHorizontalMode.TextLeft
                            cmbJustifyHori.Text = "Left"
                        Case TextHorizontalMode.TextCenter
                            cmbJustifyHori.Text = "Center"
                        Case TextHorizontalMode.TextRight
                            cmbJustifyHori.Text = "Right"
                        Case Else
                            MsgBox("Please select a text having compatible ""Justify Properties""", MsgBoxStyle.Critical, CADAssist_name)
                            ' By this point layer, height and rotation have already been copied
                            ' into the controls, and they remain there even though the pick is
                            ' refused.
                            trans.Abort()
                            ed.WriteMessage(vbLf)
                            Me.Show()
                            Exit Sub
                    End Select
                    ' Only Top, Middle and Bottom are accepted, so text justified on the baseline
                    ' (TextBase) is rejected.
                    Select Case txt.VerticalMode
                        Case TextVerticalMode.TextTop
                            cmbJustifyVert.Text = "Top"
                        Case TextVerticalMode.TextVerticalMid
                            cmbJustifyVert.Text = "Middle"
                        Case TextVerticalMode.TextBottom
                            cmbJustifyVert.Text = "Bottom"
                        Case Else
                            MsgBox("Please select a text having compatible ""Justify Properties""", MsgBoxStyle.Critical, CADAssist_name)
                            trans.Abort()
                            ed.WriteMessage(vbLf)
                            Me.Show()
                            Exit Sub
                    End Select
                Else
                    MsgBox("Please select a Text only.", MsgBoxStyle.Critical, CADAssist_name)
                    trans.Abort()
                    ed.WriteMessage(vbLf)
                    Me.Show()
                    Exit Sub
                End If
                ' The object was only opened for reading, so committing just ends the transaction.
                trans.Commit()
            Catch ex As System.Exception
                ' The full exception text goes to the command line, and execution then falls
                ' through to reshow the form.
                ed.WriteMessage(ex.ToString())
                trans.Abort()
            End Try
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

#Region "Drag Part"
    ''' <summary>
    ''' Together with mousex and mousey, lets the borderless client area act as a drag handle.
    ''' </summary>
    Dim drag As Boolean
    Dim mousex As Integer
    Dim mousey As Integer
    Private Sub Profile_Settings_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        drag = True
        ' Stores the cursor's offset from the form's top-left corner; for example, with Left 100
        ' and cursor X 130, mousex is 30.
        mousex = Windows.Forms.Cursor.Position.X - Me.Left
        mousey = Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub

    Private Sub Profile_Settings_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        ' Moves the form only between MouseDown and MouseUp; continuing that example, a cursor at
        ' X 200 sets Left to 170, which keeps the same grip point.
        If drag = True Then
            Me.Top = Windows.Forms.Cursor.Position.Y - mousey
            Me.Left = Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub

    Private Sub Profile_Settings_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        drag = False
    End Sub
#End Region

End Class
