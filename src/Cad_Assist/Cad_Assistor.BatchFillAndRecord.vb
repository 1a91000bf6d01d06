' Runs title-block filling or recording over a batch of chosen drawings, opens a rename dialog,
' and attaches a serial-numbered XREF from a project's SUPPORT folder into paper space. Each batch
' command checks the advanced license and then calls a task method. That method puts the chosen
' files into an array whose slot 0 holds the count. It opens each drawing through the COM AcadApp,
' classifies it with Every_click_start and processes it with Fill_in_title_block, counting a
' drawing only when filled_dwg comes back True. The shared flags recording, mult_recording and
' plot_or_not and the persisted Mult_Record_Process setting are set before the loop and reset when
' the loop ends or an opening fails.
Imports System.EnterpriseServices
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Imports System.IO
Imports System.Xml.XPath
Imports System.Data.SqlClient

Imports System.Windows.Forms
Imports Cad_Assist.HelperFunctions
Imports Cad_Assist.ProjStd_BOQ
Imports CAD_Assist_Common_Library

Namespace Cad_Assist
Partial Public Class Cad_Assistor
    Implements IExtensionApplication
#Region "Declarations"
#End Region
#Region " FILL_Mult_dwg"
    ''' <summary>
    ''' CommandFlags.Session runs the command in application context, which lets it open, switch
    ''' between and close several documents during one command.
    ''' </summary>
    <CommandMethod("CAFillMult", CommandFlags.Session)>
    Public Sub FILL_Mult_dwg()
        ' The wait cursor is set before the license check, so the failure branch must restore it.
        Cursor.Current = Cursors.WaitCursor
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        fill_mult_dwg_task()
    End Sub

    Public Sub fill_mult_dwg_task()
        ' Slot 0 holds the file count as text and the paths start at slot 1; the loops below read
        ' from 1 up to the value in slot 0.
        Dim Multdwg(1000) As String
        recording = "False"
        mult_recording = "True"
        My.Settings.Mult_Record_Process = True
        My.Settings.Save()
        support_open = False
        Dim dlg As New OpenFileDialog
        With dlg
            .Filter = "Presentation Dwg(*.dwg)|*.dwg"
            .Title = "Select Multiple Presentation Dwg Files for Filling of Title Block: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With
        ' index starts at 1 so that slot 0 stays free for the count.
        Dim index As Integer = 1
        If dlg.ShowDialog = DialogResult.OK Then
            For Each file As String In dlg.FileNames
                Multdwg(index) = file
                index = index + 1
            Next
        Else
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        ' index is always one past the last slot filled, so choosing three files fills slots 1 to
        ' 3, leaves index at 4 and stores "3" here.
        Multdwg(0) = CStr(index - 1)
        Dim Doyouwanttoclosedwgs As Boolean
        Doyouwanttoclosedwgs = False
        Dim userinputDwgClose As MsgBoxResult
        ' Yes saves and closes each filled drawing, No leaves the drawings open, and Cancel aborts
        ' before any drawing is opened.
        userinputDwgClose = MsgBox("Do you want to close Dwgs after filling up of Title Block?", MsgBoxStyle.YesNoCancel, CA_Common_Functions.CADAssist_name)
        If userinputDwgClose = MsgBoxResult.Yes Then Doyouwanttoclosedwgs = True
        If userinputDwgClose = MsgBoxResult.Cancel Then
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        Try
            ' GetObject attaches to a running AutoCAD instance, and CreateObject starts a new one
            ' only if that attach throws.
            AcadApp = GetObject(, "autocad.Application")
        Catch
            Try
                AcadApp = CreateObject("autocad.Application")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Cursor.Current = Cursors.Default
                Exit Sub
            End Try
        End Try
        Dim Totaldwgsfilled As Integer
        Totaldwgsfilled = 0
        For i = 1 To CInt(Multdwg(0))
            ' Errorinfile is 0 while the current drawing is usable and 1 once it must be skipped.
            Dim Errorinfile As Integer
            Errorinfile = 0
            Dim finfo As New FileInfo(Multdwg(i))
            Dim blnFileExists As Boolean = finfo.Exists
            Dim blnReadOnly As Boolean
            ' The read-only attribute is read only for files that exist.
            If blnFileExists = True Then
                blnReadOnly = finfo.IsReadOnly
                If blnReadOnly = True Then MsgBox(Multdwg(i) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            End If
            If Not blnReadOnly Then
                ' If a selected path equals the full path of a document already open in this
                ' session, the file is treated like a read-only one and skipped.
                Dim docCollection As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                Dim AutoCADDrawingFullpath As String
                AutoCADDrawingFullpath = Multdwg(i)
                For Each drawingDocument As Document In docCollection
                    Dim oDocumentpath As String
                    oDocumentpath = IO.Path.GetFullPath(drawingDocument.Name)
                    If oDocumentpath = AutoCADDrawingFullpath Then
                        blnReadOnly = True
                        MsgBox(Multdwg(i) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    End If
                Next
            End If
            If Not blnReadOnly Then
                Try
                    ' The second argument opens the drawing writable. A failure to open ends the
                    ' whole batch, not just this file, and no summary count is shown.
                    AcadDoc = AcadApp.Documents.Open(Multdwg(i), False)
                Catch ex As System.Exception
                    Cursor.Current = Cursors.Default
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                    mult_recording = "False"
                    close_excelfile_macro_mult()
                    My.Settings.Mult_Record_Process = False
                    My.Settings.Save()
                    Exit Sub
                End Try
                ' Every_click_start sets main_action for the newly opened drawing, and only
                ' "Presentation Dwg" goes on to filling.
                Every_click_start()
                If Not main_action = "Presentation Dwg" Then
                    MsgBox(Multdwg(i) & " is not a Presentation Dwg." & vbLf & "Please select proper dwgs." & vbLf & "Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    Errorinfile = 1
                End If
                If Errorinfile = 0 Then
                    ' In this batch recording is forced to "False" for each drawing, while the
                    ' record batch sets it to "True" at the same point.
                    recording = "False"
                    If Errorinfile = 0 Then
                        ' filled_dwg is cleared first, so a drawing counts only if
                        ' Fill_in_title_block sets it back to True.
                        filled_dwg = False
                        Fill_in_title_block()
                        If filled_dwg = True Then Totaldwgsfilled = Totaldwgsfilled + 1
                        If Doyouwanttoclosedwgs Then
                            ' Close(True) saves the filled title block before closing.
                            AcadDoc.Close(True)
                        End If
                    End If
                End If
                If Errorinfile = 1 Then
                    If Doyouwanttoclosedwgs Then
                        ' A drawing that isn't a presentation drawing is closed without saving,
                        ' and only when the user asked for closing.
                        AcadDoc.Close(False)
                    End If
                End If
            End If
        Next
        ' mult_recording is cleared before close_excelfile_macro_mult runs, and the summary then
        ' reports how many drawings counted as filled.
        mult_recording = "False"
        close_excelfile_macro_mult()
        If Totaldwgsfilled = 0 Then
            MsgBox("Title block has not been filled of any Dwg. Please check.", vbInformation, CA_Common_Functions.CADAssist_name)
        Else : MsgBox("Successfully filled title block of " & Totaldwgsfilled & " number of Dwgs.", vbInformation, CA_Common_Functions.CADAssist_name)
        End If
        My.Settings.Mult_Record_Process = False
        My.Settings.Save()
        Cursor.Current = Cursors.Default
    End Sub
#End Region
#Region " RECORD_Mult_dwg"
    <CommandMethod("CARecordMult", CommandFlags.Session)>
    Public Sub RECORD_Mult_dwg()
        ' Unlike the fill command, no wait cursor is shown here.
        LICENSE_advanced_featue_check()
        If license_found = False Then Exit Sub
        record_mult_dwg_task()
    End Sub

    Public Sub record_mult_dwg_task()
        Dim dlg1 As New PlotPDF
        ' Any result other than OK from the PlotPDF dialog cancels before any flag or setting is
        ' changed.
        If Not dlg1.ShowDialog() = DialogResult.OK Then
            dlg1.Dispose()
            Exit Sub
        End If
        dlg1.Dispose()
        Dim Multdwg(1000) As String

        ' recording is "True" here, which sends Fill_in_title_block down its recording path for
        ' each drawing.
        recording = "True"
        mult_recording = "True"
        My.Settings.Mult_Record_Process = True
        My.Settings.Save()
        support_open = False
        ' plot_or_not stays True for the whole batch and goes back to False when the command ends.
        plot_or_not = True
        Dim dlg As New OpenFileDialog
        With dlg
            .Filter = "Presentation Dwg(*.dwg)|*.dwg"
            .Title = "Select Multiple Presentation Dwg Files for Recording: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With
        Dim index As Integer = 1
        If dlg.ShowDialog = DialogResult.OK Then
            For Each file As String In dlg.FileNames
                Multdwg(index) = file
                index = index + 1
            Next
        Else
            ' Every exit taken after plot_or_not has been set to True also sets it back to False.
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            plot_or_not = False
            Exit Sub
        End If
        Multdwg(0) = CStr(index - 1)
        Try
            AcadApp = GetObject(, "autocad.Application")
        Catch
            Try
                AcadApp = CreateObject("autocad.Application")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End Try
        End Try
        Dim Totaldwgsrecorded As Integer
        Totaldwgsrecorded = 0
        ' The per-file checks match the fill batch: read-only files and drawings already open in
        ' the session are skipped with a message.
        For i = 1 To CInt(Multdwg(0))
            Dim Errorinfile As Integer
            Errorinfile = 0
            Dim finfo As New FileInfo(Multdwg(i))
            Dim blnFileExists As Boolean = finfo.Exists
            Dim blnReadOnly As Boolean
            If blnFileExists = True Then
                blnReadOnly = finfo.IsReadOnly
                If blnReadOnly = True Then MsgBox(Multdwg(i) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            End If
            If Not blnReadOnly Then
                Dim docCollection As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                Dim AutoCADDrawingFullpath As String
                AutoCADDrawingFullpath = Multdwg(i)
                For Each drawingDocument As Document In docCollection
                    Dim oDocumentpath As String
                    oDocumentpath = IO.Path.GetFullPath(drawingDocument.Name)
                    If oDocumentpath = AutoCADDrawingFullpath Then
                        blnReadOnly = True
                        MsgBox(Multdwg(i) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    End If
                Next
            End If
            If Not blnReadOnly Then
                Try
                    AcadDoc = AcadApp.Documents.Open(Multdwg(i), False)
                Catch ex As System.Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                    mult_recording = "False"
                    close_excelfile_macro_mult()
                    My.Settings.Mult_Record_Process = False
                    My.Settings.Save()
                    plot_or_not = False
                    Exit Sub
                End Try

                Every_click_start()
                If Not main_action = "Presentation Dwg" Then
                    MsgBox(Multdwg(i) & " is not a Presentation Dwg." & vbLf & "Please select proper dwgs." & vbLf & "Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    Errorinfile = 1
                End If
                If Errorinfile = 0 Then
                    recording = "True"
                    'Checking whether XRefs are open or readonly
                    check_if_Xref_readonly()
                    If readonly_MainDwg = "Yes" Then
                        MsgBox("Attached XRefs in Dwg " & Multdwg(i) & " to be recorded are either open or ""Read-Only"". Please Check. Moving to Next Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                        Errorinfile = 1
                    End If
                    ' An XREF outside the project skips the drawing without a message from this
                    ' method.
                    If Xref_out_ofproject = True Then Errorinfile = 1
                    If Errorinfile = 0 Then
                        filled_dwg = False
                        Fill_in_title_block()
                        If filled_dwg = True Then Totaldwgsrecorded = Totaldwgsrecorded + 1
                        ' Recorded drawings are always saved and closed here, whatever the user
                        ' chose in the fill batch.
                        AcadDoc.Close(True)
                    End If
                End If
                If Errorinfile = 1 Then
                    ' Every skipped drawing is closed without saving, whether it failed the
                    ' presentation check or the XREF checks.
                    AcadDoc.Close(False)
                End If
            End If
        Next
        mult_recording = "False"
        close_excelfile_macro_mult()
        If Totaldwgsrecorded = 0 Then
            MsgBox("No Dwg has been recorded. Please check the selected Files.", vbInformation, CA_Common_Functions.CADAssist_name)
        Else
            ' submission_folder_entry only changes the wording of the success message.
            If submission_folder_entry = True Then
                MsgBox("Successfully recorded " & Totaldwgsrecorded & " number of Dwgs & also saved in Submission Folder.", vbInformation, CA_Common_Functions.CADAssist_name)
            Else : MsgBox("Successfully recorded " & Totaldwgsrecorded & " number of Dwgs.", vbInformation, CA_Common_Functions.CADAssist_name)
            End If
        End If
        My.Settings.Mult_Record_Process = False
        My.Settings.Save()
        plot_or_not = False
    End Sub
#End Region
#Region " Rename_xref_pdf_project"
    <CommandMethod("CARenameDWG", CommandFlags.Session)>
    Public Sub TOOL_RENAME_XREF_dwg()
        LICENSE_advanced_featue_check()
        If license_found = False Then Exit Sub
        rename_xref_dwg_task()
    End Sub

    Public Sub rename_xref_dwg_task()
        Dim dlg As New Rename
        ' ShowDialog is modal, so the command returns only after the Rename dialog closes.
        dlg.ShowDialog()
    End Sub
#End Region
#Region "New_Presentation_Dwg"
    Public Sub New_Presentation_dwg()
        ' This command checks the default license feature instead of the advanced one used by the
        ' batch commands.
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        Dim dlg As FolderBrowserDialog = New FolderBrowserDialog()
        dlg.Description = "Select the Project Folder to create Presentation Dwg in: "
        dlg.ShowNewFolderButton = False
        Dim trgtproject As String
        If dlg.ShowDialog() = DialogResult.OK Then
            Dim SrcFolder As String = dlg.SelectedPath
            trgtproject = SrcFolder
            Dim oFileDirectory As String
            oFileDirectory = SrcFolder
            Dim oFile As String
            ' The folder counts as a project only if SUPPORT holds a file matching "Project
            ' Settings.xl*", so both .xls and .xlsx names pass. Dir returns "" when nothing
            ' matches.
            oFile = oFileDirectory & "\SUPPORT\Project Settings.xl*"
            If Dir(oFile) = "" Then
                MsgBox("Please select a valid Project Folder. Aborting...", vbCritical, CA_Common_Functions.CADAssist_name)
                Error_in_project = True
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        Workingdir = trgtproject
        Dim proj_settings As CAD_Assist_Common_Library.ProjectSettings_Drafting = Nothing
        Dim Options_UpdateForm As Boolean = True
        ' If proj_settings comes back as Nothing, the settings could not be read: main_action
        ' becomes "Other Dwg", settings_file_error is set, and nothing is created.
        Drafting_Project_Settings_Helper.Open_ProjectSettings(Workingdir, proj_settings, Options_UpdateForm)
        If IsNothing(proj_settings) Then
            main_action = "Other Dwg"
            settings_file_error = True
            Exit Sub
        Else
            ' The stored settings are copied into memory only when Options_UpdateForm is True
            ' after the call.
            If Options_UpdateForm = True Then update_memory_from_settings(proj_settings)
        End If
        ' Cancelling the box returns an empty string, which IsNumeric rejects just like text.
        Dim sno As String = InputBox("Please provide the Serial Number of XREF and TITLE Block:", "Serial Number Required", "1")
        If Not IsNumeric(sno) Then
            MsgBox("Please provide a valid Serial Number only.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        ' With xrefinitial "XR" and serial "3" the pattern is "XR*3.dwg", which also matches names
        ' ending in 13 or 23, so matches are passed over until the number before ".dwg" is the
        ' serial.
        Dim path As String = supportfilepath & "\" & xrefinitial & "*" & sno & ".dwg"
        Dim Xrefname As String
        Xrefname = Dir(path)
        ' The regex takes the digits directly before ".dwg", ignoring case, and Val compares them
        ' as numbers, so "XR03.dwg" matches serial 3. With serial 3, "XR13.dwg" gives 13, which
        ' isn't 3, so Dir() fetches the next match, and "XR3.dwg" gives 3 and stops the loop.
        Do While Xrefname <> "" AndAlso Val(System.Text.RegularExpressions.Regex.Match(Xrefname, "\d*(?=\.dwg$)", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Value) <> Val(sno)
            Xrefname = Dir()
        Loop
        ' An empty name means Dir ran out of matches before any name had the exact serial.
        If Xrefname = "" Then
            MsgBox("XREF Dwg corresponding to provided Serial Number not found in SUPPORT Folder. Please Check.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        MsgBox(Xrefname)
        ' Only the file name from Dir is passed on, and New_Pres_Dwg rebuilds the full path from
        ' supportfilepath.
        New_Pres_Dwg(Xrefname)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns 0 on every path, including failures, so the result never tells the caller whether
    ''' the attachment succeeded.
    ''' </summary>
    Function New_Pres_Dwg(XRefname As String)
        Dim Xrefinsertpts(2) As Double
        Dim xrefatt As AutoCAD.AcadExternalReference
        Dim Xrefnewpath As String
        Dim defpoint_layer As String
        Dim Titleblock_Layer As String
        Dim absolute_path As String
        Dim Count As Integer
        Count = 0
        defpoint_layer = "0"
        Titleblock_Layer = "0"
        Dim oFileDirectory As String
        Try
            Xrefinsertpts(0) = 0.0!
            Xrefinsertpts(1) = 0.0!
            Xrefinsertpts(2) = 0.0!
            oFileDirectory = supportfilepath & "\"
            ' The extension is stripped because the bare name is also used as the XREF block name,
            ' and ".dwg" is added back when the path is built.
            XRefname = System.IO.Path.GetFileNameWithoutExtension(XRefname)
            'Inserting the Primary XREF
            absolute_path = "No"
            If Not XRefname = "" Then
                ' The layer table is read in a short transaction that is disposed before any COM
                ' call, and the attachment is abandoned when layer "0" is missing.
                Dim acDb As Database = acDoc.Database
                Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()
                    Dim acLyrTbl As LayerTable = acTrans.GetObject(acDb.LayerTableId, OpenMode.ForRead)
                    If acLyrTbl.Has(defpoint_layer) = False Then
                        MsgBox("Current Dwg does not contain Layer """ & defpoint_layer & """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                        Return 0
                    End If
                End Using
                Xrefnewpath = oFileDirectory & XRefname & ".dwg"
                ' Paper space is made active before the attach, so the title block goes onto the
                ' layout rather than into model space.
                AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                ' The XREF goes in at the origin with unit scale on all three axes and zero
                ' rotation, and the final False makes it an attachment rather than an overlay.
                xrefatt = AcadDoc.PaperSpace.AttachExternalReference(Xrefnewpath, XRefname, Xrefinsertpts, 1.0, 1.0, 1.0, 0.0, False)
                xrefatt.Path = ""
                Try
                    ' A failure to move the XREF onto the layer is ignored, leaving it on the
                    ' layer it was created on.
                    xrefatt.Layer = defpoint_layer
                Catch
                End Try
            End If
        Catch
            ' Any other failure, including the attach itself, is reported through Err.Description,
            ' and the function still returns 0.
            MsgBox("Error encounterd while initializing the Dwg Setup." & vbCrLf & Err.Description, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
        End Try
        Return 0
    End Function
#End Region


End Class
End Namespace
