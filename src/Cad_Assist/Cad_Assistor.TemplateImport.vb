' Provides two AutoCAD commands: one brings a project template drawing's dimension styles,
' linetypes and layer colour, linetype and lineweight settings into the active drawing, and the
' other moves text objects onto a layer named TEXT. The import path starts at the command and
' passes to a task that checks the drawing and the support files. The task rebuilds the template's
' .las layer state file when it is missing or older than the template. It then opens the template
' read-only through the AutoCAD COM application and runs the dimension style, linetype and layer
' steps in that order. These steps share class fields such as LayerDoc, AcadDoc, supportfilepath,
' SETTemplatefilename and the error_occured string, which a failing step sets to "Error" so that
' the task leaves out its success message.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports CAD_Assist_Common_Library
Namespace Cad_Assist
Partial Public Class Cad_Assistor
    Implements IExtensionApplication

    ''' <summary>
    ''' Registered as the CAImport command; the import task runs only when license_found is not
    ''' False after LICENSE_default_feature_check returns.
    ''' </summary>
    <CommandMethod("CAImport")>
    Public Sub IMPORT_template_settings()

        Call LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        import_template_settings_task()
    End Sub

    Public Sub import_template_settings_task()
        ' main_action is tested right after Every_click_start; the values "Default Dwg" and "Other
        ' Dwg" each stop the command with a message before any support file is looked at.
        Call Every_click_start()
        If main_action = "Default Dwg" Then
            MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        If main_action = "Other Dwg" Then
            MsgBox("Dwg is not " & CA_Common_Functions.CADAssist_name & " Compatible. This function is not supported for current Dwg.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        ' Both paths share one folder and base name, so for SETTemplatefilename "Std" they are
        ' Std.dwg and Std.las in the support folder; ExportLayerSettingsForFile writes its .las
        ' beside the drawing it is given, under that drawing's name, which is exactly layerfile
        ' here.
        Dim importfile As String
        importfile = supportfilepath & "\" & SETTemplatefilename & ".dwg"
        Dim layerfile As String
        layerfile = supportfilepath & "\" & SETTemplatefilename & ".las"

        If System.IO.File.Exists(importfile) = False Then
            MsgBox("File " & importfile & " does not exist.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        ' Check if layer state file exists
        If System.IO.File.Exists(layerfile) = False Then
            ' When the .las is missing, the user may build it from the template; declining, or an
            ' export that returns False, ends the command, because the layer step needs that file.
            Dim result As MsgBoxResult = MsgBox(SETTemplatefilename & ".las - Layer State File - does not exist in your Project's SUPPORT folder. Would you like to create the same?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, CA_Common_Functions.CADAssist_name)
            If result = MsgBoxResult.Yes Then
                If ExportLayerSettingsForFile(importfile) = False Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If

        ' Check the modification dates and update if necessary
        Dim importfileModifiedDate As DateTime = FileDateTime(importfile)
        Dim layerfileModifiedDate As DateTime = FileDateTime(layerfile)
        ' The value is positive when the template was saved after the .las: a template stamped
        ' 10:00:30 and a .las stamped 10:00:00 give 30, which asks for a re-export.
        Dim timeDifference As Long = DateDiff(DateInterval.Second, layerfileModifiedDate, importfileModifiedDate)

        ' Only a positive difference prompts; equal stamps or a .las newer than the template go
        ' straight on to the import.
        If timeDifference > 0 Then
            Dim result As MsgBoxResult = MsgBox("Project Template Settings file has been modified. We need to update the Layer Settings File again. Would you like to re-export the same?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, CA_Common_Functions.CADAssist_name)
            If result = MsgBoxResult.Yes Then
                If ExportLayerSettingsForFile(importfile) = False Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If

        ' Import the template settings
        error_occured = "False"
        open_template_file_and_import()
        If error_occured <> "Error" Then
            MsgBox("Project Template settings imported into the current dwg.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
    End Sub

    Sub open_template_file_and_import()
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        import_layerfile = supportfilepath & "\" & SETTemplatefilename & ".dwg"
        Dim layerfile As String
        layerfile = supportfilepath & "\" & SETTemplatefilename & ".las"

        ' The .las is checked first and then the .dwg. Each missing file sets error_occured to
        ' "Error" so the caller holds back its success message. Dir returns an empty string when
        ' nothing matches.
        If Dir(layerfile, FileAttribute.Normal) <> "" Then
            If Dir(import_layerfile, FileAttribute.Normal) <> "" Then
                Try
                    ' GetObject attaches to an AutoCAD session that is already running, and
                    ' CreateObject, which starts a new one, is tried only when that attach fails.
                    AcadApp = GetObject(, "autocad.Application")
                Catch
                    Try
                        AcadApp = CreateObject("autocad.Application")
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                        Exit Sub
                    End Try
                End Try
            Else
                MsgBox("File " & import_layerfile & " does not exist.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = "Error"
                Exit Sub
            End If

            Try
                ' The second argument opens the template read-only, so the import never writes to
                ' it; LayerDoc stays open until start_import closes it.
                LayerDoc = AcadApp.Documents.Open(import_layerfile, True)
            Catch ex As System.Runtime.InteropServices.COMException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                error_occured = "Error"
                Exit Sub
            End Try
        Else
            MsgBox(SETTemplatefilename & ".las does not exist in the support folder. Please Export Template Layer settings file in Support folder.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            error_occured = "Error"
            Exit Sub
        End If


        Call start_import()
    End Sub

    Sub start_import()
        ' Dimension styles and linetypes are read from LayerDoc, so both must run before it is
        ' closed, which happens even when one of them fails. Layers come from the .las file and
        ' need only the current drawing.
        Try
            Call import_dimstyles()
            Call import_linetypes()
        Finally
            LayerDoc.Close(False)
            LayerDoc = Nothing
        End Try
        Call import_layers()
    End Sub
    ''' <summary>
    ''' Adds to the current drawing (AcadDoc) each dimension style that the template (LayerDoc) has
    ''' and the drawing lacks. Both name lists are filled from index 1 to match the loop counters,
    ''' while the COM collections count from 0, hence Item(DIMNo - 1). Names match through a
    ''' case-sensitive string compare, and styles that already exist are left unchanged, not
    ''' overwritten with the template's settings.
    ''' </summary>
    Sub import_dimstyles()
        Dim AcadDim As AutoCAD.AcadDimStyle
        Dim DIMcount As Integer, DIMNo As Integer, DIMFlag As Integer
        Dim DIMNoEx As Integer, DIMNoA As Integer
        Dim Template_DimStyle(1000) As String
        Dim Existing_DimStyle(1000) As String
        DIMcount = AcadDoc.DimStyles.Count
        DIMNoEx = LayerDoc.DimStyles.Count
        For DIMNo = 1 To DIMNoEx
            AcadDim = LayerDoc.DimStyles.Item(DIMNo - 1)
            Template_DimStyle(DIMNo) = AcadDim.Name
        Next
        For DIMNo = 1 To DIMcount
            AcadDim = AcadDoc.DimStyles.Item(DIMNo - 1)
            Existing_DimStyle(DIMNo) = AcadDim.Name
        Next
        For DIMNo = 1 To DIMNoEx
            DIMFlag = 0
            For DIMNoA = 1 To DIMcount
                If Template_DimStyle(DIMNo) = Existing_DimStyle(DIMNoA) Then
                    DIMFlag = 1
                    Exit For
                End If
            Next
            ' Example: template styles Standard, ISO-25 and Arch against drawing styles Standard
            ' and ISO-25 leave only Arch unmatched, so Arch is added under that name and its
            ' settings are copied from the template's style of the same name.
            If DIMFlag = 0 Then
                AcadDim = AcadDoc.DimStyles.Add(Template_DimStyle(DIMNo))
                AcadDim.CopyFrom(LayerDoc.DimStyles.Item(Template_DimStyle(DIMNo)))
            End If
        Next


    End Sub
    ''' <summary>
    ''' Loads into the current drawing each template linetype the drawing lacks. The definitions
    ''' come from .lin files by name, not from the template drawing itself.
    ''' </summary>
    Sub import_linetypes()
        Dim AcadLinetype As AutoCAD.AcadLineType
        Dim LineFlag As Integer
        Dim LineNo, LinetypeNo, Linecount, LinecountEx As Integer
        ' This holds the names at indices 1 upward: the current drawing's linetypes plus any of the
        ' template's loaded during this run.
        Dim Existing_Linetype(AcadDoc.Linetypes.Count + LayerDoc.Linetypes.Count) As String
        Linecount = AcadDoc.Linetypes.Count
        LinecountEx = LayerDoc.Linetypes.Count
        ' linetypeName is a shared field resized to hold the template's linetype count at index 0
        ' and the names at 1 through that count; the matching loop reads the count back with CInt.
        ReDim linetypeName(LinecountEx)
        linetypeName(0) = LinecountEx
        For LineNo = 1 To LinecountEx
            AcadLinetype = LayerDoc.Linetypes.Item(LineNo - 1)
            linetypeName(LineNo) = AcadLinetype.Name
        Next
        ' LinecountEx is reused here: it now holds the drawing's own linetype count, and it grows
        ' by one with each successful load, so it marks the last filled slot of Existing_Linetype.
        LinecountEx = AcadDoc.Linetypes.Count
        For LineNo = 1 To LinecountEx
            AcadLinetype = AcadDoc.Linetypes.Item(LineNo - 1)
            Existing_Linetype(LineNo) = AcadLinetype.Name
        Next
        For LinetypeNo = 1 To CInt(linetypeName(0))
            Select Case linetypeName(LinetypeNo)
                ' These built-in names exist in every drawing and are not loaded from a .lin file,
                ' so they are skipped. Select Case compares case-sensitively, which is why two
                ' spellings of each name are listed.
                Case "BYLAYER", "ByLayer", "BYBLOCK", "ByBlock", "CONTINUOUS", "Continuous"
                    LineFlag = 0
                    Continue For
                Case Else
                    LineFlag = 0
                    For LineNo = 1 To LinecountEx
                        If Existing_Linetype(LineNo) = linetypeName(LinetypeNo) Then
                            LineFlag = 1
                            Exit For
                        End If
                    Next
                    If LineFlag = 0 Then
                        ' Loading tries acad.lin, then acadiso.lin, then Linetype.lin in the
                        ' support folder. Linecount is reused as a 0/1 flag set from Err.Number,
                        ' and the next file is tried only while it is 0. The message appears only
                        ' when the third file also fails.
                        On Error Resume Next
                        AcadDoc.Linetypes.Load(linetypeName(LinetypeNo), "acad.lin")
                        If Err.Number <> 0 Then
                            Linecount = 0
                        Else
                            Linecount = 1
                        End If
                        If Linecount = 0 Then
                            On Error Resume Next
                            AcadDoc.Linetypes.Load(linetypeName(LinetypeNo), "acadiso.lin")
                            If Err.Number <> 0 Then
                                Linecount = 0
                            Else
                                Linecount = 1
                            End If
                        End If
                        If Linecount = 0 Then
                            On Error Resume Next
                            AcadDoc.Linetypes.Load(linetypeName(LinetypeNo), supportfilepath & "\Linetype.lin")
                            If Err.Number <> 0 Then
                                MsgBox(linetypeName(LinetypeNo) & " Linetype is not available in ""acad.lin"",""acadiso.lin"" and Custom Linetype File: ""Linetype.lin""", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                                Linecount = 0
                            Else
                                Linecount = 1
                            End If
                        End If
                        ' Example: the drawing holds Continuous and DASHED (LinecountEx 2) and the
                        ' template holds DASHED and HIDDEN. DASHED matches, and HIDDEN loads from
                        ' acad.lin and is stored at index 3, so the list keeps pace with the
                        ' drawing.
                        If Linecount = 1 Then
                            LinecountEx = LinecountEx + 1
                            Existing_Linetype(LinecountEx) = linetypeName(LinetypeNo)
                        End If
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Applies the layer colour, linetype and lineweight recorded in the .las to the current
    ''' drawing's layers. The state is looked up as SETTemplatefilename because
    ''' ExportLayerSettingsForFile saves it under the template's file name without its extension.
    ''' </summary>
    Sub import_layers()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ldm As Autodesk.AutoCAD.DatabaseServices.LayerStateManager = acDoc.Database.LayerStateManager
        Dim layerFilePath As String = System.IO.Path.Combine(supportfilepath, SETTemplatefilename & ".las")
        Dim layerStateName As String = SETTemplatefilename

        Try
            ' Any state of that name already in the drawing is deleted first, so the import brings
            ' in the file's version rather than keeping the old one.
            If ldm.HasLayerState(layerStateName) Then
                ldm.DeleteLayerState(layerStateName)
            End If

            If Not System.IO.File.Exists(layerFilePath) Then
                MsgBox(layerFilePath & " : Not Found", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = "Error"
                Exit Sub
            End If

            ldm.ImportLayerState(layerFilePath) 'Overwrites old layer state name and bring new layer state

            If ldm.HasLayerState(layerStateName) Then
                ' Only colour, linetype and lineweight are applied. ObjectId.Null names no
                ' viewport and 0 passes no restore flags. start_import runs the linetype step
                ' before this one, so template linetypes named in the state are loaded by now
                ' wherever a .lin file had them.
                ldm.RestoreLayerState(layerStateName, ObjectId.Null, 0, Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.Color Or Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.LineType Or Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.LineWeight)
            End If


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Error importing layer state: " & ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            error_occured = "Error"
        End Try
    End Sub

    ''' <summary>
    ''' Writes a .las layer state file beside the given drawing and returns whether that succeeded.
    ''' It attaches to the AutoCAD COM application, uses the drawing if it is already open or opens
    ''' it read-only, saves a fresh layer state there and exports it. Every failure shows a message
    ''' and returns False.
    ''' </summary>
    Public Function ExportLayerSettingsForFile(dwgFilePath As String) As Boolean
        If Not System.IO.File.Exists(dwgFilePath) Then
            MsgBox("DWG file does not exist : " & dwgFilePath, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Return False
        End If

        Dim AppAcad
        Try
            AppAcad = GetObject(, "autocad.Application")
        Catch
            Try
                AppAcad = CreateObject("autocad.Application")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Return False
            End Try
        End Try

        Dim docManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        Dim targetDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim wasAlreadyOpen As Boolean = False
        Dim originalActiveDoc As Autodesk.AutoCAD.ApplicationServices.Document = docManager.MdiActiveDocument
        Dim openedForExportDoc As Object = Nothing

        ' The managed documents are searched by full path with case ignored, so a drawing the user
        ' already has open is reused and stays open afterwards.
        For Each doc As Autodesk.AutoCAD.ApplicationServices.Document In docManager
            If System.String.Compare(doc.Name, dwgFilePath, True) = 0 Then
                targetDoc = doc
                wasAlreadyOpen = True
                Exit For
            End If
        Next

        Try
            If Not wasAlreadyOpen Then
                ' The COM open does not return a managed Document, so after a short pause the
                ' DocumentManager is searched again by path to find the one just opened.
                openedForExportDoc = AppAcad.Documents.Open(dwgFilePath, ReadOnly:=True)
                System.Threading.Thread.Sleep(500)
                For Each doc As Autodesk.AutoCAD.ApplicationServices.Document In docManager
                    If System.String.Compare(doc.Name, dwgFilePath, True) = 0 Then
                        targetDoc = doc
                        Exit For
                    End If
                Next
                If targetDoc Is Nothing Then
                    MsgBox("Failed to get the Document object for: " & dwgFilePath, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    Return False
                End If
            End If

            ' The document is locked because saving a layer state changes its database; the lock
            ' is released when the Using block ends, including through the Return inside it.
            Using docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = targetDoc.LockDocument()
                Dim db As Autodesk.AutoCAD.DatabaseServices.Database = targetDoc.Database
                Dim ldm As Autodesk.AutoCAD.DatabaseServices.LayerStateManager = db.LayerStateManager
                Dim docDirectory As String = System.IO.Path.GetDirectoryName(dwgFilePath)
                Dim docName As String = System.IO.Path.GetFileNameWithoutExtension(dwgFilePath)
                ' For Std.dwg in the support folder, the file written is Std.las in that same
                ' folder and the state inside it is named Std, the name import_layers later
                ' restores.
                Dim layerFilePath As String = System.IO.Path.Combine(docDirectory, docName & ".las")

                ' A state with this name already in the template may be stale, so it is replaced by
                ' one captured from the current layers.
                If ldm.HasLayerState(docName) Then
                    ldm.DeleteLayerState(docName)
                End If
                ' The saved state records only colour, linetype and lineweight, the same mask that
                ' import_layers restores.
                ldm.SaveLayerState(docName, Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.Color Or Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.LineType Or Autodesk.AutoCAD.DatabaseServices.LayerStateMasks.LineWeight, ObjectId.Null)

                If ldm.HasLayerState(docName) Then
                    ldm.ExportLayerState(docName, layerFilePath)
                End If

                Return True ' Exit the Using block and return True
            End Using

        Catch ex As System.Exception
            MsgBox("Error exporting layer settings: " & ex.Message, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Return False
        Finally
            ' Cleanup applies only to a drawing opened here: the previous active drawing is made
            ' current again, and the read-only copy closes without saving, which drops the state
            ' added to its database. A drawing that was already open keeps the new state.
            If Not wasAlreadyOpen Then
                Try
                    If Not originalActiveDoc Is Nothing AndAlso Not originalActiveDoc.IsDisposed Then
                        docManager.MdiActiveDocument = originalActiveDoc
                    End If
                    If Not openedForExportDoc Is Nothing Then
                        openedForExportDoc.Close(False)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Error closing document: " & ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Registered as the CATextLayer command, behind the same license_found check as CAImport.
    ''' </summary>
    <CommandMethod("CATextLayer")>
    Public Sub ALL_text_to_layer()
        Call LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        text_to_layer_task()
    End Sub

    ''' <summary>
    ''' Moves text, multiline text, attribute definitions and block attributes in every layout onto
    ''' the existing layer TEXT. It counts the objects whose layer could not be changed and reports
    ''' either that count, that no text was found, or that all were moved.
    ''' </summary>
    Public Sub text_to_layer_task()
        Dim filecheck As String
        Dim trgLayer As String
        Dim acDBCurr As Database
        Dim acElement As AutoCAD.AcadEntity
        Dim acText As AutoCAD.AcadText
        Dim acAttib As AutoCAD.AcadAttribute
        Dim acMText As AutoCAD.AcadMText
        Dim OldLayer As String
        Dim k As Integer
        Dim r As Boolean
        Dim hasattrib As String
        Dim acAttribRef As AutoCAD.AcadBlockReference
        Dim attiblist As Object
        Dim attrib As AutoCAD.AcadAttributeReference
        Dim curDoc As Autodesk.AutoCAD.ApplicationServices.Document

        Try
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' An unsaved drawing's name has no folder part, so GetDirectoryName gives an empty
            ' string and the command stops with criticalmsg.
            filecheck = IO.Path.GetDirectoryName(acDoc.Name)
            If filecheck = "" Then
                main_action = "Default Dwg"
                MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            main_action = "Default Dwg"
            Exit Sub
        End Try

        trgLayer = "TEXT"
        acDBCurr = acDoc.Database

        '####### -- CHECK IF LAYER "TEXT" EXISTS -- #######
        Dim acLayerTbl As LayerTable

        ' Leaving through Exit Sub still disposes the transaction, which only reads the layer
        ' table and is never committed.
        Using acTrans As Transaction = acDBCurr.TransactionManager.StartTransaction()

            ' Get the Layer table from the drawing'
            acLayerTbl = acTrans.GetObject(acDBCurr.LayerTableId, OpenMode.ForRead)

            ' Check to see if the Layer exists or not

            If acLayerTbl.Has(trgLayer) = False Then
                MsgBox("Current Dwg does not contain Layer """ & trgLayer & """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If

        End Using
        curDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        filecheck = IO.Path.GetFullPath(curDoc.Name)

        Try
            ' The rest of the work uses the COM document, whose objects expose a Layer property
            ' that can be set directly.
            AcadDoc = curDoc.GetAcadDocument
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message & " : ABORTING Operation.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End Try

        ' error_occured starts as "Error" and serves here as a nothing-found marker: any text,
        ' multiline text, attribute definition or block reference that is met turns it to "False",
        ' even when the object is skipped for its layer.
        error_occured = "Error"
        ' An object keeps its layer when that layer's name contains RevCloud anywhere, matched
        ' case-sensitively.
        Dim layertoskip As String = "RevCloud"
        Dim not_moved As Integer = 0
        With AcadDoc
            ' Each layout's block is walked, so model space and every paper space layout are
            ' covered; within blocks, only attributes on block references are reached.
            For Each acLayout As Object In AcadDoc.Layouts
                For Each acElement In acLayout.block
                    If TypeOf acElement Is AutoCAD.AcadMText Then
                        acMText = acElement
                        OldLayer = acMText.Layer
                        r = OldLayer.Contains(layertoskip)
                        If r = False Then
                            Try
                                ' A failed layer change, for example on a locked layer, is
                                ' counted for the closing message, and the item keeps its old
                                ' layer.
                                acMText.Layer = trgLayer
                            Catch
                                not_moved = not_moved + 1
                            End Try
                        End If
                        error_occured = "False"
                    End If
                    If TypeOf acElement Is AutoCAD.AcadText Then
                        acText = acElement
                        OldLayer = acText.Layer
                        r = OldLayer.Contains(layertoskip)
                        If r = False Then
                            Try
                                acText.Layer = trgLayer
                            Catch
                                not_moved = not_moved + 1
                            End Try
                        End If
                        error_occured = "False"
                    End If
                    If TypeOf acElement Is AutoCAD.AcadAttribute Then
                        acAttib = acElement
                        OldLayer = acAttib.Layer
                        r = OldLayer.Contains(layertoskip)
                        If r = False Then
                            Try
                                acAttib.Layer = trgLayer
                            Catch
                                not_moved = not_moved + 1
                            End Try
                        End If
                        error_occured = "False"
                    End If
                    hasattrib = "No"
                    If TypeOf acElement Is AutoCAD.AcadBlockReference Then
                        acAttribRef = acElement
                        ' Attribute references belong to the block reference and not to the layout
                        ' block, so they are fetched with GetAttributes and each one is moved on
                        ' its own.
                        attiblist = acAttribRef.GetAttributes
                        hasattrib = "Yes"
                        If hasattrib = "Yes" Then
                            For k = LBound(attiblist) To UBound(attiblist)
                                attrib = attiblist(k)
                                OldLayer = attrib.Layer
                                r = OldLayer.Contains(layertoskip)
                                If r = False Then
                                    Try
                                        attrib.Layer = trgLayer
                                    Catch
                                        not_moved = not_moved + 1
                                    End Try
                                End If
                            Next k
                            error_occured = "False"
                        End If
                    End If
                Next
            Next
        End With
        ' Example: three texts, one on a locked layer and one on layer RevCloud-A; the locked one
        ' adds to not_moved, the RevCloud one is skipped without a count, and the message reports
        ' 1 text not moved.
        If error_occured = "Error" Then
            MsgBox("No Text Found", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        ElseIf not_moved > 0 Then
            MsgBox(not_moved & " texts could not be moved to """ & trgLayer & """ Layer.", MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
        Else
            MsgBox("All texts moved to """ & trgLayer & """ Layer.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
    End Sub
End Class
End Namespace
