' Records a presentation drawing as a revision. A dialog lists the model-space xrefs of the active
' AutoCAD drawing, fills the drawing's title block from a row of an Excel support workbook, and
' writes a read-only copy with the chosen xrefs bound into the job's LASTREV folder. On load,
' Every_click_start classifies the drawing from its folder layout and file-name prefix and reads
' the project settings; check_if_Xref_readonly then repoints each xref to WORKDIR and stops the
' dialog if an xref is read-only, already open or missing. OK stores the checked names in
' Xref_to_bind and calls Fill_in_title_block, which finds the drawing's row (SNo) and runs
' SetAttributeValue and then savedwg_lastrev_NEW, whose bindxref_Model_New does the reattaching,
' binding and purging inside the copy. The Excel objects oXl and oWB, the row SNo and the sheet
' choice are shared state that must be set, in that order, before the later steps read them.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Public Class CA_XrefSelect
    ''' <summary>
    ''' Full path of the support workbook once found; Dir first leaves only the bare file name here,
    ''' and Fill_in_title_block then prefixes the SUPPORT folder.
    ''' </summary>
    Public excelfile As String
    'Microsoft Excel 
    Public oXl As Object 'Excel.Application 
    Public oXltext As Object 'Excel.Application
    'Excel
    Public oWB As Object  'Excel.Workbook
    Public ProjectWB As Object 'Excel.Workbook
    Private readsettings_again As Boolean
    ''' <summary>
    ''' Classification of the active drawing set by Every_click_start and open_Projectsettings:
    ''' "Default Dwg" for an unsaved one, or "Presentation Dwg", "XRef Dwg", "LASTREV Dwg" or "Other
    ''' Dwg"; only "Presentation Dwg" lets this dialog go on.
    ''' </summary>
    Public main_action As String
    Private analysisoption As String
    Private verify As String
    Private installdate As Date
    Public closesub As String
    ''' <summary>
    ''' True when the shared Support workbook is used and a sheet whose name starts with jobname was
    ''' found; SetAttributeValue then reads job_support_tab instead of the first sheet.
    ''' </summary>
    Private job_support_found As Boolean
    Private job_support_tab As String
    ''' <summary>
    ''' True when no job-specific workbook exists and the shared Support workbook is opened; it
    ''' selects the sheet search in Fill_in_title_block and the sheet read in savedwg_lastrev_NEW.
    ''' </summary>
    Private use_main_support As Boolean
    Private criticalmsg As String = "This Function is not allowed for this dwg."
    Private settings_file_error As Boolean
    ''' <summary>
    ''' Names of the xrefs to bind, from index 1, with their count as text in index 0. The initial
    ''' "0" makes the loops in bindxref_Model_New run zero times when OK is pressed with nothing
    ''' checked.
    ''' </summary>
    Dim Xref_to_bind() As String = {"0"}
    ''' <summary>
    ''' Copied from CheckBox2 when OK is pressed; when True, xrefs in paper-space layouts whose
    ''' names start with xrefinitial are bound as well.
    ''' </summary>
    Dim bind_layout_ornot As Boolean
    Dim dwgpath As String
    Dim error_occured As String
    ''' <summary>
    ''' Revision read from column 4 of the drawing's row; written into the REVISION attribute of the
    ''' copy and passed to the revision-cloud step.
    ''' </summary>
    Dim revision As String

    Public AcadApp As AutoCAD.AcadApplication
    Public AcadDoc As AutoCAD.AcadDocument
    ''' <summary>
    ''' Copy opened from LASTREV; all binding and purging happens in it, not in AcadDoc.
    ''' </summary>
    Public LASTREVDoc As AutoCAD.AcadDocument
    Public LayerDoc As AutoCAD.AcadDocument
    Dim layDoc As Autodesk.AutoCAD.ApplicationServices.Document
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' "Yes" when an xref file is read-only or already open in AutoCAD; set by
    ''' check_if_Xref_readonly and tested by the Load handler.
    ''' </summary>
    Public readonly_MainDwg As String
    'For this command we will use model space
    Dim moSpace As AutoCAD.AcadModelSpace
    Dim paSpace As AutoCAD.AcadPaperSpace
    Dim count As Integer
    Public dwgname As String
    ''' <summary>
    ''' Workingdir is the root folder that holds the job folders and SUPPORT; WORKDIR is built in
    ''' Fill_in_title_block as the drawing's path in the job's WORKDIR folder.
    ''' </summary>
    Public Workingdir, WORKDIR As String
    ''' <summary>
    ''' Worksheet row of the drawing's entry, 3 or more once found; every later cell read uses it.
    ''' </summary>
    Private SNo As Integer
    Private filename As String
    Private supportfile As String
    Private lastrevfile As String
    ''' <summary>
    ''' Attribute tags and their values from the support sheet, kept as parallel arrays from index
    ''' 1, with tagsnumber as the last index used. With 101 slots, a sheet with more than 100 header
    ''' columns raises an index exception, which the Catch in Fill_in_title_block reports.
    ''' </summary>
    Private atttag(100) As String
    Private newvalue(100) As String
    Private tagsnumber As Integer
    Private recording As String
    Private supportfilepath As String
    ''' <summary>
    ''' Lengths of the title-block and xref name prefixes, used with LSet so that only the start of
    ''' a block name is compared.
    ''' </summary>
    Private cartdigit As Integer
    Private CARTname As String
    Private XREFdigit As Integer
    Private xrefinitial As String
    ''' <summary>
    ''' Names of model-space xrefs from index 1, with the count as text in index 0;
    ''' check_if_Xref_readonly fills it and load_checkboxes lists it.
    ''' </summary>
    Private Xref_attached(100) As String
    Private jobdigit As Integer
    Private jobname As String
    ''' <summary>
    ''' WORKDIR folder path ending in a backslash; attach_Main_Xref_while_record joins it to the
    ''' xref name to build the file to attach.
    ''' </summary>
    Private workdir_original As String
    ''' <summary>
    ''' Name of the xref handed from bindxref_Model_New to attach_Main_Xref_while_record.
    ''' </summary>
    Private xref_to_be_attached As String
    Private import_layerfile As String
    Private dwgfullpath As String
    Private linetypeName() As String
    Private SETTitleBName As String
    Private SETXRefBName As String
    Private SETSufPres As String
    Private SETSufXRef As String
    Private SETWorkRev As String
    Private SETAttSign As String
    Private SETStorageDate As String
    Private SETProjectName As String
    Private SETAttachDraft As String
    Private SETTemplatefilename As String
    Private SETZeroZ As String
    Private SETTexttoText As String
    Private SETHatchtoHatch As String
    Private SETDimtoDim As String
    Private SETColorbyLayer As String
    Private SETBindLayBlock As String
    Private SETCheck0Layer As String
    Private SETPC3Filename As String
    Private SETRevCloudControl As String
    Public Project_dir As String
    ''' <summary>
    ''' True when an xref file is missing from WORKDIR or its path does not start with Workingdir.
    ''' </summary>
    Public Xref_out_ofproject As Boolean


    Private Sub XrefSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Sets main_action, the folder fields and the settings; every check below depends on them.
        Every_click_start()
        If Me.main_action = "Default Dwg" Then
            MsgBox(criticalmsg, MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Me.Close()
            Exit Sub
        End If
        If main_action <> "Presentation Dwg" Then
            MsgBox(" This Function is not supported for this dwg file. Select a proper drawing.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Me.Close()
            Exit Sub
        End If
        ' Makes Fill_in_title_block go on to savedwg_lastrev_NEW after the attributes are written.
        recording = "True"
        'check if Xref is 'Read Only for this Dwg
        check_if_Xref_readonly()
        If readonly_MainDwg = "Yes" Then
            MsgBox("Attached XRefs in Dwg to be recorded are either open or ""Read-Only"". Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Me.Close()
            Exit Sub
        End If
        If Xref_out_ofproject = True Then
            MsgBox("Attached XRefs in Dwg are not properly referenced. Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Me.Close()
            Exit Sub
        End If
        load_checkboxes()

    End Sub


    ''' <summary>
    ''' Finds the active drawing's row in the support workbook, writes the title block and records
    ''' the revision; once the Try is entered, Excel is closed on the normal path and on errors.
    ''' </summary>
    Public Sub Fill_in_title_block()
        Dim whichsheet As String
        Dim mainsupportfile As String
        job_support_found = False

        If main_action = "Presentation Dwg" Then
            ' Strips the presentation prefix and the 4-character ".dwg": with SETSufPres "P_" and
            ' dwgname "P_A101.dwg" (10 characters), Substring(2, 10 - 6) gives "A101", the key
            ' searched in column 2.
            filename = Me.dwgname.Substring((Len(SETSufPres)), Len(Me.dwgname) - (Len(SETSufPres) + 4))
            Presentation_Dwg_Tasks.lock_Viewports()
            ' A job-specific workbook named <jobname>_Support.xl* is preferred; the wildcard
            ' accepts any Excel extension.
            supportfile = supportfilepath & "\" & jobname & "_Support.xl*"
            WORKDIR = Workingdir & "\" & jobname & "\WORKDIR\" & SETSufPres & filename & ".dwg"
            mainsupportfile = supportfilepath & "\Support.xl*"
            use_main_support = False
            Try
                Me.excelfile = ""
                ' Dir returns only the first matching file name, or an empty string when none
                ' exists.
                Me.excelfile = Dir(supportfile)
                If Me.excelfile = "" Then
                    ' Falls back to the shared Support workbook, which keeps each job's rows in a
                    ' sheet named after the job.
                    Me.excelfile = Dir(mainsupportfile)
                    If Me.excelfile <> "" Then use_main_support = True
                End If

                If Me.excelfile <> "" Then
                    Me.excelfile = supportfilepath & "\" & excelfile
                    'create a new instance of Microsoft Excel
                    Me.oXl = New Excel.Application
                    'opens the specified workbook and assigns it to the variable oWB
                    Me.oWB = oXl.Workbooks.Open(Me.excelfile, ReadOnly:=True)

                    Dim l As Integer = 0
                    ' Set off And exit flag
                    Dim exit_flag As String = "No"
                    ' Rows start at 3 and column 2 holds drawing keys; the scan stops at the first
                    ' empty cell, so rows after a gap are not reached. A match in the fifth entry
                    ' is found with l at 4, giving SNo 7.
                    If Not use_main_support Then
                        ' Transfer cells from specified workbook to text lines of following
                        whichsheet = oXl.Sheets(1).Cells(3 + l, 2).Value
                        ' An empty cell yields Nothing, which VB compares equal to "", and this
                        ' ends the loop.
                        Do While whichsheet <> "" And exit_flag = "No"
                            If whichsheet = filename Then
                                exit_flag = "Yes"
                                SNo = 3 + l
                            End If
                            l = l + 1
                            whichsheet = oXl.Sheets(1).Cells(3 + l, 2).Value
                        Loop
                        If exit_flag = "No" Then
                            MsgBox("Dwg Entry not found in Support File. Please Check.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        End If
                    Else
                        For c As Integer = 1 To oXl.Sheets.Count
                            ' Compares the first jobdigit characters of each sheet name with
                            ' jobname. The loop does not stop, so the last matching sheet wins.
                            If Microsoft.VisualBasic.Left(oXl.Sheets(c).name, jobdigit) = Me.jobname Then
                                job_support_tab = oXl.Sheets(c).name
                                job_support_found = True
                            End If
                        Next

                        ' Same scan as above, run on the job sheet.
                        If job_support_found = True Then
                            whichsheet = oXl.Sheets(job_support_tab).Cells(3 + l, 2).Value
                            Do While whichsheet <> "" And exit_flag = "No"
                                If whichsheet = filename Then
                                    exit_flag = "Yes"
                                    SNo = 3 + l
                                End If
                                l = l + 1
                                whichsheet = oXl.Sheets(job_support_tab).Cells(3 + l, 2).Value
                            Loop
                            If exit_flag = "No" Then
                                MsgBox("Dwg Entry not found in Support File. Please Check.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                            End If
                        Else : MsgBox("Sheet corresponding to the Job Folder not found in Support File.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                            exit_flag = "No"
                        End If

                    End If

                    ' Nothing is written unless a row was found, because every later read uses
                    ' SNo.
                    If exit_flag = "Yes" Then
                        'type the information from the support file in Att 
                        Call SetAttributeValue()
                        If Me.recording = "True" Then
                            Call savedwg_lastrev_NEW()
                        End If
                    End If
                    ' The method clears oXl and oWB, so a later call from the Catch finds nothing
                    ' left to close.
                    close_excelfile_macro()
                Else
                    MsgBox("Support File not Found", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                End If
            Catch ex As Exception
                close_excelfile_macro()
                MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            End Try

        Else : MsgBox(" This Function is not supported for this dwg file. Select a proper drawing.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Me.Close()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Creates the revision copy in LASTREV. It checks for a duplicate revision, moves the previous
    ''' revision to STORAGE, copies the WORKDIR file, opens the copy in AutoCAD, binds the chosen
    ''' xrefs in it, closes it saved and marks it read-only. It reads oXl, so it must run before
    ''' close_excelfile_macro.
    ''' </summary>
    Public Sub savedwg_lastrev_NEW()
        Dim rootdir, workdirpath, LASTREVname, storage, sourcefile, lastrevfile, Xfrid, storagefile, Newfile, oldfile, dwgnumber As String
        Dim valuesno As Integer
        Dim sheetnamechosen As String
        ' Saves the attribute changes to disk before the source file is copied.
        AcadDoc.Save()
        Dim nowDate As Date = Today()
        Dim year As Integer = DateAndTime.Year(nowDate)
        Dim month As Integer = DateAndTime.Month(nowDate)
        Dim day As Integer = DateAndTime.Day(nowDate)
        ' Builds yyyy-MM-dd with zero padding: month 3 and day 7 become "03" and "07".
        Dim todaydate As String = year & "-" & If(month < 10, "0", "") & month & "-" & If(day < 10, "0", "") & day

        rootdir = Workingdir
        valuesno = SNo
        'add the filename to get the revision number
        If use_main_support = False Then
            ' Uses the first sheet for a job workbook and the job sheet for the shared workbook,
            ' matching where Fill_in_title_block found SNo.
            sheetnamechosen = oXl.Sheets(1).name
        Else : sheetnamechosen = job_support_tab
        End If
        workdirpath = rootdir & "\" & jobname & "\WORKDIR\"
        LASTREVname = rootdir & "\" & jobname & "\LASTREV\"
        storage = rootdir & "\" & jobname & "\STORAGE\"
        ' Row SNo supplies the revision (column 4), the drawing number (column 3) and the WORKDIR
        ' file key (column 2).
        Me.revision = oXl.Sheets(sheetnamechosen).Cells(valuesno, 4).Value
        'add the filename to get the Component Drawing.
        dwgnumber = oXl.Sheets(sheetnamechosen).Cells(valuesno, 3).Value
        Xfrid = workdirpath & Me.SETSufPres
        If Xfrid Is Nothing Then Xfrid = ""
        ' The source is WORKDIR\<SETSufPres><key>.dwg.
        sourcefile = Xfrid & oXl.Sheets(sheetnamechosen).Cells(valuesno, 2).Value & ".dwg"
        ' With SETStorageDate "Yes" the copy is named <number>_<rev>_<yyyy-MM-dd>.dwg, otherwise
        ' <number>_<rev>.dwg; for number D100 and revision B the plain name is D100_B.dwg.
        If SETStorageDate = "Yes" Then
            Newfile = LASTREVname & dwgnumber & "_" & Me.revision & "_" & todaydate & ".dwg"
        Else
            Newfile = LASTREVname & dwgnumber & "_" & Me.revision & ".dwg"
        End If
        ' The trailing * lets the check find this revision with or without a date suffix, first in
        ' LASTREV and then in STORAGE.
        lastrevfile = LASTREVname & dwgnumber & "_" & Me.revision & "*.dwg"
        oldfile = Dir(lastrevfile)
        lastrevfile = storage & dwgnumber & "_" & Me.revision & "*.dwg"
        storagefile = Dir(lastrevfile)

        ' An existing copy of this revision in either folder stops the run before any file is
        ' touched.
        If oldfile <> "" Or storagefile <> "" Then
            MsgBox(dwgnumber & " : Dwg with same Revision Number already exists. Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Exit Sub
        Else
            Dim backupname As String
            ' The <number>_* pattern finds an older revision of the same drawing still in LASTREV;
            ' Dir returns only the first match, so one file is moved per run.
            lastrevfile = LASTREVname & oXl.Sheets(sheetnamechosen).Cells(valuesno, 3).Value & "_*.dwg"
            oldfile = Dir(lastrevfile)
            If oldfile <> "" Then
                ' In both branches the file keeps its LASTREV file name in STORAGE.
                If SETStorageDate = "Yes" Then
                    backupname = storage & LSet(oldfile, Len(oldfile) - 4) & ".dwg"
                Else
                    backupname = storage & oldfile
                End If
                ' An existing STORAGE file of that name stops the run, so nothing there is
                ' overwritten; File.Move would throw in that case.
                If Dir(backupname) = "" Then

                    If File.Exists(LASTREVname & oldfile) Then
                        File.Move(LASTREVname & oldfile, backupname)
                    End If
                Else
                    MsgBox("A Dwg with same name exists in ""STORAGE"". Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    Exit Sub
                End If
            End If
            ' Exceptions here, such as a missing source file, propagate to the Catch in
            ' Fill_in_title_block, which closes Excel and reports them.
            File.Copy(sourcefile, Newfile)
            If Dir(Newfile) <> "" Then
                ' Reuses a running AutoCAD through COM and starts one only when none is found.
                Try
                    'Open an instance of AutoCAD.
                    AcadApp = GetObject(, "autocad.Application")
                Catch

                    Try
                        AcadApp = CreateObject("autocad.Application")
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        Exit Sub
                    End Try
                End Try

            Else
                MsgBox("File " & Newfile & " does not exist.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If

            Try
                ' The False argument opens the copy for writing, which binding and the final save
                ' need.
                LASTREVDoc = AcadApp.Documents.Open(Newfile, False)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                Exit Sub
            End Try

            ' attach_Main_Xref_while_record builds the xref file path from this WORKDIR folder.
            workdir_original = workdirpath


            Call bindxref_Model_New()

            If Me.SETRevCloudControl = "Yes" Then
                ' Runs on AcadDoc, the working drawing, with the revision just read.
                Call Presentation_Dwg_Tasks.revision_cloud_works(Me.AcadDoc, revision)
            End If
            Try
                ' Close(True) saves the bound copy before it is made read-only.
                Me.LASTREVDoc.Close(True)

            Catch exp As System.Exception
                MsgBox(exp.Message)
            End Try
            ' Marks the recorded revision read-only and removes any .bak file beside it;
            ' File.Delete does not throw when that file is absent.
            SetAttr(Newfile, FileAttribute.ReadOnly)
            File.Delete(Newfile.Substring(0, Len(Newfile) - 4) & ".bak")
        End If


    End Sub
    ''' <summary>
    ''' In the LASTREV copy, detaches the xref named xref_to_be_attached and attaches it again from
    ''' WORKDIR\&lt;name&gt;.dwg in model space at the origin, at scale 1 with no rotation, on layer
    ''' 0, so the bind that follows reads the WORKDIR file. Errors are shown rather than raised, so
    ''' bindxref_Model_New goes on to the next xref.
    ''' </summary>
    Public Sub attach_Main_Xref_while_record()
        Dim ALayName As String = "0"
        Dim insertionpt(2) As Double
        Dim Xobj As AutoCAD.AcadExternalReference
        Dim Xfilename, Xname As String
        Try
            '----work is done in Last revision xref
            insertionpt(0) = 0
            insertionpt(1) = 0
            insertionpt(2) = 0
            Xfilename = workdir_original
            Xname = xref_to_be_attached
            ' Detach removes the xref definition together with its references, so the one attached
            ' next is the only one left.
            LASTREVDoc.Blocks.Item(Xname).Detach()
            Xfilename = Xfilename & Xname & ".dwg"
            'Draw block reference in the selected space
            LASTREVDoc.ActiveSpace = AutoCAD.AcActiveSpace.acModelSpace
            ' The final False is the overlay flag, so the xref is attached rather than overlaid.
            Xobj = LASTREVDoc.ModelSpace.AttachExternalReference(Xfilename, Xname,
                                           insertionpt, 1.0, 1.0, 1.0, 0.0, False)
            Try
                ' A failed layer change is ignored and the xref keeps the layer it received.
                Xobj.Layer = ALayName
            Catch
            End Try
        Catch
            MsgBox("Error encounterd while recording the Drawing." & vbNewLine & Err.Description, MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
        End Try
    End Sub
    ''' <summary>
    ''' Works only on LASTREVDoc. It reattaches the chosen model-space xrefs, binds them in a second
    ''' pass, optionally binds paper-space xrefs by name prefix, detaches DRAFT and purges, and then
    ''' writes revision into each title block's REVISION attribute.
    ''' </summary>
    Public Sub bindxref_Model_New()
        Dim EnameObj As AutoCAD.AcadEntity
        Dim layout As AutoCAD.AcadLayout
        Dim Xrefname, blockname_trunc As String
        Dim blkRefObj As AutoCAD.AcadBlockReference
        Dim attRefs As Object 'AutoCAD.IAcadAttributeReference
        Dim attRef As AutoCAD.AcadAttributeReference
        Dim attVal As String
        Dim j As Integer

        'outer loop for All Layouts
        For Each layout In LASTREVDoc.Layouts
            If layout.Name = "Model" Then
                For Each EnameObj In layout.Block
                    'if entity is an external reference
                    If TypeOf EnameObj Is AutoCAD.AcadExternalReference Then
                        Dim AcadExternalReference As AutoCAD.AcadExternalReference
                        AcadExternalReference = EnameObj
                        ''Look for XREF based on the listed names
                        For i As Integer = 1 To Xref_to_bind(0)
                            If AcadExternalReference.Name = Xref_to_bind(i) Then
                                xref_to_be_attached = AcadExternalReference.Name
                                '----work is done in LastRev xref
                                Me.attach_Main_Xref_while_record()
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Binding runs as a separate pass so it works on the xrefs attached by the pass above.
        For Each layout In LASTREVDoc.Layouts
            If layout.Name = "Model" Then
                For Each EnameObj In layout.Block
                    'if entity is an external reference
                    If TypeOf EnameObj Is AutoCAD.AcadExternalReference Then
                        Dim AcadExternalReference As AutoCAD.AcadExternalReference
                        AcadExternalReference = EnameObj
                        ''Look for XREF based on the listed names
                        For i As Integer = 1 To Xref_to_bind(0)
                            If AcadExternalReference.Name = Xref_to_bind(i) Then
                                ' Bind(False) inserts the definition without prefixing its layer
                                ' and other symbol names with the xref name.
                                LASTREVDoc.Blocks.Item(AcadExternalReference.Name).Bind(False)
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Layout bind work - custom settings

        If bind_layout_ornot = True Then
            For Each layout In LASTREVDoc.Layouts

                If layout.Name <> "Model" Then
                    For Each EnameObj In layout.Block
                        If TypeOf EnameObj Is AutoCAD.AcadExternalReference Then
                            'bind it if its name starts with the XRef block name
                            Dim AcadExternalReference As AutoCAD.AcadExternalReference
                            AcadExternalReference = EnameObj
                            ' LSet cuts or pads the name to XREFdigit characters, so only the
                            ' prefix is compared: with xrefinitial "XR", "XR_GRID" gives "XR" and
                            ' matches.
                            Xrefname = LSet(AcadExternalReference.Name, XREFdigit)
                            If Xrefname = xrefinitial Then
                                LASTREVDoc.Blocks.Item(AcadExternalReference.Name).Bind(False)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        'Detach DRAFT
        If SETAttachDraft = "Yes" Then
            Try
                ' The Catch lets a drawing without a DRAFT block go on.
                LASTREVDoc.Blocks.Item("DRAFT").Detach()
            Catch
            End Try
        End If

        ' Purging is repeated because objects such as nested blocks or the layers they use only
        ' become unreferenced after an earlier purge removed what used them.
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()

        'outer loop for All Layouts
        For Each layout In LASTREVDoc.Layouts
            If layout.Name <> "Model" Then
                For Each EnameObj In layout.Block
                    'if entity is a block reference
                    If TypeOf EnameObj Is AutoCAD.AcadBlockReference Then
                        blkRefObj = EnameObj
                        ' Title blocks are found by name prefix in the same way, using cartdigit
                        ' and CARTname.
                        blockname_trunc = LSet(blkRefObj.Name, cartdigit)

                        'if the dwg is a title block name

                        If blockname_trunc = CARTname Then
                            attRefs = blkRefObj.GetAttributes

                            For j = (LBound(attRefs)) To (UBound(attRefs))
                                attRef = attRefs(j)
                                attVal = attRef.TagString
                                If attVal = "REVISION" Then

                                    ' Replaces the SETWorkRev value, which SetAttributeValue put
                                    ' in the working drawing, with the recorded revision.
                                    attRef.TextString = revision
                                End If
                            Next

                        End If
                    End If

                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Closes the workbook, quits Excel and clears both references; the Nothing checks make
    ''' repeated calls do nothing.
    ''' </summary>
    Public Sub close_excelfile_macro()
        If oWB IsNot Nothing Then
            oWB.Close()
        End If
        If oXl IsNot Nothing Then oXl.Quit()
        oWB = Nothing
        oXl = Nothing
    End Sub
    ''' <summary>
    ''' Writes the support row into the title block of every paper-space layout of AcadDoc and
    ''' replaces signature blocks. Row 1 holds attribute tag names from column 2 onwards, and row
    ''' SNo holds their values. An attribute whose tag starts with SETAttSign names a drawing in
    ''' SUPPORT\SIGNATURES; that drawing is attached at the attribute, bound and renamed to the tag,
    ''' and the attribute text is then cleared.
    ''' </summary>
    Public Sub SetAttributeValue()
        Dim tagno As Integer = 1
        Dim blockname_trunc As String
        Dim AcadBlockRef As AutoCAD.AcadBlockReference
        Dim attRefs As Object 'AutoCAD.IAcadAttributeReference
        Dim attRef As AutoCAD.AcadAttributeReference
        Dim attVal As String
        Dim headername As String
        Dim signblockname As String
        Dim signBlockRef As AutoCAD.AcadBlockReference
        Dim signaturefile As String
        Dim counter As Integer
        Dim extno As Integer
        Dim l As Integer
        Dim g As Integer

        ' Reads the first sheet unless the shared workbook with a job sheet is in use.
        If job_support_found = False Then

            ' The header scan starts in column 2 and stops at the first empty header; headers in
            ' columns 2 to 6 give tags 1 to 5, and tagsnumber ends at 5.
            headername = oXl.Sheets(1).Cells(1, tagno + 1).Value
            Do Until headername = ""

                atttag(tagno) = headername
                newvalue(tagno) = oXl.Sheets(1).Cells(SNo, tagno + 1).Value
                tagno = tagno + 1
                headername = oXl.Sheets(1).Cells(1, tagno + 1).Value
            Loop
        Else


            headername = oXl.Sheets(job_support_tab).Cells(1, tagno + 1).Value
            Do Until headername = ""

                atttag(tagno) = headername
                newvalue(tagno) = oXl.Sheets(job_support_tab).Cells(SNo, tagno + 1).Value
                tagno = tagno + 1
                headername = oXl.Sheets(job_support_tab).Cells(1, tagno + 1).Value
            Loop
        End If

        tagsnumber = tagno - 1

        Dim Xname_to_autocad(100) As String

        Dim layout As Object
        Dim EnameObj As AutoCAD.AcadEntity

        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each EnameObj In layout.Block
                    If TypeOf EnameObj Is AutoCAD.AcadBlockReference Then
                        AcadBlockRef = EnameObj
                        blockname_trunc = LSet(AcadBlockRef.Name, cartdigit)

                        If blockname_trunc = CARTname Then
                            attRefs = AcadBlockRef.GetAttributes()

                            For l = (LBound(attRefs)) To (UBound(attRefs))

                                attRef = attRefs(l)
                                attVal = attRef.TagString


                                For g = 1 To tagsnumber
                                    If attVal = atttag(g) Then
                                        ' An empty cell compares equal to Nothing and is written
                                        ' as an empty string, so the attribute is cleared rather
                                        ' than left unchanged.
                                        If newvalue(g) = Nothing Then
                                            attRef.TextString = ""
                                        Else
                                            attRef.TextString = newvalue(g)
                                        End If
                                    End If
                                Next
                                ' REVISION always receives SETWorkRev, after and regardless of any
                                ' REVISION column in the sheet.
                                If attRef.TagString = "REVISION" Then
                                    attRef.TextString = SETWorkRev
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        ' First signature pass: gathers the tags of signature attributes that hold a name, because
        ' the insertion pass below names each bound signature block after its tag.
        extno = 0
        'finding signatures 
        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each EnameObj In layout.Block
                    If TypeOf EnameObj Is AutoCAD.AcadBlockReference Then
                        AcadBlockRef = EnameObj
                        blockname_trunc = LSet(AcadBlockRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then

                            attRefs = AcadBlockRef.GetAttributes()

                            For l = (LBound(attRefs)) To (UBound(attRefs))
                                attRef = attRefs(l)

                                attVal = attRef.TagString
                                ' LSet compares only the first Len(SETAttSign) characters of the
                                ' tag, so with SETAttSign "SIGN" both SIGN1 and SIGN_CHK qualify.
                                If LSet(attVal, Len(SETAttSign)) = SETAttSign And attRef.TextString <> "" Then
                                    ' Grows the array only when more than 101 tags are collected.
                                    If extno > UBound(Xname_to_autocad) Then ReDim Preserve Xname_to_autocad(extno)
                                    Xname_to_autocad(extno) = attRef.TagString
                                    extno = extno + 1
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        ' extno now holds the last used index, or -1 when no signature was found, and -1 skips the
        ' delete loop.
        extno = extno - 1

        For counter = 0 To extno

            'to find sign blockreference and delete reference

            For Each layout In AcadDoc.Layouts
                If layout.Name <> "Model" Then
                    For Each EnameObj In layout.Block
                        If TypeOf EnameObj Is AutoCAD.AcadBlockReference Then
                            signBlockRef = EnameObj

                            signblockname = signBlockRef.Name
                            ' Deletes every reference, in any paper-space layout, whose block name
                            ' equals a collected tag.
                            If signblockname = Xname_to_autocad(counter) Then
                                Try
                                    signBlockRef.Delete()
                                Catch
                                    MsgBox("Unable to delete the Sign block" & signblockname)
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
        Next
        ' The purge removes the signature block definitions that are no longer referenced, so the
        ' tag name is free for the rename below.
        AcadDoc.PurgeAll()
        'inserting signatures with respect to value in Support
        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each EnameObj In layout.Block
                    If TypeOf EnameObj Is AutoCAD.AcadBlockReference Then
                        AcadBlockRef = EnameObj
                        blockname_trunc = LSet(AcadBlockRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then
                            attRefs = AcadBlockRef.GetAttributes()

                            For l = (LBound(attRefs)) To (UBound(attRefs))
                                attRef = attRefs(l)

                                attVal = attRef.TagString
                                If LSet(attVal, Len(SETAttSign)) = SETAttSign And attRef.TextString <> "" Then
                                    ' The attribute text is the signature drawing's file name
                                    ' without its extension.
                                    signaturefile = supportfilepath & "\SIGNATURES\" & attRef.TextString & ".dwg"

                                    AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                                    Dim extvar As Integer
                                    extvar = 0
                                    If My.Computer.FileSystem.FileExists(signaturefile) Then
                                        Try
                                            'attach the new drawing
                                            Dim otherAcadExternalReference As AutoCAD.AcadExternalReference

                                            ' Attached at the attribute's insertion point, at
                                            ' scale 1, with the tag as block name.
                                            otherAcadExternalReference = AcadDoc.PaperSpace.AttachExternalReference(signaturefile, attVal,
                                                                                attRef.InsertionPoint, 1, 1, 1, 0.0, False)
                                            extvar = 1


                                            'to make it as block and not xref
                                            If extvar = 1 Then
                                                ' Binding turns the xref into an ordinary block;
                                                ' renaming it to the tag lets the delete pass above
                                                ' find it on the next run.
                                                AcadDoc.Blocks.Item(otherAcadExternalReference.Name).Bind(False)
                                                AcadDoc.Blocks.Item(otherAcadExternalReference.Name).Name = attVal
                                            End If
                                        Catch
                                            MsgBox("Unable to attach Signature for " & attRef.TagString & " : " & attRef.TextString, MsgBoxStyle.Information, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                                        End Try

                                    Else
                                        MsgBox("Signature for " & attRef.TagString & " : " & attRef.TextString & " not available. Please check.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                                    End If
                                    ' Cleared in every case, including when the file was missing
                                    ' or the attach failed.
                                    attRef.TextString = ""
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next
        ' Removes definitions left unused by the binds and deletes.
        AcadDoc.PurgeAll()
    End Sub
    ''' <summary>
    ''' Checks each model-space xref of AcadDoc and stops at the first problem: its path is
    ''' rewritten to WORKDIR\&lt;name&gt;.dwg, and the file must then exist, not be read-only, not
    ''' be open in this AutoCAD session and lie under Workingdir. Results go to readonly_MainDwg and
    ''' Xref_out_ofproject; xrefs after the stopping point are neither repointed nor added to
    ''' Xref_attached.
    ''' </summary>
    Public Sub check_if_Xref_readonly()
        Dim Xrefchecked As Integer
        Dim EnameObj As AutoCAD.AcadEntity
        Dim layout As AutoCAD.AcadLayout

        readonly_MainDwg = "No"
        Xref_out_ofproject = False
        Dim whichfullpath As String = Workingdir & "\" & jobname & "\WORKDIR\"
        Xrefchecked = 1
        For Each layout In AcadDoc.Layouts
            If layout.Name = "Model" Then
                For Each EnameObj In layout.Block
                    If TypeOf EnameObj Is AutoCAD.AcadExternalReference Then
                        Dim AcadExternalReference As AutoCAD.AcadExternalReference
                        AcadExternalReference = EnameObj

                        Xref_attached(Xrefchecked) = AcadExternalReference.Name
                        ' Index 0 holds the running count, so it is correct even after an early
                        ' exit.
                        Xref_attached(0) = Xrefchecked
                        ' Rewrites the path stored in the drawing itself, not only the value used
                        ' for the checks.
                        AcadExternalReference.Path = whichfullpath & AcadExternalReference.Name & ".dwg"
                        Xrefchecked = Xrefchecked + 1
                        ' Check XRef if it is read Only or Opened
                        'In Main Dwg.
                        Dim checkfile As New System.IO.FileInfo(AcadExternalReference.Path)
                        Dim exist As Boolean = checkfile.Exists
                        Dim isReadOnly As Boolean
                        If exist Then
                            isReadOnly = checkfile.IsReadOnly
                            If isReadOnly = True Then
                                readonly_MainDwg = "Yes"
                                Exit Sub
                            End If
                        Else
                            Xref_out_ofproject = True
                            MsgBox("""" & AcadExternalReference.Name & """ : XRef wasn't found in the WORKDIR Folder. Please Check. Aborting..",
                                   MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If
                        ' if not readonly then Check if the drawing is opened or not
                        If isReadOnly = False Then
                            Dim acDocMgr As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
                            Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
                            Dim sourcePath As String = AcadExternalReference.Path

                            acDocMgr = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager


                            For Each acDoc In acDocMgr
                                ' Document names are normalised with GetFullPath before the string
                                ' comparison with the xref path.
                                Dim docpath As String = System.IO.Path.GetFullPath(acDoc.Name)
                                If docpath = sourcePath Then
                                    readonly_MainDwg = "Yes"
                                    Exit Sub
                                End If
                            Next

                        End If
                        ' Check if XRef is from the same project
                        If readonly_MainDwg <> "Yes" Then
                            Dim xrefpath1 As String = AcadExternalReference.Path
                            ' Compares the leading Len(Workingdir) characters of the path with
                            ' Workingdir.
                            Dim compare1 As String = xrefpath1.Substring(0, Len(Workingdir))
                            If compare1 <> Workingdir Then
                                Xref_out_ofproject = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            End If
        Next
    End Sub
    Public Sub Every_click_start()
        Dim folderpath, jobfoldername, dwgprefix, storagedir As String
        Dim lastrevdir, originaldir As String
        Try
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            folderpath = System.IO.Path.GetDirectoryName(acDoc.Name)

            ' A drawing that was never saved has a name without a folder, so it is treated as a
            ' default drawing.
            If folderpath = "" Then
                main_action = "Default Dwg"
                Exit Sub
            End If
        Catch ex As Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try
        originaldir = System.IO.Path.GetDirectoryName(acDoc.Name)
        jobfoldername = System.IO.Path.GetDirectoryName(originaldir)
        folderpath = System.IO.Path.GetDirectoryName(jobfoldername)
        ' Layout is root\jobname\<folder>\file.dwg. For root\J01\WORKDIR\P_A.dwg, Workingdir is
        ' root and jobname is J01, also when root is a drive root such as C:\.
        jobname = System.IO.Path.GetFileName(jobfoldername)
        ' jobdigit lets Fill_in_title_block compare only that many leading characters of a sheet
        ' name with jobname.
        jobdigit = Len(jobname)

        'Check if Dwg is under "LASTREV" or "STORAGE"
        Try

            dwgpath = System.IO.Path.GetFullPath(acDoc.Name)
            'below is the full path name of acDoc
            dwgfullpath = dwgpath

            Try
                ' Gets the COM AcadDocument for the same drawing, which the other methods use for
                ' layouts and blocks.
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.DocumentExtension.GetAcadDocument(acDoc)
            Catch
                main_action = ""
                Exit Sub
            End Try
            'Get the path name from where the command was run from original dwg

            dwgpath = System.IO.Path.GetDirectoryName(acDoc.Name)

            lastrevdir = "LASTREV"
            storagedir = "STORAGE"
            ' Takes the last seven characters of the drawing's folder; a folder path shorter than
            ' that makes Substring throw, and the outer Catch marks the drawing "Other Dwg".
            lastrevdir = dwgpath.Substring(Len(dwgpath) - Len(lastrevdir), Len(lastrevdir))
            storagedir = dwgpath.Substring(Len(dwgpath) - Len(storagedir), Len(storagedir))

            dwgpath = System.IO.Path.GetDirectoryName(dwgpath)
            Workingdir = System.IO.Path.GetDirectoryName(dwgpath)


            filename = System.IO.Path.GetFileName(Me.AcadDoc.Name)
            dwgname = filename
            main_action = ""


            ' Sets supportfilepath and the SET* values; if no project settings are found,
            ' main_action becomes "Other Dwg" and the prefix tests below leave it unchanged.
            open_Projectsettings()

            If settings_file_error = True Then Exit Sub

            'If Dwg is "Presentation Dwg ... Then continues"
            dwgprefix = dwgname.Substring(0, (Len(SETSufPres)))
            ' With SETSufPres "P_", the file "P_A101.dwg" has prefix "P_" and becomes
            ' "Presentation Dwg"; a file name shorter than the prefix makes Substring throw and
            ' ends in the Catch below.
            If dwgprefix = SETSufPres And main_action = "" Then main_action = "Presentation Dwg"

            'If Dwg is "XREF Dwg ... Then continues"
            dwgprefix = dwgname.Substring(0, (Len(SETSufXRef)))
            If dwgprefix = SETSufXRef And main_action = "" Then main_action = "XRef Dwg"

            'If Dwg is "LASTREV Dwg ... Then continues"
            If lastrevdir = "LASTREV" Or storagedir = "STORAGE" And (main_action = "") Then main_action = "LASTREV Dwg"
            ' A drawing still unclassified becomes "Other Dwg", which the Load handler rejects
            ' after this notice.
            If main_action = "" Then
                main_action = "Other Dwg"
                MsgBox("Dwg is not " & CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name & " Compatible. Some specific functions may not work on current Dwg.", MsgBoxStyle.Information, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            End If

        Catch ex As Exception

            main_action = "Other Dwg"
            MsgBox("Dwg is not " & CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name & " Compatible. Some specific functions may not work on current Dwg.", MsgBoxStyle.Information, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)

        End Try
    End Sub
    ''' <summary>
    ''' Sets supportfilepath first, then asks the shared helper whether Workingdir holds project
    ''' settings; the SET* fields are loaded only when it returns an object.
    ''' </summary>
    Public Sub open_Projectsettings()
        Call location_project()

        Dim existing_proj_set As CAD_Assist_Common_Library.ProjectSettings_Drafting = Nothing

        CAD_Assist_Common_Library.Drafting_Project_Settings_Helper.Open_ProjectSettings(Workingdir, existing_proj_set, False)

        If IsNothing(existing_proj_set) Then
            main_action = "Other Dwg"
        Else
            ' The values themselves come from My.Settings, not from existing_proj_set.
            Call read_project_settings()
        End If

    End Sub
    ''' <summary>
    ''' Support workbooks and the SIGNATURES folder are looked up under Workingdir\SUPPORT.
    ''' </summary>
    Public Sub location_project()
        ' Support, LASTREV, STORAGE Folder and Dwg Location Files
        supportfile = Me.excelfile
        supportfilepath = Workingdir & "\" & "SUPPORT"

    End Sub

    ''' <summary>
    ''' Copies the stored settings into fields and derives the prefix lengths that LSet uses to
    ''' match title-block and xref names; with SETTitleBName "TB", cartdigit is 2.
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

        settings_file_error = False
    End Sub


    ''' <summary>
    ''' Lists the xrefs found by check_if_Xref_readonly, indexes 1 to the count held in index 0, and
    ''' presets the two option boxes from the settings.
    ''' </summary>
    Sub load_checkboxes()
        Dim countxref As Integer
        For countxref = 1 To Xref_attached(0)
            ListofXRefs.Items.Add(Xref_attached(countxref))
        Next
        If SETBindLayBlock = "Yes" Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        If SETRevCloudControl = "Yes" Then
            chbRevCloud.Checked = True
        Else
            chbRevCloud.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Checks or unchecks every listed xref to follow the select-all box.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        '########## CHECKBOX SELECTALL 1

        If CheckBox1.Checked = True Then
            Dim i As Integer = ListofXRefs.Items.Count - 1
            For j As Integer = 0 To i
                ListofXRefs.SetItemChecked(j, True)
            Next
        End If
        If CheckBox1.Checked = False Then
            Dim i As Integer = ListofXRefs.Items.Count - 1
            For j As Integer = 0 To i
                ListofXRefs.SetItemChecked(j, False)
            Next
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the checked xrefs into Xref_to_bind from index 1, with the count in index 0; three
    ''' checked names give slots 0 to 4, with slot 4 unused. When nothing is checked, the array
    ''' keeps its previous content. The option boxes then set bind_layout_ornot and
    ''' SETRevCloudControl.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim s As Integer = ListofXRefs.CheckedItems.Count
        If s > 0 Then

            ReDim Xref_to_bind(s + 1)
            For i As Integer = 0 To s - 1

                Xref_to_bind(i + 1) = ListofXRefs.CheckedItems(i)
            Next
            Xref_to_bind(0) = s
        End If
        If CheckBox2.Checked = True Then
            bind_layout_ornot = True
        Else
            bind_layout_ornot = False
        End If
        If chbRevCloud.Checked = True Then
            SETRevCloudControl = "Yes"
        Else
            SETRevCloudControl = "No"
        End If
        ' The dialog is closed before Fill_in_title_block runs, so it is not on screen during the
        ' recording.
        Me.Close()
        Call Fill_in_title_block()
    End Sub


#Region "Move DialogBox"

    ''' <summary>
    ''' Lets the dialog be moved by dragging its client area.
    ''' </summary>
    Private drag As Boolean
    Private mousex As Integer
    Private mousey As Integer

    Private Sub XrefSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        drag = True
        ' Stores the cursor's offset from the form's top-left corner so the form keeps that offset
        ' while it moves.
        mousex = System.Windows.Forms.Cursor.Position.X - Me.Left
        mousey = System.Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub
    Private Sub XrefSelect_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If drag Then
            Me.Top = System.Windows.Forms.Cursor.Position.Y - mousey
            Me.Left = System.Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub
    Private Sub XrefSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        drag = False
    End Sub

#End Region

End Class
