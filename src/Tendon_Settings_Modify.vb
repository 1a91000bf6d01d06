' Lets the user view and change stored settings for placing a coordinate table, section tags,
' tendon tags and a section block: offsets, text heights, cell sizes, a rotation, layers and a
' block drawing path. On Load, each value is read from My.Settings into a private field and copied
' into its text box. The layer-pick buttons hide the form, ask for an entity in the active
' drawing, read its layer in a transaction, and write that layer into both the field and the
' matching text box. btnOK checks the boxes, then writes the text box contents (not the fields)
' back to My.Settings and saves them, so the text boxes are what is stored. Mouse handlers let the
' user drag the form by its body.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Exception = System.Exception
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports CAD_Assist_Common_Library
Imports Autodesk.AutoCAD.UIManagement.Settings
Imports Values
Imports Autodesk.Windows

Public Class Tendon_Settings_Modify
    ''' <summary>
    ''' Working copies of the settings, filled in Settings_Modify_Load; the layer and path buttons
    ''' update some of them, but btnOK saves from the text boxes.
    ''' </summary>
    Dim table_offset_X As Double
    Dim table_offset_Y As Double
    Dim table_text_height As Double
    Dim table_column_offset As Double
    Dim table_row_offset As Double
    Dim text_layer As String
    Dim table_layer As String
    Dim sectiontag_offset_X As Double
    Dim sectiontag_offset_y As Double
    Dim sectiontag_height As Double
    Dim tendontag_offset_X As Double
    Dim tendontag_offset_y As Double
    Dim tendontag_height As Double
    Dim tendontag_rotation As Double
    Dim tag_layer As String
    Dim blocklayer As String
    Dim blockpath As String
    

    ''' <summary>
    ''' Picks the layer for section tag text from an existing entity and puts it in
    ''' txbSectionTextLayer and tag_layer.
    ''' </summary>
    Private Sub btnPlanGuideLine_Click(sender As Object, e As EventArgs) Handles btnPlanGuideLine.Click
        Dim doc As Document
        Dim db As Database
        Dim ed As Editor
        doc = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        ed = doc.Editor

        ' Hiding the form lets the user click in the drawing; each way out of this handler calls
        ' Me.Show, so the form always comes back.
        Me.Hide()
        Dim selEntityResL11 As PromptEntityResult
        Dim selEntityOptsL11 As New PromptEntityOptions("")

        'Set the prompt of the selection options...
        selEntityOptsL11.Message = vbLf & "Select any entity, to select its layer, in which all texts will be placed: "

        'Now perform the selection...
        selEntityResL11 = doc.Editor.GetEntity(selEntityOptsL11)

        'Do something, depending on the option...
        If selEntityResL11.Status <> PromptStatus.OK Then
            ' Escape or a missed pick gives a status other than OK; nothing is changed and the
            ' form is shown again.
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()

            Exit Sub
        End If

        ' The entity is only opened for read, so committing writes nothing to the drawing; the
        ' transaction is needed just to reach the Layer property.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                ' GetEntity returned OK, so the id refers to an entity and the DirectCast holds.
                Dim ent As Entity = DirectCast(tr.GetObject(selEntityResL11.ObjectId, OpenMode.ForRead), Entity)
                txbSectionTextLayer.Text = ent.Layer
                tag_layer = ent.Layer
                tr.Commit()

            Catch ex As Exception
                ' On an error the message goes to the command line, and the text box and field
                ' keep their earlier values.
                ed.WriteMessage(ex.ToString)
                tr.Abort()

            End Try
        End Using

        'Write a new line...
        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Lets the user choose a DWG file for the section block; the chosen full path goes into
    ''' blockpath and txbBlockPath.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim names(1000) As String
        With OpenFileDialog1
            .Filter = "(*.dwg)|*.dwg"
            .Title = "Select the dwg containing Block to be placed at Section Insertion Point: "
            ' The wildcard pre-fills the file name box so only DWG files show at first.
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = False
        End With

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            blockpath = OpenFileDialog1.FileName
            txbBlockPath.Text = blockpath

        Else
            ' On Cancel the previous path stays in the field and text box.
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same pick pattern as btnPlanGuideLine_Click, but the layer goes to txbBlockLayer and
    ''' blocklayer.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim doc As Document
        Dim db As Database
        Dim ed As Editor
        doc = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        ed = doc.Editor

        ' The form must be hidden while the editor waits for the pick; it is shown again on every
        ' return path.
        Me.Hide()
        Dim selEntityResL11 As PromptEntityResult
        Dim selEntityOptsL11 As New PromptEntityOptions("")

        'Set the prompt of the selection options...
        selEntityOptsL11.Message = vbLf & "Select any entity, to select its layer, in which Section reference block will be placed: "

        'Now perform the selection...
        selEntityResL11 = doc.Editor.GetEntity(selEntityOptsL11)

        'Do something, depending on the option...
        If selEntityResL11.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()

            Exit Sub
        End If

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim ent As Entity = DirectCast(tr.GetObject(selEntityResL11.ObjectId, OpenMode.ForRead), Entity)
                txbBlockLayer.Text = ent.Layer
                blocklayer = ent.Layer
                tr.Commit()

            Catch ex As Exception
                ed.WriteMessage(ex.ToString)
                tr.Abort()

            End Try
        End Using

        'Write a new line...
        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Runs once when the form opens: settings are read first, then shown, so the boxes start with
    ''' the last saved values.
    ''' </summary>
    Private Sub Settings_Modify_Load(sender As Object, e As EventArgs) Handles Me.Load
        table_offset_X = My.Settings.TWSet_CoordOffsetX
        table_offset_Y = My.Settings.TWSet_CoordOffsetY
        table_text_height = My.Settings.TWSet_TextHeight
        table_column_offset = My.Settings.TWSet_CellDimX
        table_row_offset = My.Settings.TWSet_CellDimY
        text_layer = My.Settings.TWSet_TableTextLayer
        table_layer = My.Settings.TWSet_TableLineLayer
        sectiontag_offset_X = My.Settings.TWSet_TagOffsetX
        sectiontag_offset_y = My.Settings.TWSet_TagOffsetY
        sectiontag_height = My.Settings.TWSet_TagHeight
        tendontag_offset_X = My.Settings.TWSet_TagTendonX
        tendontag_offset_y = My.Settings.TWSet_TagTendonY
        tendontag_height = My.Settings.TWSet_TagTendonHt
        tendontag_rotation = My.Settings.TWSet_TendonTagRotation
        tag_layer = My.Settings.TWSet_TagLayer
        blocklayer = My.Settings.TWSet_BlockLayer
        blockpath = My.Settings.TWSet_BlockPath


        txbBlockLayer.Text = blocklayer
        txbBlockPath.Text = blockpath
        ' A Double is assigned to Text here and converted to a string, for example 2.5 becomes
        ' "2.5".
        txbSectionTag_Height.Text = sectiontag_height
        txbSectionTag_offset_X.Text = sectiontag_offset_X
        txbSectionTag_offset_Y.Text = sectiontag_offset_y
        txbSectionTextLayer.Text = tag_layer
        txbTendonTag_Height.Text = tendontag_height
        txbTendonTag_offset_X.Text = tendontag_offset_X
        txbTendonTag_offset_Y.Text = tendontag_offset_y
        txbTendonTag_Rotation.Text = tendontag_rotation
        txbTable_offset_X.Text = table_offset_X
        txbTable_offset_Y.Text = table_offset_Y
        txbTable_textheight.Text = table_text_height
        txbTable_Cell_X.Text = table_column_offset
        txbTable_Cell_Y.Text = table_row_offset
        txbTable_textlayer.Text = text_layer
        txbTable_LineLayer.Text = table_layer

    End Sub

    ''' <summary>
    ''' Same pick pattern, for the coordinate table text layer (txbTable_textlayer and text_layer).
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim doc As Document
        Dim db As Database
        Dim ed As Editor
        doc = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        ed = doc.Editor

        Me.Hide()
        Dim selEntityResL11 As PromptEntityResult
        Dim selEntityOptsL11 As New PromptEntityOptions("")

        'Set the prompt of the selection options...
        selEntityOptsL11.Message = vbLf & "Select any entity, to select its layer, in which Text of Coordinate Table will be placed: "

        'Now perform the selection...
        selEntityResL11 = doc.Editor.GetEntity(selEntityOptsL11)

        'Do something, depending on the option...
        If selEntityResL11.Status <> PromptStatus.OK Then
            ' Nothing was picked, so the table text layer stays as it was.
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()

            Exit Sub
        End If

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim ent As Entity = DirectCast(tr.GetObject(selEntityResL11.ObjectId, OpenMode.ForRead), Entity)
                txbTable_textlayer.Text = ent.Layer
                text_layer = ent.Layer
                tr.Commit()

            Catch ex As Exception
                ed.WriteMessage(ex.ToString)
                tr.Abort()

            End Try
        End Using

        'Write a new line...
        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Same pick pattern, for the coordinate table line layer (txbTable_LineLayer and table_layer).
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim doc As Document
        Dim db As Database
        Dim ed As Editor
        doc = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        ed = doc.Editor

        Me.Hide()
        Dim selEntityResL11 As PromptEntityResult
        Dim selEntityOptsL11 As New PromptEntityOptions("")

        'Set the prompt of the selection options...
        selEntityOptsL11.Message = vbLf & "Select any entity, to select its layer, in which Lines of Coordinate Table will be placed: "

        'Now perform the selection...
        selEntityResL11 = doc.Editor.GetEntity(selEntityOptsL11)

        'Do something, depending on the option...
        If selEntityResL11.Status <> PromptStatus.OK Then
            ' Nothing was picked, so the table line layer stays as it was.
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()

            Exit Sub
        End If

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim ent As Entity = DirectCast(tr.GetObject(selEntityResL11.ObjectId, OpenMode.ForRead), Entity)
                txbTable_LineLayer.Text = ent.Layer
                table_layer = ent.Layer
                tr.Commit()

            Catch ex As Exception
                ed.WriteMessage(ex.ToString)
                tr.Abort()

            End Try
        End Using

        'Write a new line...
        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Checks the inputs, then stores all seventeen text box values in My.Settings and closes; if a
    ''' check fails it returns early, and nothing is saved.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Comparing a String to Nothing with = is also true for an empty string, so a blank box
        ' fails here. Or does not short-circuit, so every box is tested.
        If txbBlockLayer.Text = Nothing Or txbBlockPath.Text = Nothing Or txbSectionTag_Height.Text = Nothing Or txbSectionTag_offset_X.Text = Nothing Or txbSectionTag_offset_Y.Text = Nothing Or txbSectionTextLayer.Text = Nothing Or txbTendonTag_Height.Text = Nothing Or txbTendonTag_Rotation.Text = Nothing Or txbTendonTag_offset_X.Text = Nothing Or txbTendonTag_offset_Y.Text = Nothing Or txbTable_offset_X.Text = Nothing Or txbTable_offset_Y.Text = Nothing Or txbTable_textheight.Text = Nothing Or txbTable_Cell_X.Text = Nothing Or txbTable_Cell_Y.Text = Nothing Or txbTable_textlayer.Text = Nothing Or txbTable_LineLayer.Text = Nothing Then
            MsgBox("Please provide all the inputs.", vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        ' Only the twelve numeric boxes are tested; the layer and path boxes only need to be
        ' non-blank. For example "2.5" passes and "abc" shows the message.
        If Not IsNumeric(txbSectionTag_Height.Text) Or Not IsNumeric(txbSectionTag_offset_X.Text) Or Not IsNumeric(txbSectionTag_offset_Y.Text) Or Not IsNumeric(txbTendonTag_Height.Text) Or Not IsNumeric(txbTendonTag_offset_X.Text) Or Not IsNumeric(txbTendonTag_offset_Y.Text) Or Not IsNumeric(txbTable_offset_X.Text) Or Not IsNumeric(txbTable_offset_Y.Text) Or Not IsNumeric(txbTendonTag_Rotation.Text) Or Not IsNumeric(txbTable_textheight.Text) Or Not IsNumeric(txbTable_Cell_X.Text) Or Not IsNumeric(txbTable_Cell_Y.Text) Then
            MsgBox("Please provide numeric values as inputs.", vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        ' Each text value is converted on assignment to the type of its setting; the IsNumeric
        ' check above is what lets the numeric ones convert.
        My.Settings.TWSet_CoordOffsetX = txbTable_offset_X.Text
        My.Settings.TWSet_CoordOffsetY = txbTable_offset_Y.Text
        My.Settings.TWSet_TendonTagRotation = txbTendonTag_Rotation.Text
        My.Settings.TWSet_TextHeight = txbTable_textheight.Text
        My.Settings.TWSet_CellDimX = txbTable_Cell_X.Text
        My.Settings.TWSet_CellDimY = txbTable_Cell_Y.Text

        My.Settings.TWSet_TableTextLayer = txbTable_textlayer.Text
        My.Settings.TWSet_TableLineLayer = txbTable_LineLayer.Text
        My.Settings.TWSet_TagOffsetX = txbSectionTag_offset_X.Text
        My.Settings.TWSet_TagOffsetY = txbSectionTag_offset_Y.Text
        My.Settings.TWSet_TagHeight = txbSectionTag_Height.Text
        My.Settings.TWSet_TagTendonX = txbTendonTag_offset_X.Text
        My.Settings.TWSet_TagTendonY = txbTendonTag_offset_Y.Text
        My.Settings.TWSet_TagTendonHt = txbTendonTag_Height.Text
        My.Settings.TWSet_TagLayer = txbSectionTextLayer.Text
        My.Settings.TWSet_BlockLayer = txbBlockLayer.Text
        My.Settings.TWSet_BlockPath = txbBlockPath.Text

        ' Save writes the values to the user settings store, so the next Settings_Modify_Load
        ' reads them; without it the changes last only for this session.
        My.Settings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without touching My.Settings, so layers or a path picked since opening are dropped.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Drag state shared by the three mouse handlers: whether a drag is active and the cursor's
    ''' offset from the form's top-left corner.
    ''' </summary>
    Dim drag As Boolean
    Dim mousex As Integer
    Dim mousey As Integer

    ''' <summary>
    ''' Stores the cursor's offset inside the form. For example, with the cursor at screen (500,300)
    ''' and the form at (450,280), the offset is (50,20).
    ''' </summary>
    Private Sub Settings_Modify_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        drag = True
        mousex = Windows.Forms.Cursor.Position.X - Me.Left
        mousey = Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub

    ''' <summary>
    ''' Keeps that offset fixed while dragging: moving the cursor to (600,350) puts the form at
    ''' (550,330).
    ''' </summary>
    Private Sub Settings_Modify_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        If drag Then
            Me.Top = Windows.Forms.Cursor.Position.Y - mousey
            Me.Left = Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub

    ''' <summary>
    ''' Ends the drag, so later mouse moves no longer move the form.
    ''' </summary>
    Private Sub Settings_Modify_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        drag = False
    End Sub
End Class
