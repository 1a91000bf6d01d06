' Adds AutoCAD commands that tidy the layers and colours of the active drawing, and commands that
' plot and submit PDFs. Each command method is a thin entry point: it runs a licence check and
' calls its task method only when license_found is True afterwards. The layer tasks first reject a
' drawing whose name has no folder part. They then walk entities: hatches through the COM
' document's layouts, and dimensions, layer-0 entities and colours through model space inside a
' database transaction. all_tasks_task chains the commands according to SET flags, and the
' submission tasks show the PlotPDF dialog and then fill the title block and plot, for one drawing
' or for a batch of files. Shared fields such as main_action, publish_pdf_internal, filled_dwg and
' internal_pdf_name pass state between these calls.
Imports AcadHatch = Autodesk.AutoCAD.DatabaseServices.Hatch
Imports CAD_Assist_Common_Library
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Namespace Cad_Assist
Partial Public Class Cad_Assistor : Implements IExtensionApplication

    <CommandMethod("CAHatchLayer")>
    Public Sub ALL_hatch_to_layer()
        ' license_found is read straight after the check, so the task runs only when the check has
        ' left it True.
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        hatch_to_layer_task()
    End Sub

    ''' <summary>
    ''' Moves hatches in every layout, paper space as well as model space, to the HATCH layer
    ''' through the COM document. It ends with one of three messages: none found, some not moved, or
    ''' all moved.
    ''' </summary>
    Public Sub hatch_to_layer_task()
        Try
            acDoc = Application.DocumentManager.MdiActiveDocument
            ' Path.GetDirectoryName returns an empty string for a name with no folder part, such
            ' as "Drawing1.dwg", which is how the default drawing is recognised here.
            Dim GetDirectory As String = Path.GetDirectoryName(acDoc.Name)
            ' Check if the default dwg is opened
            If GetDirectory = "" Then
                main_action = "Default Dwg"
                MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try
        ' check for Hatch Layer
        Dim acCurDb As Database
        acCurDb = acDoc.Database
        Dim LayerName As String = "HATCH"
        ' This transaction only reads the layer table and is never committed; leaving the Using
        ' block disposes it, including on the early Exit Sub.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            If acLyrTbl.Has(LayerName) = False Then
                MsgBox("Current Dwg does not contain Layer """ + LayerName + """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        End Using
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim file_opened As String = Path.GetFullPath(curDoc.Name)
        ' Process the hatch layer change
        Try
            ' The COM document is used late-bound below, so each Layer assignment changes the
            ' hatch directly, with no transaction to commit.
            AcadDoc = curDoc.GetAcadDocument()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message + " : ABORTING Operation.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End Try
        ' The flag starts as "Error" and the first hatch met turns it to "False", so "Error" after
        ' the loops means no layout holds a hatch.
        error_occured = "Error"
        Dim not_moved As Integer = 0
        With AcadDoc
            ' Layouts include the Model layout, so model space is scanned along with each paper
            ' layout; a drawing with two paper layouts gives three passes of the inner loop.
            For Each objLayout As Object In AcadDoc.Layouts
                For Each objEntity As AutoCAD.AcadEntity In CType(objLayout.block, IEnumerable)
                    If TypeOf objEntity Is AutoCAD.AcadHatch Then
                        Dim objHatch As AutoCAD.AcadHatch = CType(objEntity, AutoCAD.AcadHatch)
                        Try
                            ' A hatch that cannot be moved, for example one on a locked layer, is
                            ' counted for the closing message. It still counts as found, because
                            ' of the line that follows.
                            objHatch.Layer = LayerName
                        Catch ex As System.Exception
                            not_moved = not_moved + 1
                        End Try
                        error_occured = "False"
                    End If
                Next
            Next objLayout
        End With
        ' The "none found" case is checked before the failure count. For example, 5 hatches with 2
        ' on locked layers give "2 Hatchs could not be moved", and the success message is skipped.
        If error_occured = "Error" Then
            MsgBox("No Hatch found in the current DWG.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        If not_moved > 0 Then
            MsgBox(not_moved & " Hatchs could not be moved to """ + LayerName + """ Layer.", MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        MsgBox("All Hatchs moved to """ + LayerName + """ Layer.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
    End Sub

    <CommandMethod("CADimLayer")>
    Public Sub ALL_dim_to_layer()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        dim_to_layer_task()
    End Sub

    ''' <summary>
    ''' Follows the hatch task's pattern but uses the managed database and scans only model space.
    ''' Each dimension is reopened for write and set to DIM, and one transaction is committed at the
    ''' end so all the moves land together.
    ''' </summary>
    Public Sub dim_to_layer_task()
        Try
            acDoc = Application.DocumentManager.MdiActiveDocument
            Dim GetDirectory As String = Path.GetDirectoryName(acDoc.Name)
            ' Check if the default dwg is opened
            If GetDirectory = "" Then
                main_action = "Default Dwg"
                MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try
        ' check for Dimensions Layer
        Dim acCurDb As Database
        acCurDb = acDoc.Database
        ' LayerName is local to this Using block, so the code after it uses the literal "DIM".
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            Dim LayerName As String = "DIM"
            If acLyrTbl.Has(LayerName) = False Then
                MsgBox("Current Dwg does not contain Layer ""DIM"".", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        End Using
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb1 As Database = curDoc.Database
        error_occured = "Error"
        Dim not_moved As Integer = 0
        Using acTrans As Transaction = acCurDb1.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb1.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim adbobj As Object = Nothing
            For Each objId As ObjectId In acBlkTblRec
                ' Each entity is opened for read first, and only dimensions are opened again for
                ' write within the same transaction.
                adbobj = acTrans.GetObject(objId, OpenMode.ForRead)
                If TypeOf (adbobj) Is Dimension Then
                    Try
                        ' adbobj is declared as Object, so this assignment is late-bound. A
                        ' dimension that cannot be opened for write, for example one on a locked
                        ' layer, is counted for the closing message, and it still counts as found.
                        adbobj = acTrans.GetObject(objId, OpenMode.ForWrite)
                        adbobj.Layer = "DIM"
                    Catch ex As System.Exception
                        not_moved = not_moved + 1
                    End Try
                    error_occured = "False"
                End If
            Next
            ' Commit runs even when some dimensions failed, so the successful moves are kept and
            ' the failures are only counted.
            acTrans.Commit()
        End Using
        If error_occured = "Error" Then
            MsgBox("No Dimensions Found in the current DWG.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        If not_moved > 0 Then
            MsgBox(not_moved & " Dimensions could not be moved to ""DIM"" Layer.", MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        MsgBox("All Dimensions moved to ""DIM"" Layer.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
    End Sub

    <CommandMethod("CACheck0Layer")>
    Public Sub CHECK_for_0_Layer()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        check_for_0_layer_task()
    End Sub

    ''' <summary>
    ''' Counts the model-space entities whose layer name equals "0" exactly and reports the number;
    ''' nothing in the drawing is changed.
    ''' </summary>
    Public Sub check_for_0_layer_task()
        Try
            acDoc = Application.DocumentManager.MdiActiveDocument
            Dim GetDirectory As String = Path.GetDirectoryName(acDoc.Name)
            ' Check if the default dwg is opened
            If GetDirectory = "" Then
                main_action = "Default Dwg"
                MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try
        ' ================================================================
        ' Check for Entities in 0 Layer
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb2 As Database = curDoc.Database
        Dim entities_found As String = "No"
        Dim no_enttities As Integer = 0
        ' Nothing is opened for write in this transaction, so the commit below saves no changes.
        Using acTrans As Transaction = acCurDb2.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb2.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim adbobj As Entity = Nothing
            For Each objId As ObjectId In acBlkTblRec
                adbobj = acTrans.GetObject(objId, OpenMode.ForRead)
                If (adbobj.Layer = "0") Then
                    entities_found = "Yes"
                    ' For example, 12 entities with 3 of them on layer "0" give the message "3
                    ' Entities are in "0" Layer".
                    no_enttities = no_enttities + 1
                End If
            Next
            acTrans.Commit()
        End Using
        If entities_found = "Yes" Then
            MsgBox(no_enttities & " Entities are in ""0"" Layer", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        Else
            MsgBox("No Entity is in ""0"" Layer", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
    End Sub

    <CommandMethod("CAColorByLayer")>
    Public Sub ALL_colors_by_layer()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        colors_by_layer_task()
    End Sub

    ''' <summary>
    ''' Sets the colour of model-space entities to BYLAYER, skipping entities already at index 256
    ''' and any whose layer name contains "RevCloud". After the first failure no further entities
    ''' change, but the transaction is still committed, so earlier changes stay.
    ''' </summary>
    Public Sub colors_by_layer_task()
        Try
            acDoc = Application.DocumentManager.MdiActiveDocument
            Dim GetDirectory As String = Path.GetDirectoryName(acDoc.Name)
            ' Check if the default dwg is opened
            If GetDirectory = "" Then
                main_action = "Default Dwg"
                MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try
        Dim curDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb1 As Database = curDoc.Database
        ' The flag starts as "False" here, unlike the hatch and dimension tasks, because it marks
        ' a failure rather than whether anything was found.
        error_occured = "False"
        Dim layer_to_avoid As String = "RevCloud"
        Dim avoid_layer As Boolean = True
        Dim colors_changed As String = "No"
        Using acTrans As Transaction = acCurDb1.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb1.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim adbobj As Entity = Nothing
            Dim orig_layer As String
            For Each objId As ObjectId In acBlkTblRec
                adbobj = acTrans.GetObject(objId, OpenMode.ForRead)
                orig_layer = adbobj.Layer
                ' Contains is case-sensitive, so entities on "RevCloud-A" or "Old_RevCloud" are
                ' skipped while entities on "REVCLOUD" are processed.
                avoid_layer = orig_layer.Contains(layer_to_avoid)
                ' For example, an entity on layer "Walls" with ColorIndex 1 is changed, one with
                ' 256 is left alone, and one on "RevCloud_1" keeps its colour whatever it is.
                If Not error_occured = "Error" And Not adbobj.ColorIndex = 256 And avoid_layer = False Then
                    Try
                        ' An entity on a locked layer cannot be opened for write, which is
                        ' reported here. Index 256 together with ColorMethod.ByLayer makes the
                        ' entity take its colour from its layer.
                        adbobj = acTrans.GetObject(objId, OpenMode.ForWrite)
                        adbobj.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                        colors_changed = "Yes"
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                        ' Once set, this flag makes the condition above false for every later
                        ' entity, so only one failure message is shown.
                        error_occured = "Error"
                    End Try
                End If
            Next
            acTrans.Commit()
        End Using
        ' After a failure the method ends without the summary message, though the changes made
        ' before it were committed.
        If error_occured = "Error" Then
            Exit Sub
        End If
        If colors_changed = "Yes" Then
            MsgBox("All Entity colors made as per ""BYLAYER""", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        Else
            MsgBox("All Entity colors were as per ""BYLAYER""", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
    End Sub

    <CommandMethod("CAAllTasks")>
    Public Sub ALL_tasks()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        all_tasks_task()
    End Sub

    ''' <summary>
    ''' Every_click_start runs first and main_action is read afterwards, so drawings classed
    ''' "Default Dwg" or "Other Dwg" stop here. Each chosen step goes through its command entry
    ''' point, so the licence check repeats for each step. The steps run in a fixed order: text,
    ''' hatch, dimension, colour, then the layer-0 check, and each shows its own message.
    ''' </summary>
    Public Sub all_tasks_task()
        Every_click_start()
        If main_action = "Default Dwg" Then
            MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        If main_action = "Other Dwg" Then
            MsgBox("Dwg is not " + CA_Common_Functions.CADAssist_name + " Compatible. This function is not supported for current Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        ' Each setting must equal "Yes" exactly for its step to run.
        If SETTexttoText = "Yes" Then
            ALL_text_to_layer()
        End If
        If SETHatchtoHatch = "Yes" Then
            ALL_hatch_to_layer()
        End If
        If SETDimtoDim = "Yes" Then
            ALL_dim_to_layer()
        End If
        If SETColorbyLayer = "Yes" Then
            ALL_colors_by_layer()
        End If
        If SETCheck0Layer = "Yes" Then
            CHECK_for_0_Layer()
        End If
    End Sub

    <CommandMethod("CAPlotSettings")>
    Public Sub plot_pdf_settings_change()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        plot_pdf_settings_task()
    End Sub

    Public Sub plot_pdf_settings_task()
        ' The dialog is shown modally and its result is not read.
        Dim openform = New PlotPDF()
        openform.ShowDialog()
    End Sub

    <CommandMethod("CASubmitPDFInternal")>
    Public Sub submit_pdf_internally()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        submit_pdf_internally_task()
    End Sub

    ''' <summary>
    ''' Anything other than OK from the PlotPDF dialog cancels. The drawing must then be classed
    ''' "Presentation Dwg". The title block is filled and the PDF plotted, and the PDF is moved to
    ''' the submission folders only when submission_folder_entry is True.
    ''' </summary>
    Public Sub submit_pdf_internally_task()
        Dim openform = New PlotPDF()
        Try
            If Not openform.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                openform.Dispose()
                Exit Sub
            End If
        Finally
        End Try
        Every_click_start()
        If main_action = "Default Dwg" Then
            MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        If Not main_action = "Presentation Dwg" Then
            MsgBox(" This Function is not supported for this dwg file. Select a proper drawing.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        recording = "False"
        ' publish_pdf_internal is True only while Fill_in_title_block runs and is lowered again
        ' before plotting.
        publish_pdf_internal = True
        Fill_in_title_block()
        publish_pdf_internal = False
        ' internal_pdf_name and filled_dwg are read after Fill_in_title_block has run, so the call
        ' order here matters.
        Presentation_Dwg_Tasks.plot_pdf_final(internal_pdf_name, filled_dwg)
        If submission_folder_entry = True Then
            Presentation_Dwg_Tasks.Move_pdfs_to_Internal_submission_folders(submission_directory_transfer, internal_pdf_name)
            Exit Sub
        End If
        MsgBox("Due to non-availability of Submission Directory Details in Support File, Internal Submission Process has been bypassed. However, PDF has been plotted & saved in the Same folder as file location.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
    End Sub

    ''' <summary>
    ''' CommandFlags.Session runs the command in application context, which lets it open and close
    ''' other drawings during the batch; it uses the advanced licence check.
    ''' </summary>
    <CommandMethod("CASubmitPDFMultInternal", CommandFlags.Session)>
    Public Sub plot_pdf_Mult_dwg()
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Exit Sub
        End If
        submit_pdf_mult_internally_task()
    End Sub

    ''' <summary>
    ''' Runs the single-drawing submission over a batch. It collects paths from a multi-select
    ''' dialog and reaches AutoCAD through COM. Each drawing that is not open elsewhere and is
    ''' classed as a presentation or LASTREV drawing is opened, filled, plotted, saved and closed.
    ''' Drawings with any other class are closed unsaved.
    ''' </summary>
    Public Sub submit_pdf_mult_internally_task()
        Dim openform = New PlotPDF()
        Try
            If Not openform.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                openform.Dispose()
                Exit Sub
            End If
        Finally
        End Try
        ' Populate pdf names from list
        Dim filenames As String() = New String(1000) {}
        recording = "False"
        mult_recording = "True"
        ' The flag is saved to user settings before the batch starts and cleared again when the
        ' batch ends or stops early.
        My.Settings.Mult_Record_Process = True
        My.Settings.Save()
        support_open = False
        Dim fileOpen As New OpenFileDialog()
        With fileOpen
            .Filter = "Presentation Dwg(*.dwg)|*.dwg"
            .Title = "Select Multiple Presentation Dwg Files for Submitting Internally: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With
        ' Counting starts at 1 so that slot 0 stays free for the file count written after the
        ' loop.
        Dim file_index As Integer = 1
        Dim fileName As String
        If fileOpen.ShowDialog() = DialogResult.OK Then
            For Each fileName In fileOpen.FileNames
                filenames(file_index) = fileName
                file_index = file_index + 1
            Next
        Else
            ' Cancelling the file dialog clears both batch flags before leaving, so no batch state
            ' is left set.
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Exit Sub
        End If
        ' Slot 0 holds the count of selected files, stored as text, and the paths sit in slots 1
        ' upward. The array has slots 0 to 1000, so it holds up to 1000 paths. For example,
        ' picking 3 files leaves file_index at 4, and slot 0 becomes "3".
        filenames(0) = file_index - 1
        ' The flag is True in all the code shown, so each drawing opened below is closed after it
        ' is handled.
        Dim publishCloseFiles As Boolean = True
        Try
            ' GetObject attaches to an AutoCAD instance that is already running; only if that
            ' fails does CreateObject start a new one.
            AcadApp = GetObject(, "autocad.Application")
        Catch
            Try
                AcadApp = CreateObject("autocad.Application", "")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End Try
        End Try
        Dim skip_dwg As Integer
        Dim submitted_count As Integer = 0
        ' Slot 0 holds text such as "3", which VB converts back to the integer 3 here.
        Dim file_count As Integer = filenames(0)
        For file_index = 1 To file_count
            skip_dwg = 0
            Dim oFile As New System.IO.FileInfo(filenames(file_index))
            Dim bExists As Boolean = oFile.Exists
            Dim bReadOnly As Boolean
            ' The read-only check is made only for a file that exists on disk.
            If bExists = True Then
                bReadOnly = oFile.IsReadOnly
                If bReadOnly = True Then
                    MsgBox(filenames(file_index) + " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                End If
            End If
            ' Check if the dwg is already open
            If Not bReadOnly Then
                ' Each open document's full path is compared with the selected path by exact
                ' string match; a match marks the file to be skipped so it is not opened twice.
                Dim docCollection01 As DocumentCollection = Application.DocumentManager
                Dim full_location01 As String = filenames(file_index)
                For Each LDoc As Document In docCollection01
                    Dim file_opened As String = Path.GetFullPath(LDoc.Name)
                    If file_opened = full_location01 Then
                        bReadOnly = True
                        MsgBox(filenames(file_index) + " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    End If
                Next
            End If
            If Not bReadOnly Then
                Try
                    ' The second argument opens the drawing for editing rather than read-only. A
                    ' COM failure here ends the whole batch and clears both batch flags.
                    AcadDoc = AcadApp.Documents.Open(filenames(file_index), False)
                Catch ex As System.Runtime.InteropServices.COMException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                    mult_recording = "False"
                    My.Settings.Mult_Record_Process = False
                    My.Settings.Save()
                    Exit Sub
                End Try
                ' Every_click_start runs again after each drawing is opened, and main_action is
                ' read afresh for each file.
                Every_click_start()
                ' The first comparison binds first, so the test is (main_action = "Presentation
                ' Dwg") = False. Drawings of any class other than "Presentation Dwg" and "LASTREV
                ' Dwg" are marked to skip.
                If main_action = "Presentation Dwg" = False And Not main_action = "LASTREV Dwg" Then
                    MsgBox(filenames(file_index) + " is not a Presentation Dwg." + vbLf + "Please select proper dwgs." + vbLf + "Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    skip_dwg = 1
                End If
                If skip_dwg = 0 Then
                    recording = "False"
                    If skip_dwg = 0 Then
                        ' Reset for each drawing, so submitted_count counts only the drawings where
                        ' Fill_in_title_block set filled_dwg.
                        filled_dwg = False
                        ' As in the single-drawing task, publish_pdf_internal is True only around
                        ' the title-block fill.
                        publish_pdf_internal = True
                        Fill_in_title_block()
                        publish_pdf_internal = False
                        Presentation_Dwg_Tasks.plot_pdf_final(internal_pdf_name, filled_dwg)
                        If submission_folder_entry = True Then
                            ' The PDF is moved for each processed drawing whenever submission
                            ' details are available, whether or not filled_dwg was set.
                            Presentation_Dwg_Tasks.Move_pdfs_to_Internal_submission_folders(submission_directory_transfer, internal_pdf_name)
                        End If
                        If filled_dwg = True Then
                            submitted_count = submitted_count + 1
                        End If
                        If publishCloseFiles = True Then
                            ' Close(True) saves the filled title block; skipped drawings are
                            ' closed with Close(False) below, which discards changes.
                            AcadDoc.Close(True)
                        End If
                    End If
                End If
                If skip_dwg = 1 Then
                    If publishCloseFiles = True Then
                        AcadDoc.Close(False)
                    End If
                End If
            End If
        Next
        ' For example, with 4 files selected, 1 already open and 1 of the wrong class, and
        ' filled_dwg set for the other 2, the message reads "Successfully submitted 2".
        mult_recording = "False"
        If submitted_count = 0 Then
            MsgBox("No Drawings has been Submitted. Please check.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            ' The jump skips only the success message; the saved batch flag is still cleared
            ' below.
            GoTo completion_msgbox_skip_entry
        End If
        MsgBox("Successfully submitted " & submitted_count & " number of Dwgs internally.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
completion_msgbox_skip_entry:
        My.Settings.Mult_Record_Process = False
        My.Settings.Save()

    End Sub
#Disable Warning IDE1006 ' Naming Styles

End Class
#Enable Warning IDE1006 ' Naming Styles
End Namespace
