' Provides the AutoCAD commands that set up and manage drafting projects, launch the tendon,
' profile and pile-grid tools, and prepare each drawing as it opens. Each command entry point runs
' a license check that sets the shared license_found flag, returns at once when it is False, and
' otherwise calls a matching task method that shows a form or palette. On document open, docopened
' calls Every_click_start, which works out the job name, Workingdir and main_action from the
' drawing path and the project settings loaded by open_Projectsettings. For presentation and
' LASTREV drawings, attach_Project_XRef then re-attaches the project layout xref and the optional
' DRAFT xref. All of this passes through shared fields, so path parsing, then settings, then
' classification, then xref attachment must run in that order.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports AutoCAD
Imports Aladdin.HASP
Imports System.Windows.Forms
Imports CAD_Assist_Common_Library
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports CAD_Assist_Common_Library.Drafting_Project_Settings_Helper

Imports System.Data.OleDb
Namespace Cad_Assist
Partial Public Class Cad_Assistor
    Implements IExtensionApplication

    ''' <summary>
    ''' Logs into the Sentinel key for the default feature, reports the result by message box and
    ''' sets license_found to match.
    ''' </summary>
    Public Sub LICENSE_register_featue_check()
        Dim this_feature As HaspFeature
        this_feature = HaspFeature.FromFeature(fid_default)
        Dim vendorCode = "<YOUR_SENTINEL_VENDOR_CODE>"
        Dim lh = New Hasp(this_feature)
        Dim status As HaspStatus = lh.Login(vendorCode)

        ' HaspNotFound and FeatureNotFound get their own explanations; any other failure code is
        ' shown by name, and its number appears in the caption.
        If status <> HaspStatus.StatusOk Then
            If status = HaspStatus.HaspNotFound Then
                MsgBox("Sentinel protection key not available.", vbCritical, "Licensing Error : " & status)
            ElseIf status = HaspStatus.FeatureNotFound Then
                MsgBox("This feature is not available in your subscription." & vbNewLine & "Please contact your System administartor.", vbCritical, "Licensing Error : " & status)
            Else
                MsgBox(status.ToString, vbCritical, "Licensing Error : " & status)
            End If
            license_found = False
        Else
            license_found = True
            MsgBox("Software License has been Registered.", vbInformation, CA_Common_Functions.CADAssist_name)
        End If

        If license_found = False Then MsgBox("However, Program will look for License on every related action.", vbInformation, CA_Common_Functions.CADAssist_name)

        ' Seek_License is turned on whatever the login result, so from now on docopened checks the
        ' license each time a drawing opens.
        My.Settings.Seek_License = True
        My.Settings.Save()

    End Sub

    <CommandMethod("CANewProject")>
    Public Sub NEWproject()

        LICENSE_Project_manage_feature_check()
        If license_found = False Then Exit Sub
        new_project_task()
    End Sub
    ''' <summary>
    ''' The settings file path is built by joining strings with no separator added here, so
    ''' Project_Settings_PathAndFile determines where the file lands under the chosen folder.
    ''' </summary>
    Public Sub new_project_task()

        Dim folderBrowse As New FolderBrowserDialog
        folderBrowse.Description = "Select the Folder in which Directory of Drafting Folders is to be Setup: "

        If folderBrowse.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Project_dir = folderBrowse.SelectedPath
            Dim Project_file_path As String = Project_dir & Project_Settings_PathAndFile

            ' An existing settings file stops the command, so a new project never overwrites one
            ' that is already set up.
            If System.IO.File.Exists(Project_file_path) Then
                MsgBox("A Project already exists in the selected Project Folder. Kindly Check. Aborting..", vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
            Else
                ' New_Project is shared between creation and editing; project_settings_work tells
                ' it which mode to run ("New" here, "Modify" in modify_project_settings_task).
                Dim Input_Form As New New_Project
                Input_Form.project_settings_work = "New"
                Input_Form.Project_directory = Project_dir
                Input_Form.ShowDialog()
            End If

        Else
        End If

    End Sub
    ''' <summary>
    ''' The string "Error" from select_drafting_folder_settings means no usable folder; any other
    ''' value is handed to the management form as the project folder.
    ''' </summary>
    Public Sub Manageproject()

        LICENSE_Project_manage_feature_check()
        If license_found = False Then Exit Sub

        Dim selectedProjectFolder As String = select_drafting_folder_settings()
        If selectedProjectFolder <> "Error" Then
            Try
                Dim manageForm As New Manage_Projects_Form()
                manageForm.selectedProjectFolder = selectedProjectFolder
                manageForm.ShowDialog()
            Catch ex As System.Exception
                ' Exceptions from building or showing the form are reported instead of being
                ' passed up into AutoCAD.
                MsgBox("Error showing form: " & ex.Message, vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
            End Try
        End If

    End Sub
    <CommandMethod("CAModifyProjectSettings")>
    Public Sub MODIFY_project_settings()

        LICENSE_Project_manage_feature_check()
        If license_found = False Then Exit Sub
        modify_project_settings_task()
    End Sub
    Public Sub modify_project_settings_task()

        Dim selectedProjectFolder As String = select_drafting_folder_settings()
        If selectedProjectFolder <> "Error" Then
            Dim Input_Form As New New_Project
            Input_Form.project_settings_work = "Modify"
            Input_Form.Project_directory = selectedProjectFolder
            Input_Form.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Shows the tendon tool as a modal dialog and passes on the feature id it needs.
    ''' </summary>
    <CommandMethod("CATendonWorks")>
    Public Sub TOOL_TENDONDWorks()
        LICENSE_Tendon_works_featue_check()
        If license_found = False Then Exit Sub
        tendon_works_task()
    End Sub

    Public Sub tendon_works_task()
        Dim Input_Form As New PT_Works
        Input_Form.fid_PTworks_pass = lic_id_Tendonworks
        Input_Form.ShowDialog()

    End Sub
    <CommandMethod("CATendonWorksPalette")>
    Public Sub TOOL_TENDONDWorks_with_palette()
        LICENSE_Tendon_works_featue_check()
        If license_found = False Then Exit Sub
        tendon_works_palette_task()
    End Sub

    ''' <summary>
    ''' The palette set is created once and kept in m_Tendon_works; later calls only make it visible
    ''' again. The DocumentToBeDestroyed handler is added only inside that first-time branch, so
    ''' docBeginDocClose is subscribed once.
    ''' </summary>
    Public Sub tendon_works_palette_task()
        If m_Tendon_works Is Nothing Then
            m_Tendon_works = New Autodesk.AutoCAD.Windows.PaletteSet("Tendon Works")
            Dim pt As New Palette_TendonWorks()
            pt.fid_PTworks_pass = lic_id_Tendonworks
            m_Tendon_works.Add("Tendon Works", pt)
            AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf docBeginDocClose
        End If
        m_Tendon_works.Visible = True
    End Sub

    ''' <summary>
    ''' Show is modeless, so the command ends while the form stays open.
    ''' </summary>
    <CommandMethod("CAProxiProfile")>
    Public Sub TOOL_PROFILEInterpolation()
        LICENSE_profile_works_featue_check()
        If license_found = False Then Exit Sub
        Dim Input_Form As New Profile_Interpolation
        Input_Form.fid_Profile_works_pass = lic_id_profileworks
        Input_Form.Show()
    End Sub

    ''' <summary>
    ''' Opened modeless like the profile tool, with the pile-grid feature id passed through.
    ''' </summary>
    <CommandMethod("CAPileGridWorks")>
    Public Sub TOOL_Pile_Grid_Works()
        LICENSE_Pile_Grid_works_featue_check()
        If license_found = False Then Exit Sub
        Dim Input_Form As New Plan_Profile_Works
        Input_Form.fid_pile_grid_works_pass = lic_id_pile_grid_works
        Input_Form.Show()
    End Sub
    ''' <summary>
    ''' location_project runs first because it sets the support paths from Workingdir, which
    ''' Every_click_start must already have set. currSettings starts as Nothing; if it is still
    ''' Nothing after loading, the drawing is marked "Other Dwg" and settings_file_error tells
    ''' Every_click_start to stop.
    ''' </summary>
    Public Sub open_Projectsettings()


        location_project()

        Dim currSettings As ProjectSettings_Drafting = Nothing
        Dim use_memory As Boolean = True

        Drafting_Project_Settings_Helper.Open_ProjectSettings(Workingdir, currSettings, use_memory)

        If IsNothing(currSettings) Then
            main_action = "Other Dwg"
            settings_file_error = True
            Exit Sub
        End If

        ' read_project_settings reads from My.Settings, so the memory update has to happen before
        ' it for the loaded values to reach the shared fields.
        If use_memory Then
            HelperFunctions.update_memory_from_settings(currSettings)
        End If


        read_project_settings()

    End Sub
    ''' <summary>
    ''' Both support values depend on Workingdir and excelfile being set first.
    ''' </summary>
    Public Sub location_project()
        supportfile = excelfile
        supportfilepath = Workingdir & "\SUPPORT"
    End Sub

    ''' <summary>
    ''' Resetting restores every My.Settings value to its default, Seek_License included, and that
    ''' value decides whether docopened checks anything.
    ''' </summary>
    <CommandMethod("CARefresh")>
    Public Sub refresh_settings()
        My.Settings.Reset()
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Copies the saved settings into shared fields. cartdigit and XREFdigit are the prefix lengths
    ''' used in later prefix tests; for example, an SETXRefBName of "XR" gives XREFdigit 2, so an
    ''' xref named "XR-101" matches in attach_Project_XRef.
    ''' </summary>
    Public Sub read_project_settings()

        SETProjectName = My.Settings.SETProjectName
        SETTitleBName = My.Settings.SETTitleBName
        SETXRefBName = My.Settings.SETXRefBName
        SETSufPres = My.Settings.SETSufPres
        SETSufXRef = My.Settings.SETSufXRef
        SETWorkRev = My.Settings.SETWorkRev
        SETAttSign = My.Settings.SETAttSign

        SETStorageDate = My.Settings.SETStorageDate
        SETAttachDraft = My.Settings.SETAttachDraft
        SETBindLayBlock = My.Settings.SETBindLayBlock

        SETRevCloudControl = My.Settings.SETRevCloudControl

        SETTemplatefilename = My.Settings.SETTemplatefilename
        SETTexttoText = My.Settings.SETTexttoText
        SETHatchtoHatch = My.Settings.SETHatchtoHatch
        SETDimtoDim = My.Settings.SETDimtoDim
        SETColorbyLayer = My.Settings.SETColorbyLayer
        SETCheck0Layer = My.Settings.SETCheck0Layer
        cartdigit = Len(SETTitleBName)
        CARTname = SETTitleBName
        XREFdigit = Len(SETXRefBName)
        xrefinitial = SETXRefBName

    End Sub
    ''' <summary>
    ''' When Seek_License is off, opening a drawing skips both the license check and drawing setup.
    ''' </summary>
    Public Sub docopened()
        If My.Settings.Seek_License = False Then Exit Sub
        LICENSE_default_feature_check()
        If license_found = False Then Exit Sub
        docopened_task()
    End Sub
    ''' <summary>
    ''' doc_opening stays True while setup runs and is cleared on every exit path, early ones
    ''' included. Nothing is done while mult_recording is "True".
    ''' </summary>
    Public Sub docopened_task()
        doc_opening = True
        If mult_recording <> "True" Then
            Try
                acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                Dim base_folder As String
                base_folder = System.IO.Path.GetDirectoryName(acDoc.Name)
                ' An empty directory name means the drawing has never been saved, so it is treated
                ' as the default drawing.
                If base_folder = "" Then
                    main_action = "Default Dwg"
                    doc_opening = False
                    Exit Sub
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                main_action = "Default Dwg"
                doc_opening = False
                Exit Sub
            End Try

            Every_click_start()

            ' Only presentation and LASTREV drawings get their xrefs re-attached, and only when
            ' recording is not "True".
            If (main_action = "Presentation Dwg" Or main_action = "LASTREV Dwg") And recording <> "True" Then attach_Project_XRef()
        End If
        doc_opening = False
    End Sub
    ''' <summary>
    ''' Sorts the active drawing into "Default Dwg", "Other Dwg", "Presentation Dwg", "XRef Dwg" or
    ''' "LASTREV Dwg" in main_action, and along the way sets jobname, Workingdir, dwgname and the
    ''' loaded settings.
    ''' </summary>
    Public Sub Every_click_start()
        Cursor.Current = Cursors.WaitCursor

        ' Cleared on each call so that a failure left over from an earlier drawing cannot affect
        ' this one.
        settings_file_error = False


        Dim tot_folder As String, stor_folder As String
        Dim lastparta As String, lastpartb As String

        Try
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            tot_folder = System.IO.Path.GetDirectoryName(acDoc.Name)
            If tot_folder = "" Then
                main_action = "Default Dwg"
                Cursor.Current = Cursors.Default
                Exit Sub
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try
        Try

            ' Climbs two folders: C:\P\JOB1\DWG\A.dwg gives C:\P\JOB1\DWG, then stor_folder
            ' C:\P\JOB1, then tot_folder C:\P.
            tot_folder = System.IO.Path.GetDirectoryName(acDoc.Name)
            stor_folder = System.IO.Path.GetDirectoryName(tot_folder)
            tot_folder = System.IO.Path.GetDirectoryName(stor_folder)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Other Dwg"
            Cursor.Current = Cursors.Default
            Exit Sub

        End Try
        ' A drawing too close to the root gives Nothing from GetDirectoryName; for example,
        ' C:\A.dwg yields Nothing for both. In VB, Nothing compares equal to "", so such drawings
        ' become "Other Dwg".
        If stor_folder = "" Or tot_folder = "" Then
            main_action = "Other Dwg"
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        ' jobname is the last part of stor_folder. For example, C:\P\JOB1\DWG\A.dwg gives
        ' stor_folder "C:\P\JOB1" and jobname "JOB1"; C:\JOB1\DWG\A.dwg gives "JOB1" as well.
        jobname = System.IO.Path.GetFileName(stor_folder)
        jobdigit = Len(jobname)

        Try

            Try
                dwgpath = System.IO.Path.GetFullPath(acDoc.Name)
                dwgfullpath = dwgpath
                Try
                    ' The COM document is required later for the file name and xref work; if it
                    ' cannot be obtained, main_action is left empty.
                    AcadDoc = acDoc.GetAcadDocument()
                Catch
                    main_action = ""
                    Cursor.Current = Cursors.Default
                    Exit Sub
                End Try

                dwgpath = System.IO.Path.GetDirectoryName(acDoc.Name)
                Dim pattern_last_rev As String = "LASTREV", pattern_storage As String = "STORAGE"


                Try

                    ' Both patterns are 7 characters long. The last 7 characters of the drawing's
                    ' folder (all of a shorter one) are compared with each pattern.
                    lastparta = Right(dwgpath, Len(pattern_last_rev))
                    lastpartb = Right(dwgpath, Len(pattern_storage))
                    ' Workingdir is two levels above the drawing's folder:
                    ' C:\P\JOB1\DWG\LASTREV\A.dwg gives C:\P\JOB1.
                    dwgpath = System.IO.Path.GetDirectoryName(dwgpath)
                    Workingdir = System.IO.Path.GetDirectoryName(dwgpath)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    main_action = "Other Dwg"
                    Cursor.Current = Cursors.Default
                    Exit Sub
                End Try

                filename = System.IO.Path.GetFileName(AcadDoc.Name)
                dwgname = filename
                main_action = ""
                ' main_action is cleared first so the prefix tests below can tell whether an
                ' earlier test already matched; loading the settings can itself set "Other Dwg".
                open_Projectsettings()
                If settings_file_error Then
                    Cursor.Current = Cursors.Default
                    main_action = "Other Dwg"
                    Exit Sub
                End If
                Dim trimmedprefix As String
                ' Each prefix test needs main_action to still be empty, so the first match wins;
                ' for example, with SETSufPres "P-", the file "P-101.dwg" becomes a presentation
                ' drawing.
                trimmedprefix = Left(dwgname, Len(SETSufPres))
                If trimmedprefix = SETSufPres And main_action = "" Then
                    main_action = "Presentation Dwg"
                End If
                trimmedprefix = Left(dwgname, Len(SETSufXRef))
                If trimmedprefix = SETSufXRef And main_action = "" Then
                    main_action = "XRef Dwg"
                End If

                ' And binds more tightly than Or, so a folder ending in LASTREV always sets
                ' "LASTREV Dwg", even after a prefix match, while STORAGE counts only when nothing
                ' else matched.
                If lastparta = pattern_last_rev Or lastpartb = pattern_storage And main_action = "" Then
                    main_action = "LASTREV Dwg"
                End If
                If main_action = "" Then
                    main_action = "Other Dwg"
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                main_action = "Other Dwg"
            End Try
        Finally
            ' The outer Finally puts the cursor back on every path through the inner block, its
            ' Exit Sub statements included.
            Cursor.Current = Cursors.Default
        End Try


    End Sub
    ''' <summary>
    ''' Scans the paper-space layouts for the project layout xref and a DRAFT xref, then detaches
    ''' and re-attaches them from the SUPPORT folder, depending on SETAttachDraft and main_action.
    ''' </summary>
    Public Sub attach_Project_XRef()
        Dim acEnt As AcadEntity
        Dim acXRef As AcadExternalReference

        Dim acLayout As AcadLayout
        ' Elements assigned Nothing take the Double default of 0, so both xrefs are inserted at
        ' the origin.
        Dim InsPt(0 To 2) As Double
        Dim acp As AcadExternalReference

        InsPt(0) = Nothing
        InsPt(1) = Nothing
        InsPt(2) = Nothing
        Dim loc As String, project_xref_name As String, xrefst As String
        Dim LayToCheck As String = "0"
        Dim LayToSetInDraft As String = "0"
        Dim project_xref_count As Integer = 0
        Try
            loc = supportfilepath & "\"
            project_xref_name = ""
            Dim Is_Draft_Present As String = "No"

            ' Iterate through all the layouts and look for the Block Reference 'title block'
            Dim layoutDoc As AutoCAD.AcadDocument = AcadDoc

            For Each acLayout In layoutDoc.Layouts

                If (acLayout.Name <> "Model") Then
                    For Each acEnt In acLayout.Block
                        If TypeOf acEnt Is AcadExternalReference Then
                            acXRef = acEnt
                            ' LSet pads or cuts the xref name to XREFdigit characters, so only its
                            ' leading part is compared with xrefinitial.
                            xrefst = LSet(acXRef.Name, XREFdigit)

                            If xrefst = xrefinitial Then
                                project_xref_name = acXRef.Name
                                project_xref_count = project_xref_count + 1
                            End If

                            If acXRef.Name = "DRAFT" Then Is_Draft_Present = "Yes"

                        End If
                    Next
                End If
            Next
            layoutDoc = Nothing

            ' More than one matching xref stops the routine before anything is detached or
            ' attached.
            If project_xref_count > 1 Then
                MsgBox("Current Dwg has multiple definitions of Layout Block:" & xrefinitial & "xxxxx." & vbNewLine &
                       "Please rectify.", vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If

            ' Layer "0" must exist before DRAFT is handled; then any existing DRAFT is detached
            ' and DRAFT.dwg is attached again from the support folder at scale 1 and rotation 0.
            If SETAttachDraft = "Yes" And main_action = "Presentation Dwg" Then

                Dim Blname As String

                Dim acCurDb As Database = acDoc.Database
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                    Dim acLyrTbl As LayerTable

                    acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)

                    If Not acLyrTbl.Has(LayToSetInDraft) Then
                        MsgBox("Current Dwg does not contain Layer " & Chr(34) & LayToSetInDraft & Chr(34) & ".", vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
                        Exit Sub
                    End If

                End Using


                If Is_Draft_Present = "Yes" Then AcadDoc.Blocks.Item("DRAFT").Detach
                Blname = loc & "DRAFT.dwg"
                AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                acp = AcadDoc.PaperSpace.AttachExternalReference(Blname, "DRAFT", InsPt, 1, 1, 1, 0, False)

                acp.Path = ""

                ' If the layer cannot be set, the error is ignored and the attached xref is kept.
                Try
                    acp.Layer = LayToSetInDraft
                Catch
                End Try

            End If
            ' With SETAttachDraft "No", a presentation drawing only loses its existing DRAFT xref.
            If SETAttachDraft = "No" And main_action = "Presentation Dwg" Then
                If Is_Draft_Present = "Yes" Then AcadDoc.Blocks.Item("DRAFT").Detach
            End If
            ' The project xref found during the scan is detached and attached again from the
            ' support folder under the same name, after the same layer "0" check.
            If project_xref_name <> "" Then

                Dim acCurDb As Database = acDoc.Database
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                    Dim acLyrTbl As LayerTable

                    acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)

                    If Not acLyrTbl.Has(LayToCheck) Then
                        MsgBox("Current Dwg does not contain Layer " & Chr(34) & LayToCheck & Chr(34) & ".", vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
                        Exit Sub
                    End If

                End Using
                AcadDoc.Blocks.Item(project_xref_name).Detach
                loc = loc & project_xref_name & ".dwg"
                AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                acp = AcadDoc.PaperSpace.AttachExternalReference(loc, project_xref_name, InsPt, 1, 1, 1, 0, False)

                acp.Path = ""

                Try
                    acp.Layer = LayToCheck
                Catch
                End Try
            End If
        Catch
            ' Any failure in this routine is shown as a single message using Err.Description.
            MsgBox("Error encounterd while initializing the Dwg Setup." & vbNewLine & Err.Description, vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
        End Try


    End Sub

    ''' <summary>
    ''' Runs with CommandFlags.Session, in the application context rather than inside one document's
    ''' command.
    ''' </summary>
    <CommandMethod("CAFill", CommandFlags.Session)>
    Public Sub FILL_titleblock_only()
        Cursor.Current = Cursors.WaitCursor
        LICENSE_default_feature_check()
        If license_found = False Then Exit Sub
        fill_titleblock_task()
    End Sub

    Public Sub fill_titleblock_task()
        ' Every_click_start has to run first because main_action and the project settings come
        ' from it; unsaved drawings are refused.
        Every_click_start()
        If main_action = "Default Dwg" Then
            MsgBox(criticalmsg, vbCritical + vbOKOnly, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        recording = "False"
        Fill_in_title_block()
        Cursor.Current = Cursors.Default
    End Sub

End Class
End Namespace
