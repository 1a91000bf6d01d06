' Renames a drawing file, or picks a replacement drawing, and then repoints the external
' references to it in a chosen set of other drawings. Picking the source drawing fills a checked
' list with the drawings in its folder, and more can be added. On OK, RENAME_start renames the
' file, or checks that a replacement was chosen. It then opens or reuses each checked drawing,
' detaches the old xref, attaches the new file and inserts one reference on the old reference's
' layer. Fields set by the pickers carry paths between handlers, and file_locally_opened passes a
' result from check_if_file_readonly back to the update loop.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.IO
Imports CAD_Assist_Common_Library.CA_Common_Functions

Public Class Rename
    ''' <summary>
    ''' dwg_name is the picked drawing's file name without extension and is matched against block
    ''' reference names; dwg_path is its full path.
    ''' </summary>
    Dim dwg_name As String
    Dim dwg_path As String
    ''' <summary>
    ''' new_dwg_path is the file the new xrefs point to. In rename mode it is built from the folder
    ''' and the typed name; in replace mode the replacement picker sets it.
    ''' </summary>
    Dim new_dwg_path As String
    Dim new_dwg_name As String

    Dim dwg_directory As String
    ''' <summary>
    ''' Slot 0 holds the count as text, and slots 1 to count hold the checked paths.
    ''' </summary>
    Dim dwgs_to_modify As String()
    Dim error_occured As Boolean
    ''' <summary>
    ''' Set by check_if_file_readonly when a locked file turns out to be open in this session;
    ''' RENAME_start reads it right after that call.
    ''' </summary>
    Dim file_locally_opened As Boolean

    Private drag As Boolean 'Declare variables used to move form
    ''' <summary>
    ''' Cursor offset from the form's top-left corner, taken on mouse down so the form keeps that
    ''' offset while dragged.
    ''' </summary>
    Private mousex As Integer
    Private mousey As Integer

    ''' <summary>
    ''' Runs in two stages: first the file step, whose failure sets error_occured and stops, then
    ''' the per-drawing xref update. A rename that has already happened is not undone if later steps
    ''' abort.
    ''' </summary>
    Public Sub RENAME_start()
        If chbReplaceDwg.Checked = False Then
            new_dwg_name = txbNewDwgName.Text
            new_dwg_path = dwg_directory & "\" & new_dwg_name & ".dwg"
            ' Dir returns an empty string when no file matches, so a non-empty result means the
            ' target name is taken.
            If Dir(new_dwg_path) <> "" Then
                MsgBox("Dwg with same name as New Name of Dwg already exists in the same folder. Please Check.", MsgBoxStyle.Critical, CADAssist_name)
                error_occured = True
                Exit Sub
            Else
                error_occured = False
                ' RenameFile takes only the new file name, so the file stays in its folder.
                ' Example: Site.dwg with new name Site-B becomes Site-B.dwg beside it.
                My.Computer.FileSystem.RenameFile(dwg_path, new_dwg_name & ".dwg")
            End If
        ElseIf txbNewDwgName.Text = "" Then
            ' In replace mode the replacement drawing must first be chosen with the browse button.
            MsgBox("Please select Dwg to be replaced with.", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
            Exit Sub
        Else
            ' Replace mode leaves the file system alone; new_dwg_path was already set by the
            ' replacement picker.
            error_occured = False
        End If

        Dim check_count As Integer
        check_count = ListofDwgs.CheckedItems.Count
        If check_count > 0 Then
            ' Example: 3 checked drawings give indexes 0 to 4. Slot 0 gets "3", slots 1 to 3 get
            ' the paths, and slot 4 stays empty.
            ReDim dwgs_to_modify(check_count + 1)
            For i = 0 To check_count - 1
                dwgs_to_modify((i + 1)) = ListofDwgs.CheckedItems.Item(i)
            Next
            dwgs_to_modify(0) = CStr(check_count)
        Else
            MsgBox("Zero dwgs selected with External Reference of Dwg. Aborting..", MsgBoxStyle.Critical, CADAssist_name)
            ' Only rename mode has already changed the file, so only then is the user told.
            If chbReplaceDwg.Checked = False Then
                MsgBox("However, " & dwg_path & " has been renamed to " & new_dwg_path, MsgBoxStyle.Information, CADAssist_name)
            End If
            Exit Sub
        End If

        'FOR EACH SELECTED DWGS
        Dim doc_collection As DocumentCollection = Core.Application.DocumentManager
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim count_xrefs As Integer = 0
        ' The upper bound is the text in slot 0, turned into a number by implicit conversion.
        For i As Integer = 1 To dwgs_to_modify(0)
            Dim dwg_file As String
            dwg_file = dwgs_to_modify(i)
            If System.IO.File.Exists(dwg_file) Then
                Dim file_readonly As Boolean
                file_readonly = check_if_file_readonly(dwg_file)
                ' Goes ahead for writable, unlocked files and for locked files open in this
                ' session; check_if_file_readonly has just refreshed file_locally_opened for this
                ' file.
                If file_readonly = False Or file_locally_opened = True Then
                    If file_locally_opened = True Then
                        ' Reuses the document already open for this path; the match is an exact
                        ' string compare of full paths.
                        For Each doc1 As Document In Core.Application.DocumentManager
                            Dim docloc As String = Path.GetFullPath(doc1.Name)
                            If docloc = dwg_file Then doc = doc1
                        Next
                    Else
                        ' Opened for editing; the newly opened drawing becomes the active one,
                        ' which is why it is read from MdiActiveDocument.
                        doc_collection.Open(dwg_file, False)
                        doc = doc_collection.MdiActiveDocument
                    End If

                    Dim MdiDatabase As Database = doc.Database
                    Dim MdiEditor As Editor = doc.Editor

                    ' AutoCAD requires a document lock before its database is changed outside a
                    ' command; the lock covers the transaction and the detach and attach calls.
                    Using doclock As DocumentLock = doc.LockDocument
                        Using doctrans As Transaction = MdiDatabase.TransactionManager.StartTransaction()
                            Dim blockTable As BlockTable
                            blockTable = doctrans.GetObject(MdiDatabase.BlockTableId, OpenMode.ForRead)

                            Dim SS_Result As PromptSelectionResult
                            SS_Result = MdiEditor.SelectAll()

                            ' An empty drawing gives no selection, and so no references to update.
                            Dim allEntities As ObjectId() = If(SS_Result.Status = PromptStatus.OK, SS_Result.Value.GetObjectIds, New ObjectId() {})

                            Dim count_xref_per_dwg As Integer = 0
                            Dim new_layer As String
                            For Each entityId As ObjectId In allEntities
                                Dim CurrentEnt As Entity
                                ' Opened for read, so entities on locked layers are read too. The
                                ' first detach erases every reference of the xref, so the others
                                ' are skipped.
                                CurrentEnt = doctrans.GetObject(entityId, OpenMode.ForRead, True)
                                If CurrentEnt.IsErased Then Continue For
                                ' Compares the exact runtime type name, so only plain block
                                ' references pass, not types derived from BlockReference.
                                If CurrentEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.BlockReference" Then
                                    Dim blockRef As BlockReference
                                    blockRef = CurrentEnt
                                    If blockRef.Name = dwg_name Then
                                        ' The layer is saved before the detach erases this
                                        ' reference, so the new reference can go on the same
                                        ' layer.
                                        new_layer = CurrentEnt.Layer
                                        my_DetachXref(MdiDatabase, blockRef.Name)
                                        count_xref_per_dwg = count_xref_per_dwg + 1
                                        new_dwg_name = Path.GetFileName(new_dwg_path)
                                        ' Drops the 4-character extension. Example:
                                        ' C:\Jobs\Site-B.dwg gives Site-B.dwg, then the xref name
                                        ' Site-B.
                                        Dim xref_name As String = new_dwg_name.Substring(0, Len(new_dwg_name) - 4)
                                        Dim new_ObjId_xref As ObjectId = MdiDatabase.AttachXref(new_dwg_path, xref_name)
                                        ' The new reference goes into model space at the origin
                                        ' with default scale and rotation; only the layer is
                                        ' copied from the old one.
                                        Dim pto As New Point3d(0, 0, 0)
                                        Using myBr As New BlockReference(pto, new_ObjId_xref)
                                            Dim myblkTblRec As BlockTableRecord
                                            myblkTblRec = doctrans.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                            myBr.Layer = new_layer
                                            myblkTblRec.AppendEntity(myBr)
                                            doctrans.AddNewlyCreatedDBObject(myBr, True)
                                            ' This counts inserted references. The detach above
                                            ' removed all references of the xref, so a drawing adds 1.
                                            count_xrefs = count_xrefs + 1
                                        End Using

                                    End If
                                End If
                            Next

                            ' Commits the new references; if an exception escapes before this,
                            ' disposing the transaction rolls its changes back.
                            doctrans.Commit()
                            If count_xref_per_dwg = 0 Then
                                MsgBox(dwg_file & " does not contain External Reference of Dwg." & vbLf &
                                     "Switching to next Dwg.", MsgBoxStyle.Exclamation, CADAssist_name)
                            End If
                        End Using
                    End Using

                    ' Without this option the updated drawings stay open and unsaved.
                    If chbSaveClose.Checked = True Then doc.CloseAndSave(doc.Name)
                End If
            Else
                MsgBox(dwg_file & " does not exist." & vbLf &
                     "Switching to next Dwg.", MsgBoxStyle.Exclamation, CADAssist_name)
            End If

        Next i
        MsgBox(CStr(count_xrefs) & " dwgs with External Reference of Dwg successfully updated.", MsgBoxStyle.Information, CADAssist_name)
    End Sub

    ''' <summary>
    ''' Returns True when the file should be skipped or is already open here, and
    ''' file_locally_opened tells the two apart; it is reset on every call. Example: a drawing open
    ''' in this session fails FileLocked, is found among the documents, sets file_locally_opened and
    ''' returns True, so the caller reuses that document.
    ''' </summary>
    Function check_if_file_readonly(ByVal dwg_file As String)
        Dim returned_var As Boolean

        Dim dwg_fileinfo As FileInfo
        dwg_fileinfo = New FileInfo(dwg_file)
        file_locally_opened = False

        Dim readOnlyFlag As Boolean
        readOnlyFlag = dwg_fileinfo.IsReadOnly

        If readOnlyFlag = True Then
            returned_var = True
            MsgBox(dwg_file & " is Read-Only." & vbLf &
                     "Switching to next Dwg.", MsgBoxStyle.Exclamation, CADAssist_name)
            Return True
        Else
            ' A file that is locked but not open in this session is open by another user, and is
            ' skipped.
            returned_var = FileLocked(dwg_file)
            If returned_var = True Then
                Dim doc_collection As DocumentCollection = Core.Application.DocumentManager
                For Each doc1 As Document In doc_collection
                    Dim docloc As String = Path.GetFullPath(doc1.Name)
                    If docloc = dwg_file Then
                        file_locally_opened = True
                        Return True
                    End If
                Next
                MsgBox(dwg_file & " is opened by another user." & vbLf &
                     "Switching to next Dwg.", MsgBoxStyle.Exclamation, CADAssist_name)
            End If
            Return returned_var
        End If
    End Function

    ''' <summary>
    ''' Treats the file as locked when reading it whole throws for any reason; the text read only
    ''' serves to force the open.
    ''' </summary>
    Public Function FileLocked(ByVal pathToFile As String) As Boolean
        Dim isFileLocked As Boolean = False
        Try
            Dim fileLength As Integer = System.IO.File.ReadAllText(pathToFile).Length
            isFileLocked = False
        Catch
            isFileLocked = True
        End Try
        Return isFileLocked
    End Function

    ''' <summary>
    ''' Uses an open-close transaction, which can run alongside the caller's open transaction on the
    ''' same database.
    ''' </summary>
    Private Shared Sub my_DetachXref(ByVal db As Database, ByVal xrefName As String)
        Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
            ' Get the XRef graph for the current database
            Dim xg As XrefGraph = db.GetHostDwgXrefGraph(True)

            ' Look through all the nodes for the one we want
            ' to detach
            For i As Integer = 0 To xg.NumNodes - 1
                Dim gNode As XrefGraphNode = xg.GetXrefNode(i)

                ' Names are compared ignoring case, and only the first matching node is detached.
                If gNode.Name.ToLower() = xrefName.ToLower() Then
                    Dim btrId As ObjectId = gNode.BlockTableRecordId
                    db.DetachXref(btrId)
                    Exit For
                End If
            Next

            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Replace mode shows the full source path and clears the target so a replacement must be
    ''' picked; rename mode offers the current name as an editable default.
    ''' </summary>
    Private Sub chbReplaceDwg_CheckedChanged(sender As Object, e As EventArgs) Handles chbReplaceDwg.CheckedChanged
        If chbReplaceDwg.Checked = True Then
            lbl1.Text = "Dwg to be replaced"
            lbl2.Text = "Dwg to be replaced with"
            btnReplacedDwg.Visible = True
            txbNewDwgName.ReadOnly = True
            txbDwgName.Text = dwg_path
            txbNewDwgName.Text = ""
        Else
            lbl1.Text = "Dwg to be renamed"
            lbl2.Text = "New Name of Dwg"
            btnReplacedDwg.Visible = False
            txbNewDwgName.ReadOnly = False
            txbDwgName.Text = dwg_name
            txbNewDwgName.Text = dwg_name
        End If
    End Sub

    ''' <summary>
    ''' The drawing list stays hidden until a source drawing is picked.
    ''' </summary>
    Private Sub Rename_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        error_occured = False
        gpbDwgList.Visible = False
        chbReplaceDwg.Checked = False
        btnReplacedDwg.Visible = False
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click 'Choose dwg to be renamed/replaced
        With OpenFileDialog1
            .Filter = "Dwg(*.dwg)|*.dwg"
            .Title = "Select Dwg to be renamed/replaced: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = False
        End With

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            dwg_path = OpenFileDialog1.FileName
            dwg_directory = Path.GetDirectoryName(dwg_path)
            dwg_name = Path.GetFileName(dwg_path)
            ' Strips the 4-character extension. Example: Site.dwg becomes Site, the name xref
            ' references are matched against.
            dwg_name = dwg_name.Substring(0, Len(dwg_name) - 4)
            If chbReplaceDwg.Checked = True Then
                txbDwgName.Text = dwg_path
                txbNewDwgName.Text = ""
            Else
                txbDwgName.Text = dwg_name
                txbNewDwgName.Text = dwg_name
            End If
            ' Rebuilding the list from the source folder drops any drawings added before.
            load_list_dwg()
        Else
            Exit Sub
        End If
    End Sub

    Sub load_list_dwg()
        ListofDwgs.Items.Clear()
        ' Dir with a pattern returns the first match and Dir() with no argument the next, with an
        ' empty string when none are left. Items are added unchecked.
        Dim TempFile As String = Dir(dwg_directory & "\" & "*.dwg")
        Do Until TempFile = ""
            ListofDwgs.Items.Add(dwg_directory & "\" & TempFile)
            TempFile = Dir()
        Loop
        gpbDwgList.Visible = True
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        RENAME_start()
        ' error_occured is set only when the new name is taken or no replacement drawing is
        ' chosen, so the dialog closes even when no drawings are selected.
        If error_occured = False Then
            Me.Close()
        End If
    End Sub

    Private Sub btnReplacedDwg_Click(sender As Object, e As EventArgs) Handles btnReplacedDwg.Click 'Choose new dwg to replace for replaced_dwg
        With OpenFileDialog1
            .Filter = "Dwg(*.dwg)|*.dwg"
            .Title = "Select Dwg to be replaced with: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = False
        End With

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' new_dwg_path is set directly here, and RENAME_start uses it unchanged in replace
            ' mode.
            new_dwg_path = OpenFileDialog1.FileName
            txbNewDwgName.Text = new_dwg_path
        Else
            Exit Sub
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click 'Add more dwgs to the list
        With OpenFileDialog1
            .Filter = "Dwg(*.dwg)|*.dwg"
            .Title = "Select Dwgs having External Referenece of Dwg to be renamed/replaced: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim files As String() = OpenFileDialog1.FileNames
            For Each file As String In files
                ' Added drawings come in checked, unlike those loaded from the source folder.
                ListofDwgs.Items.Add(file, True)
            Next
        Else
            Exit Sub
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ListofDwgs.Items.Clear()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Ticks or clears every item to match the checkbox.
        If CheckBox1.Checked = True Then
            For i As Integer = 0 To ListofDwgs.Items.Count - 1
                ListofDwgs.SetItemChecked(i, True)
            Next
        End If

        If CheckBox1.Checked = False Then
            For i As Integer = 0 To ListofDwgs.Items.Count - 1
                ListofDwgs.SetItemChecked(i, False)
            Next
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs)
        Dim current_state As Object
        current_state = check_if_file_readonly(txbDwgName.Text)
    End Sub

    Private Sub Rename_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        drag = True 'Sets drag to true when mouse is down
        mousex = Windows.Forms.Cursor.Position.X - Me.Left 'Sets variables
        mousey = Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub

    Private Sub Rename_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If drag Then 'If the mouse is being held down, 
            ' Subtracting the stored offset keeps the grabbed point under the cursor.
            Me.Top = Windows.Forms.Cursor.Position.Y - mousey 'Sets form location to where mouse is.
            Me.Left = Windows.Forms.Cursor.Position.X - mousex
        End If 'If this If block is not given then your form will follow your mouse and be dragged wherever you put your mouse on your screen.
    End Sub

    Private Sub Rename_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        drag = False 'Stops the dragging proccess.
    End Sub
End Class
