' Rebuilds the layout frame and title block of presentation drawings, either in the current
' drawing or in a batch of files picked in a dialog. Both commands check the license, require
' main_action to be "Presentation Dwg" after Every_click_start, take a numeric serial, and call
' update_Project_XRef. That function detaches the old layout xrefs, deletes the old title and sign
' blocks, attaches the support-folder files whose names end in zero plus the serial, and binds the
' title block with fresh attributes. Fill_in_title_block then fills in the details and signals
' success through filled_dwg. The batch path drives AutoCAD through COM, shares the AcadDoc and
' flag fields with these helpers, and keeps a saved settings flag set while it runs.
Imports System.IO
Imports System.Security.Cryptography
Imports NCalc
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports CAD_Assist_Common_Library


Namespace Cad_Assist
Partial Public Class Cad_Assistor
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    ''' <summary>
    ''' The Session flag runs the command in application context, which the batch needs so it can
    ''' open and close other drawings.
    ''' </summary>
    <CommandMethod("CAMLayoutUpdate", CommandFlags.Session)>
    Public Sub UPDATE_Mult_Layout_TitleBlock()
        ' The check sets license_found, and nothing runs without it.
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Exit Sub
        End If
        update_mult_layout_titleblock_task()
    End Sub

    Public Sub update_mult_layout_titleblock_task()
        'SERIAL NUMBER READ
        Dim serial As String = InputBox("Please provide the Serial Number of Layout and TITLE Block:", "Serial Number Required", "1")
        ' An empty answer, from Cancel or a cleared box, ends the command before any flag or
        ' setting is changed.
        If serial = "" Then
            Exit Sub
        End If
        ' IsNumeric also accepts text such as "2.5", which passes here and then fails separately
        ' for each drawing inside update_Project_XRef.
        If Not IsNumeric(serial) Then
            MsgBox("Please provide a valid Serial Number only.", vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        ' Slot 0 holds the file count and slots 1 onward hold the selected paths, so the loops
        ' below start at index 1.
        Dim dwgs(1000) As String
        recording = "False"
        ' mult_recording stays "True" for the whole batch and is set back to "False" when the
        ' dialog or the close question is cancelled, or when the batch finishes.
        mult_recording = "True"
        ' The flag is saved at once and cleared at the end of the batch or when it is cancelled.
        My.Settings.Mult_Record_Process = True
        My.Settings.Save()
        support_open = False

        Dim dialog As OpenFileDialog = New OpenFileDialog()
        With dialog
            .Filter = "Presentation Dwg(*.dwg)|*.dwg"
            .Title = "Select Multiple Presentation Dwg Files to update their Layout and Title Blocks: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With

        Dim z As Integer = 1
        ' Cancelling the dialog clears both the field flag and the saved setting before returning.
        If dialog.ShowDialog = DialogResult.OK Then
            For Each file As String In dialog.FileNames
                dwgs(z) = file
                z = z + 1
            Next

        Else
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Exit Sub
        End If

        ' z ends one past the last filled slot, so three selected files leave z at 4 and store a
        ' count of 3. The count is stored as text and converted back by the For loop below.
        dwgs(0) = z - 1
        Dim closedwg As Boolean
        closedwg = False
        ' Yes saves and closes each drawing after it is processed, No leaves them open, and Cancel
        ' aborts before AutoCAD is touched.
        Dim response As MsgBoxResult = MsgBox("Do you want to close Dwgs after updating their Layout and Title Blocks?", vbYesNoCancel, CA_Common_Functions.CADAssist_name)
        If response = vbYes Then closedwg = True
        If response = vbCancel Then
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Exit Sub
        End If

        ' Reuses a running AutoCAD through COM and starts a new instance only when none can be
        ' obtained.
        Try
            AcadApp = CType(GetObject(, "autocad.Application"), AutoCAD.AcadApplication)
        Catch
            Try
                AcadApp = CType(CreateObject("autocad.Application", ""), AutoCAD.AcadApplication)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End Try
        End Try

        Dim pass_i As Integer
        Dim success_count As Integer
        success_count = 0

        For z = 1 To dwgs(0)
            Dim readonly_dwg As Boolean
            ' pass_i is reset for each drawing, and 1 marks a drawing whose changes must not be
            ' saved.
            pass_i = 0

            ' A read-only file on disk is reported and skipped. The drawing is then checked
            ' against the documents already open in this session.
            Dim dwgInfo As FileInfo = New FileInfo(dwgs(z))
            Dim dwgExists As Boolean = dwgInfo.Exists
            If dwgExists = True Then
                readonly_dwg = dwgInfo.IsReadOnly
                If readonly_dwg = True Then
                    MsgBox(dwgs(z) & " is either Open or Read only. Moving to Next Dwg.", vbCritical, CA_Common_Functions.CADAssist_name)
                End If
            End If
            If readonly_dwg = False Then
                ' A drawing already open in this session is skipped too, by comparing its full
                ' path with each open document's name.
                Dim docCollection As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                Dim presentationfile As String
                presentationfile = dwgs(z)
                For Each drawingDocument As Autodesk.AutoCAD.ApplicationServices.Document In docCollection
                    Dim docpath As String = System.IO.Path.GetFullPath(drawingDocument.Name)
                    If docpath = presentationfile Then
                        readonly_dwg = True
                        MsgBox(dwgs(z) & " is either Open or Read only. Moving to Next Dwg.", vbCritical, CA_Common_Functions.CADAssist_name)
                    End If
                Next
            End If


            'opening each Presentation Dwg and updating
            If readonly_dwg = False Then
                Try
                    ' The drawing is opened for writing through COM, and AcadDoc becomes the
                    ' document that the helpers below work on.
                    AcadDoc = CType(AcadApp.Documents, AutoCAD.IAcadDocuments).Open(dwgs(z), False)
                Catch ex As System.Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                    ' A drawing that fails to open is skipped like a read-only one.
                    Continue For
                End Try

                'record start
                Every_click_start()

                ' main_action is read after Every_click_start, and any drawing type other than
                ' "Presentation Dwg" is marked to be closed without saving.
                If Not main_action = "Presentation Dwg" Then
                    MsgBox(dwgs(z) & " is not a Presentation Dwg." & vbLf & "Please select proper dwgs." & vbLf & "Moving to Next Dwg.", vbCritical, CA_Common_Functions.CADAssist_name)
                    pass_i = 1
                End If

                If pass_i = 0 Then

                    ' update_Project_XRef returns False on success and True on failure, after it
                    ' has already shown its own message.
                    Dim out_check As Boolean = update_Project_XRef(serial)
                    If out_check = False Then
                        'success occured. Name of dwg reset
                        recording = "False"


                        'filling detail in title block
                        If pass_i = 0 Then

                            ' filled_dwg is reset first so that a True left by an earlier drawing
                            ' is not counted again for this one.
                            filled_dwg = False
                            Fill_in_title_block()
                            If filled_dwg = True Then
                                success_count = success_count + 1

                            End If

                            If closedwg = True Then

                                ' Close(True) saves the updated drawing.
                                AcadDoc.Close(True)

                            End If


                        End If
                    Else
                        'failure. abort. name of dwg reset
                        pass_i = 1

                    End If
                End If
                If pass_i = 1 Then
                    If closedwg = True Then

                        ' Closing without saving discards any partial detach or delete left by a
                        ' failed update, so the file on disk stays unchanged.
                        AcadDoc.Close(False)

                    End If
                End If

            End If

        Next

        mult_recording = "False"
        ' The Excel workbook used by the batch is closed once, after all drawings have been
        ' processed.
        close_excelfile_macro_mult()

        If success_count = 0 Then
            MsgBox("Layout and Title block has not been updated of any Dwg." & vbCrLf & "Please Check.", vbInformation, CA_Common_Functions.CADAssist_name)
        Else
            MsgBox("Successfully updated Layout and Title block of " & success_count & " number of Dwgs.", vbInformation, CA_Common_Functions.CADAssist_name)
        End If

        ' The persisted flag is cleared only after the summary message has been shown.
        My.Settings.Mult_Record_Process = False
        My.Settings.Save()
    End Sub


    ''' <summary>
    ''' Single-drawing version of the command, which works on the active document.
    ''' </summary>
    <CommandMethod("CALayoutUpdate", CommandFlags.Session)>
    Public Sub UPDATE_Layout_TitleBlock()
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Exit Sub
        End If
        update_layout_titleblock_task()
    End Sub

    Public Sub update_layout_titleblock_task()
        'record start
        Every_click_start()

        ' pass_i stays 0 unless the serial number is rejected.
        Dim pass_i As Integer = 0

        ' The type check runs before the prompt, so the user is not asked for a serial number in a
        ' drawing that cannot be updated.
        If Not main_action = "Presentation Dwg" Then
            MsgBox(criticalmsg, vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If


        'SERIAL NUMBER READ
        Dim serial As String = InputBox("Please provide the Serial Number of Layout and TITLE Block:", "Serial Number Required", "1")
        If serial = "" Then
            Exit Sub
        End If
        ' A non-numeric serial sets pass_i to 1, which skips the update in the same way an early
        ' exit would.
        If Not IsNumeric(serial) Then
            MsgBox("Please provide a valid Serial Number only.", vbCritical, CA_Common_Functions.CADAssist_name)
            pass_i = 1
        End If

        If pass_i = 0 Then

            Dim out_check As Boolean = update_Project_XRef(serial)
            If out_check = False Then
                'success occured. Name of dwg reset
                recording = "False"

                'filling detail in title block

                filled_dwg = False
                Fill_in_title_block()
                ' Fill_in_title_block reports its own failures and then leaves filled_dwg False.
                If filled_dwg = True Then
                    MsgBox("Successfully updated Layout and Title block of current Dwg.", vbInformation, CA_Common_Functions.CADAssist_name)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns a boxed Boolean. True means failure and False
    ''' means success. It edits the drawing through COM (AcadDoc) and through the managed database
    ''' of acDoc.
    ''' </summary>
    Public Function update_Project_XRef(ByVal serial As String)
        Dim serialN As Integer
        Dim obj As AutoCAD.AcadEntity
        Dim objxref As AutoCAD.AcadExternalReference
        Dim acadlayout As AutoCAD.AcadLayout
        Dim origin(2) As Double
        Dim newXref As AutoCAD.AcadExternalReference
        Dim filepath As String
        Dim actfilename As String

        Try
            ' Text that passed IsNumeric but is not a whole Int32, such as "2.5", ends here as a
            ' failure before the drawing is touched.
            serialN = Convert.ToInt32(serial)

            ' Every attachment below is placed at the paper-space origin.
            origin(0) = 0
            origin(1) = 0
            origin(2) = 0


            'Layout XRef update
            filepath = supportfilepath & "\"
            actfilename = ""

            Dim Mydb As Database
            Mydb = acDoc.Database
            Dim layerName As String
            ' Layer "0" must exist because the new layout xref is moved onto it. Returning inside
            ' the Using block disposes the read-only transaction without committing it.
            layerName = "0"
            Using acTrans As Transaction = Mydb.TransactionManager.StartTransaction()
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(Mydb.LayerTableId, OpenMode.ForRead)

                If Not acLyrTbl.Has(layerName) Then
                    MsgBox("Current Dwg does not contain Layer """ + layerName + """.", vbCritical, CA_Common_Functions.CADAssist_name)
                    Return True
                End If
            End Using

            Dim count As Integer
            count = 0

            ' First pass covers every paper-space layout and skips "Model".
            For Each acadlayout In AcadDoc.Layouts

                If (acadlayout.Name <> "Model") Then
                    For Each obj In acadlayout.Block

                        If (TypeOf obj Is AutoCAD.AcadExternalReference) Then

                            objxref = CType(obj, AutoCAD.AcadExternalReference)
                            Dim firstpartname As String
                            ' LSet cuts or pads the name to exactly XREFdigit characters. If
                            ' XREFdigit were 3, "ABC12" would give "ABC", and a two-character name
                            ' would be padded with a space, so it would not match an initial that
                            ' has no trailing spaces.
                            firstpartname = LSet(objxref.Name, XREFdigit)
                            If firstpartname = xrefinitial Then
                                actfilename = objxref.Name
                                ' Detach removes the whole xref definition together with its
                                ' references, and count records how many matching references were
                                ' found.
                                AcadDoc.Blocks.Item(actfilename).Detach()
                                count = count + 1
                            End If

                        End If

                    Next
                End If

            Next

            ' Second pass deletes old title blocks (CARTname prefix) and sign blocks (SETAttSign
            ' prefix) so the new insertion does not sit on top of them. A failed delete is
            ' reported, and the pass goes on.
            For Each acadlayout In AcadDoc.Layouts
                If (acadlayout.Name <> "Model") Then
                    For Each obj In acadlayout.Block

                        If (TypeOf obj Is AutoCAD.AcadBlockReference) Then

                            Dim objcart As AutoCAD.AcadBlockReference
                            Dim objsign As AutoCAD.AcadBlockReference

                            Dim firstpartname As String

                            objcart = CType(obj, AutoCAD.AcadBlockReference)
                            firstpartname = LSet(objcart.Name, cartdigit)
                            If firstpartname = CARTname Then
                                Try
                                    objcart.Delete()
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    MsgBox("Unable to delete the Title block", vbCritical, CA_Common_Functions.CADAssist_name)
                                End Try

                            Else
                                objsign = CType(obj, AutoCAD.AcadBlockReference)
                                firstpartname = LSet(objsign.Name, Len(SETAttSign))
                                If firstpartname = SETAttSign Then
                                    Try
                                        objsign.Delete()
                                    Catch
                                        MsgBox("Unable to delete the Sign blocks.", vbCritical, CA_Common_Functions.CADAssist_name)
                                    End Try

                                End If


                            End If

                        End If

                    Next
                End If

            Next

            ' PurgeAll removes only unreferenced items, and some items become unreferenced only
            ' after whatever used them has been purged, so repeated calls clear nested leftovers
            ' from the deletions above.
            AcadDoc.PurgeAll()
            AcadDoc.PurgeAll()
            AcadDoc.PurgeAll()
            AcadDoc.PurgeAll()
            AcadDoc.PurgeAll()

            ' Zero matching layout xrefs means the drawing has no frame to replace, so the update
            ' stops here.
            If count = 0 Then
                MsgBox("Current Dwg has ZERO definitions of Layout Block:" & xrefinitial & "xxxxx." & vbCrLf & "Please Check.", vbCritical, CA_Common_Functions.CADAssist_name)
                Return True
            ElseIf count > 0 Then

                ' The search pattern ends in "0" followed by the serial. Serial "7" looks for
                ' xrefinitial*07.dwg and serial "12" for xrefinitial*012.dwg. Dir returns only the
                ' first match, or "" when there is none.
                actfilename = Dir(filepath & xrefinitial & "*0" & serialN & ".dwg", FileAttribute.Normal)
                If actfilename = "" Then
                    MsgBox("Layout Block Not found in SUPPORT Folder with name as:    " & xrefinitial & "xxx0" & serialN & vbCrLf & "Please Check.", vbCritical, CA_Common_Functions.CADAssist_name)
                    Return True
                End If

                filepath = filepath + actfilename

                AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                ' Attached, not overlaid (the last argument is False), at scale 1 and rotation 0,
                ' and named after the file without its extension.
                newXref = AcadDoc.PaperSpace.AttachExternalReference(filepath, System.IO.Path.GetFileNameWithoutExtension(actfilename), origin, 1, 1, 1, 0, False)
                ' Setting Path to "" clears the full support-folder path that was stored with the
                ' new xref.
                newXref.Path = ""
                Try
                    ' A failure to move the xref onto layer "0" is ignored, and the xref keeps its
                    ' current layer.
                    newXref.Layer = layerName
                Catch

                End Try

                'INSERT TITLE BLOCK

                filepath = supportfilepath + "\"
                ' The title block file is found with the same zero-plus-serial pattern, but using
                ' the CARTname prefix.
                actfilename = Dir(filepath & CARTname & "*0" & serialN & ".dwg", FileAttribute.Normal)
                If actfilename = "" Then
                    MsgBox("Title Block Not found in SUPPORT Folder with name as " & CARTname & "xxx0" & serialN & vbCrLf & "Please Check.", vbCritical, CA_Common_Functions.CADAssist_name)
                    Return True
                End If
                filepath = filepath + actfilename

                AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace
                ' Unlike the layout xref, the title block keeps the ".dwg" extension in its name,
                ' and the block table lookup below uses that same name.
                newXref = AcadDoc.PaperSpace.AttachExternalReference(filepath, actfilename, origin, 1, 1, 1, 0, False)
                newXref.Path = ""

                'Attribute  update in title block
                Using acTrans As Transaction = Mydb.TransactionManager.StartTransaction()
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(Mydb.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRecId As ObjectId = ObjectId.Null

                    ' If the name is not found, the bind and attribute steps are skipped, but the
                    ' transaction is still committed.
                    If Not acBlkTbl.Has(newXref.Name) Then

                    Else
                        acBlkTblRecId = acBlkTbl(newXref.Name)
                    End If

                    If Not acBlkTblRecId = ObjectId.Null Then
                        Dim acBlkTblRcd As BlockTableRecord
                        acBlkTblRcd = acTrans.GetObject(acBlkTblRecId, OpenMode.ForRead)

                        'bind xrefs
                        Using acObjIdColl As New ObjectIdCollection
                            acObjIdColl.Add(acBlkTblRcd.Id)

                            ' BindXrefs with insertBind False binds the title block so that it
                            ' becomes a local block definition in this drawing.
                            Mydb.BindXrefs(acObjIdColl, False)

                        End Using

                        ' The new reference goes into the current space, which is paper space
                        ' because ActiveSpace was set just above.
                        Using acBlkref As New BlockReference(New Point3d(0, 0, 0), acBlkTblRcd.Id)
                            Dim acCurSpace As BlockTableRecord
                            acCurSpace = acTrans.GetObject(Mydb.CurrentSpaceId, OpenMode.ForWrite)

                            acCurSpace.AppendEntity(acBlkref)

                            acTrans.AddNewlyCreatedDBObject(acBlkref, True)
                            Dim arid As ObjectId


                            ' A BlockReference created through the managed API gets no attribute
                            ' references of its own. Each non-constant definition is therefore
                            ' copied with its default text and placed by the block transform, and
                            ' constant ones are skipped.
                            If acBlkTblRcd.HasAttributeDefinitions = True Then

                                For Each arid In acBlkTblRcd

                                    Dim dbobj As DBObject = acTrans.GetObject(arid,
                                                                              OpenMode.ForRead)

                                    Dim attdef As AttributeDefinition = TryCast(dbobj,
                                                                             AttributeDefinition)

                                    If Not attdef Is Nothing Then
                                        If attdef.Constant = False Then


                                            Using attrf As New AttributeReference()

                                                attrf.SetAttributeFromBlock(attdef,
                                                   acBlkref.BlockTransform)

                                                attrf.Position =
                                                  attdef.Position.TransformBy(
                                                  acBlkref.BlockTransform)

                                                attrf.TextString = attdef.TextString

                                                acBlkref.AttributeCollection.AppendAttribute(attrf)
                                                acTrans.AddNewlyCreatedDBObject(attrf, True)

                                            End Using

                                        End If

                                    End If

                                Next

                            End If
                        End Using
                    End If
                    ' Committing here saves the bind, the new reference and its attributes
                    ' together.
                    acTrans.Commit()
                End Using
            End If

        Catch
            ' Any error, including a bad serial conversion, is reported with its description and
            ' returns True. COM changes made before the error stay in the drawing.
            MsgBox("Error encounterd while updating Layout Block And Title Block." + vbCrLf + Err.Description, vbCritical, CA_Common_Functions.CADAssist_name)
            Return True
        End Try
        ' False tells both callers to go on and fill the title block.
        Return False
    End Function

    ''' <summary>
    ''' Points each model-space xref at Workingdir\jobname\WORKDIR\&lt;name&gt;.dwg and sets two
    ''' output flags. readonly_MainDwg becomes "Yes" for an xref that is read-only or open in this
    ''' session, and Xref_out_ofproject becomes True for one that is missing or lies outside
    ''' Workingdir. It stops at the first xref that fails a check.
    ''' </summary>
    Sub check_if_Xref_readonly()

        ' Both outputs are reset first, so a run that finds no problem reports "No" and False.
        readonly_MainDwg = "No"
        Xref_out_ofproject = False

        Dim obj As AutoCAD.AcadEntity
        Dim objxref As AutoCAD.AcadExternalReference
        Dim acadlayout As AutoCAD.AcadLayout
        Dim filepath As String


        filepath = Workingdir & "\" & jobname & "\WORKDIR\"

        Dim count As Integer
        count = 1

        For Each acadlayout In AcadDoc.Layouts

            ' Only model-space xrefs are checked, whereas update_Project_XRef works only on
            ' paper-space layouts.
            If (acadlayout.Name = "Model") Then
                For Each obj In acadlayout.Block

                    If (TypeOf obj Is AutoCAD.AcadExternalReference) Then

                        objxref = CType(obj, AutoCAD.AcadExternalReference)
                        Dim xrefpath As String
                        xrefpath = filepath & objxref.Name & ".dwg"
                        count = count + 1
                        ' Path is rewritten on the live xref, so every xref checked before an
                        ' early exit keeps its new WORKDIR path.
                        objxref.Path = xrefpath

                        Dim xrefInfo As FileInfo = New FileInfo(objxref.Path)
                        Dim xrefExists As Boolean = xrefInfo.Exists
                        Dim readonly_xref As Boolean
                        If xrefExists = True Then
                            readonly_xref = xrefInfo.IsReadOnly
                            If readonly_xref = True Then
                                readonly_MainDwg = "Yes"
                                Exit Sub
                            End If
                        Else
                            ' A missing file is treated as outside the project, and the user is
                            ' told before the routine stops.
                            Xref_out_ofproject = True
                            MsgBox("""" & objxref.Name & """ : XRef wasn't found in the WORKDIR Folder. Please Check. Aborting..", vbCritical, CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If

                        If readonly_xref = False Then
                            ' An xref that is currently open as a document in this session counts
                            ' as read-only.
                            Dim docCollection As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                            Dim xreffile As String
                            xreffile = objxref.Path
                            For Each drawingDocument As Autodesk.AutoCAD.ApplicationServices.Document In docCollection
                                Dim docpath As String = System.IO.Path.GetFullPath(drawingDocument.Name)
                                If docpath = xreffile Then
                                    readonly_MainDwg = "Yes"
                                    Exit Sub
                                End If
                            Next

                        End If

                        If Not readonly_MainDwg = "Yes" Then
                            Dim pathchk As String
                            pathchk = objxref.Path
                            Dim pathsub As String
                            ' The start of the path must equal Workingdir exactly, or the xref is
                            ' flagged as outside the project.
                            pathsub = pathchk.Substring(0, Len(Workingdir))

                            If Not pathsub = Workingdir Then
                                Xref_out_ofproject = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next
            End If

        Next

    End Sub


End Class
End Namespace
