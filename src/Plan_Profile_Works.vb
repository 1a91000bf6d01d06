' Collects picks from the active AutoCAD drawing and turns them into a spreadsheet. The picks are
' a pier layer, a pile layer, a block-name prefix and the attribute tag that holds the pier name,
' plus, if wanted, an alignment polyline with two points on it and a starting chainage. Each pick
' handler hides the form, prompts in the editor, stores the answer in class fields and the form's
' boxes, then shows the form again. An extraction saves the settings, validates them in
' data_finalisation, fills three fixed-size arrays in extract_coordinates and lays them out as
' Excel columns in write_to_excel. The class-wide error_occured flag carries failure from one step
' to the next, and My.Settings keeps the last parameters between sessions. On load the form also
' reads the licence expiry from the HASP key for the feature id in fid_pile_grid_works_pass.
Imports Autodesk.AutoCAD.ApplicationServices
Imports hasp_net_windows
Imports Aladdin.HASP
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports CAD_Assist_Common_Library

Public Class Plan_Profile_Works

    ''' <summary>
    ''' Must be set before the form loads, because the Load handler reads the licence with it.
    ''' </summary>
    Public fid_pile_grid_works_pass As Integer 'Licence feature id, passed in by the calling form
    ''' <summary>
    ''' Alignment polyline kept from the pick in Button2_Click. Its transaction has ended, so later
    ''' code reads only its type and ObjectId and opens it again.
    ''' </summary>
    Dim chainage_line As Entity
    ''' <summary>
    ''' Layer names come from picked entities or restored settings. extract_coordinates compares
    ''' exploded circles and polylines with them by exact name.
    ''' </summary>
    Dim pile_layer, pier_layer, database_file As String
    ''' <summary>
    ''' Raw point from the last point prompt, before it is checked against the alignment.
    ''' </summary>
    Dim point_insertion_point As Point3d
    ''' <summary>
    ''' Both are stored as the closest alignment points to the picks. Chainage is measured from
    ''' starting_point, and second_point only sets the direction in which chainage grows.
    ''' </summary>
    Dim starting_point, second_point As Point3d
    ''' <summary>
    ''' error_occured is reset at the start of each extraction and set by any step that fails.
    ''' excel_published reports the outcome of write_to_excel alone.
    ''' </summary>
    Dim error_occured, excel_published As Boolean
    ''' <summary>
    ''' Full path of the workbook last written, shown in the final message.
    ''' </summary>
    Dim excelfile As String
    Dim intersection As Integer
    Dim intersecting_point As Point3d
    ''' <summary>
    ''' First BlockName_prefix_no characters of BlockName_Selected; every block reference whose name
    ''' starts with this is extracted.
    ''' </summary>
    Dim BlockName_Prefix As String
    ''' <summary>
    ''' Full name of the block definition of the picked reference. It is also the definition that
    ''' extract_coordinates opens for write.
    ''' </summary>
    Dim BlockName_Selected As String
    Dim BlockName_prefix_no As Integer
    ''' <summary>
    ''' Tag whose attribute value is written as the pier name, copied from the combo box during
    ''' validation.
    ''' </summary>
    Dim Pier_attribute_tag As String
    ''' <summary>
    ''' Output of GetPolyLineCentroid, valid only after it returns True.
    ''' </summary>
    Dim centroid As Point2d
    ''' <summary>
    ''' Indexed from 1 in both dimensions, with row 0 and column 0 unused. Numbers put into this
    ''' String array are converted to text as they are stored.
    ''' </summary>
    Dim pier_details(10000, 4) As String 'This will store Name of pier, Its Chainage, Insertion point x and y coordinates
    ''' <summary>
    ''' Indexed as (block row, pier entity from 1, 1 for X or 2 for Y). Unused slots stay 0, which
    ''' write_to_excel treats as empty. A sixth pier entity in one block runs past the array and
    ''' ends the extraction through its catch-all handler.
    ''' </summary>
    Dim pier_data_to_excel(10000, 5, 2) As Double 'This is going to store 5 pair of coordinates. Each pair for Centre of each circle or closed polyline in the pier layer. We are assuming here that each block will have maximum of 5 such entities.
    ''' <summary>
    ''' Same layout as the pier array. A fifty-first pile circle in one block runs past the array
    ''' and ends the extraction through the catch-all handler.
    ''' </summary>
    Dim pile_data_to_excel(10000, 50, 2) As Double 'This is going to store 50 pair of coordinates. Each pair for Centre of each circle in the pile layer. We are assuming here that each block will have maximum of 50 Circles. Hence they have 50 pairs of coordinates.
    ''' <summary>
    ''' block_count is the number of rows filled by the last extraction. The two maxima are the
    ''' largest per-block counts, and they fix how many X/Y column pairs the sheet gets.
    ''' </summary>
    Dim block_count, max_pier_per_block, max_pile_per_block As Integer

    Private drag As Boolean            'Declare variables for form movement
    ''' <summary>
    ''' Offset from the form's top-left corner to the cursor at mouse-down, kept so the form moves
    ''' with the cursor instead of jumping to it.
    ''' </summary>
    Private mousex As Integer
    Private mousey As Integer


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Takes the layer of any picked entity as the pier layer. The form is hidden so the editor can
    ''' take the pick, and it is shown again on every path out.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPierLayer.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Me.Hide()

        Dim click As Entity
        Dim pr0 As PromptEntityResult
        Dim pr As PromptEntityOptions = New PromptEntityOptions("")
        pr.Message = vbLf & "Select any entity, to select its layer, which will be used to identify Piers and their location: "

        pr0 = doc.Editor.GetEntity(pr)

        ' Escape or any other non-OK result leaves pier_layer and its text box as they were.
        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub

        End If

        ' The transaction only reads the entity, so committing or aborting changes nothing in the
        ' drawing.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Try
                click = trans.GetObject(pr0.ObjectId, OpenMode.ForRead)
                pier_layer = click.Layer
                txbPierLayer.Text = pier_layer
                trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                trans.Abort()
                error_occured = True
            End Try
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()

    End Sub


    ''' <summary>
    ''' Same steps as the pier-layer pick, with the result stored as the pile layer.
    ''' </summary>
    Private Sub btnPileLayer_Click(sender As Object, e As EventArgs) Handles btnPileLayer.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Me.Hide()

        Dim click As Entity
        Dim pr0 As PromptEntityResult
        Dim pr As PromptEntityOptions = New PromptEntityOptions("")
        pr.Message = vbLf & "Select any entity, to select its layer, which will be used to identify Piles and their location: "

        pr0 = doc.Editor.GetEntity(pr)

        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub

        End If

        Using trans As Transaction = db.TransactionManager.StartTransaction
            Try
                click = trans.GetObject(pr0.ObjectId, OpenMode.ForRead)
                pile_layer = click.Layer
                txbPileLayer.Text = pile_layer
                trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                trans.Abort()
                error_occured = True
            End Try
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Picks a block reference and sets three things from it: the full block name, the attribute
    ''' tags offered for the pier name, and the name prefix used to find matching blocks.
    ''' </summary>
    Private Sub btnBlockLayer_Click(sender As Object, e As EventArgs) Handles btnBlockLayer.Click

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Me.Hide()

        Dim pr As PromptEntityResult
        Dim prEnt As PromptEntityOptions = New PromptEntityOptions("")
        ' With AllowNone, pressing Enter returns a None status, which takes the not-OK path below
        ' like a cancel.
        prEnt.AllowNone = True
        prEnt.Message = vbLf & "Select any Block containing Pier/Foundation: "
        prEnt.SetRejectMessage(vbLf & "Only blocks are allowed.")
        ' Only block references can be picked. Any other entity gets the reject message and the
        ' prompt repeats.
        prEnt.AddAllowedClass(GetType(BlockReference), True)
        pr = doc.Editor.GetEntity(prEnt)

        If pr.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf & "Nothing Selected." & vbLf)
            Me.Show()
            Exit Sub
        End If
        Using tr1 As Transaction = db.TransactionManager.StartTransaction
            Try
                Dim ent As Entity = CType(tr1.GetObject(pr.ObjectId, OpenMode.ForRead), Entity)
                Dim bRef As BlockReference

                'If it is, then pick up the attributes
                If TypeOf ent Is BlockReference Then
                    bRef = CType(ent, BlockReference)
                    Dim bTRec As BlockTableRecord =
                                CType(tr1.GetObject(bRef.BlockTableRecord,
                                                    OpenMode.ForRead), BlockTableRecord)

                    BlockName_Selected = bTRec.Name

                    Dim attAttRefs As New List(Of AttributeReference)()

                    ' Attribute ids that do not open as an AttributeReference are skipped.
                    For Each attId As ObjectId In bRef.AttributeCollection
                        Dim attRef As AttributeReference =
                                 TryCast(tr1.GetObject(attId, OpenMode.ForRead),
                                AttributeReference)

                        If Not attRef Is Nothing Then
                            attAttRefs.Add(attRef)
                        End If
                    Next

                    'Add attributes to the combo Boxes

                    cmbAttributeTags.Items.Clear()
                    ' The tag list is rebuilt on each pick and its first tag is selected. A block
                    ' without attributes leaves the list empty, and data_finalisation then rejects
                    ' the run.
                    If attAttRefs.Count > 0 Then
                        If attAttRefs.Count = 1 Then
                            cmbAttributeTags.Items.Add(attAttRefs(0).Tag)
                            cmbAttributeTags.SelectedIndex = 0
                        Else
                            For Each attAttRef As AttributeReference In attAttRefs
                                cmbAttributeTags.Items.Add(attAttRef.Tag)
                            Next
                            cmbAttributeTags.SelectedIndex = 0
                        End If
                    Else
                        ed.WriteMessage(vbLf & "Block has no attributes." & vbLf)
                    End If


                    ' Prefix length rules: an empty box gives the first ten characters, or the
                    ' whole name if it is shorter, and a length above the name length is cut down
                    ' to it. For a 14-character name, an empty box gives a 10-character prefix,
                    ' and 20 in the box becomes 14, the whole name.
                    If cmbPrefixNumbers.Text = vbNullString Then
                        BlockName_prefix_no = Math.Min(Len(BlockName_Selected), 10)
                        cmbPrefixNumbers.Text = BlockName_prefix_no
                    Else
                        If CDbl(cmbPrefixNumbers.Text) > Len(BlockName_Selected) Then
                            BlockName_prefix_no = Len(BlockName_Selected)
                            cmbPrefixNumbers.Text = BlockName_prefix_no
                        Else
                            BlockName_prefix_no = CInt(cmbPrefixNumbers.Text)
                        End If
                    End If
                    ' Substring needs BlockName_prefix_no no larger than the name length, and the
                    ' clamping above ensures that for numeric input.
                    BlockName_Prefix = BlockName_Selected.Substring(0, BlockName_prefix_no)
                    txbBlockName.Text = BlockName_Prefix
                    tr1.Commit()

                Else
                    ed.WriteMessage(vbLf & "Selected Entity is not a Block. Please Check." & vbLf)

                    Me.Show()
                    Exit Sub
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                tr1.Abort()
                error_occured = True
            End Try
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()

    End Sub

    ''' <summary>
    ''' Recomputes the prefix by the same rules as the block pick when a length is chosen. Before
    ''' any block is picked, txbBlockName is empty and nothing is done.
    ''' </summary>
    Private Sub cmbPrefixNumbers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPrefixNumbers.SelectedIndexChanged

        If txbBlockName.Text = vbNullString Then
            Exit Sub
        End If
        If cmbPrefixNumbers.Text = vbNullString Then
            BlockName_prefix_no = Math.Min(Len(BlockName_Selected), 10)
        Else
            If CDbl(cmbPrefixNumbers.Text) > Len(BlockName_Selected) Then
                BlockName_prefix_no = Len(BlockName_Selected)
                cmbPrefixNumbers.Text = BlockName_prefix_no
            Else
                BlockName_prefix_no = CInt(cmbPrefixNumbers.Text)
            End If
        End If
        BlockName_Prefix = BlockName_Selected.Substring(0, BlockName_prefix_no)
        txbBlockName.Text = BlockName_Prefix
    End Sub


    ''' <summary>
    ''' Picks the alignment. lblChainage is visible afterwards only if a Polyline or Polyline2d was
    ''' picked, and data_finalisation reads that visibility as the sign that an alignment is set.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAlignmentLine.Click
        lblChainage.Visible = False

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Me.Hide()

        Dim click As Entity
        Dim pr0 As PromptEntityResult
        Dim pr As PromptEntityOptions = New PromptEntityOptions("")
        pr.AllowNone = True
        pr.Message = vbLf & "Select the Alignment Line: "

        pr0 = doc.Editor.GetEntity(pr)

        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub

        End If

        Using trans As Transaction = db.TransactionManager.StartTransaction
            Try
                click = trans.GetObject(pr0.ObjectId, OpenMode.ForRead)
                ' The type is tested by its full name, so only these two exact classes pass. Any
                ' other entity leaves chainage_line unchanged and the label hidden.
                If click.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or click.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline2d" Then
                    chainage_line = click
                    lblChainage.Visible = True
                Else
                    ed.WriteMessage(vbLf)
                    ed.WriteMessage("Entity Selected is not a Polyline.")
                End If
                trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                trans.Abort()
                error_occured = True
            End Try
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Reads the licence first. The last-parameters button is offered only when settings were saved
    ''' before, because save_current_settings clears PPW_FirstUse.
    ''' </summary>
    Private Sub Plan_Profile_Works_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lblLicense.Visible = False

        Call license_summary()

        If My.Settings.PPW_FirstUse Then
            btnLastParameters.Visible = False
        Else
            btnLastParameters.Visible = True
        End If

        lblChainage.Visible = False


    End Sub


    ''' <summary>
    ''' Start of Unix time in UTC, the base for FromUnix and ToUnix.
    ''' </summary>
    Public ReadOnly Property Epoch() As DateTime
        Get
            Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        End Get
    End Property

    ''' <summary>
    ''' Adds the seconds to the epoch and returns the result in UTC, or in local time when local is
    ''' True.
    ''' </summary>
    Public Function FromUnix(seconds As Integer, local As Boolean) As DateTime
        Dim result As DateTime = Epoch.AddSeconds(seconds)

        If local Then
            Return result.ToLocalTime()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Inverse of FromUnix. A local time is first converted to UTC, then the seconds since the
    ''' epoch are rounded to a whole number by CInt.
    ''' </summary>
    Public Function ToUnix(dt As DateTime) As Integer
        Dim newDt As DateTime = dt

        If newDt.Kind = DateTimeKind.Local Then
            newDt = newDt.ToUniversalTime()
        End If

        Dim result As TimeSpan = newDt - Epoch
        Return CInt((result.TotalSeconds))
    End Function


    ''' <summary>
    ''' Logs in to the key for feature fid, asks for the licence information as XML and returns the
    ''' exp_date value found for that feature, as seconds since the Unix epoch. It returns 0 if the
    ''' key cannot be read or no expiry is found, and license_summary treats 0 as nothing to show.
    ''' No return type is declared, so the value comes back as Object.
    ''' </summary>
    Public Function license_time_left(fid As Integer)
        Dim hf As HaspFeature = HaspFeature.FromFeature(fid)

        Dim vendor_code As String
        vendor_code = "<HASP_VENDOR_CODE>"

        Dim hsp As Hasp = New Hasp(hf)

        Dim status As HaspStatus
        status = hsp.Login(vendor_code)

        Dim scope As String
        ' An empty scope does not narrow the query to one key or feature; the wanted feature is
        ' picked out of the result below.
        scope = "<?xml version=""1.0"" encoding=""UTF-8"" ?><haspscope/>"

        Dim format As String
        ' Asks for each feature's id and license data with the key's id and type. The loop below
        ' looks for an exp_date element in the returned XML.
        format = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" + "<haspformat root=""hasp_info"">" + "    <feature>" + "        <attribute name=""id"" />" + "        <element name=""license"" />" + "        <hasp>" + "          <attribute name=""id"" />" + "          <attribute name=""type"" />" + "        </hasp>" + "    </feature>" + "</haspformat>"

        Dim xmlData As String = Nothing
        ' The status from GetInfo decides the branch below; on failure xmlData is not read.
        status = Hasp.GetInfo(scope, format, vendor_code, xmlData)

        Dim line_exit_date As String = ""
        Dim license_exp_date As Double = 0

        If status <> HaspStatus.StatusOk Then
            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 16, CA_Common_Functions.CADAssist_name)
        Else
            Dim read_license As New System.IO.StringReader(xmlData)
            Dim read_license_doc As New Xml.XmlDocument
            read_license_doc.Load(read_license)

            Dim readXML As New Xml.XmlNodeReader(read_license_doc)

            ' Walks the elements in document order. line_exit_date becomes Found at a feature
            ' element whose first attribute equals fid. The next exp_date element read while it is
            ' Found supplies the expiry and sets it to Done.
            Do While readXML.Read
                Dim license_reader As Xml.XmlNodeType = readXML.NodeType
                If license_reader <> Xml.XmlNodeType.Element Then
                    Continue Do
                End If

                If readXML.Name = "feature" Then
                    ' First attribute of the feature element, its id as requested in the format.
                    Dim license_id As String = readXML(0)
                    If CDbl(license_id) = fid And line_exit_date <> "Found" Then
                        line_exit_date = "Found"
                    End If
                End If

                If readXML.Name = "exp_date" And line_exit_date = "Found" Then
                    license_exp_date = Convert.ToDouble(readXML.ReadString)
                    line_exit_date = "Done"
                End If
            Loop
        End If

        Return license_exp_date
    End Function
    ''' <summary>
    ''' Shows the licence state in lblLicense. An expiry of 0 leaves the label hidden. Otherwise the
    ''' expiry is turned into local time and compared in whole days with now: a positive count shows
    ''' the days left, and zero or less shows the expired text.
    ''' </summary>
    Public Sub license_summary()
        Dim license_exp_date As Integer
        Dim dt As DateTime = DateTime.Now
        license_exp_date = CInt(license_time_left(fid_pile_grid_works_pass))
        If license_exp_date <> 0 Then
            lblLicense.Visible = True
            Dim result As DateTime = FromUnix(license_exp_date, True)
            Dim time_difference As Long
            time_difference = DateDiff(DateInterval.Day, dt, result)
            If time_difference > 0 Then
                lblLicense.Text = "- License expires in " & time_difference & " day(s)."
            Else
                lblLicense.Text = "- License has expired. Please contact your Vendor."
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prompts for the starting point. On success the box shows the rounded coordinates and
    ''' starting_point is updated; on any failure the box is cleared and the point is left alone.
    ''' </summary>
    Private Sub btnStartingPoint_Click(sender As Object, e As EventArgs) Handles btnStartingPoint.Click
        Dim my_point As String = prompt_for_point("Starting Point", starting_point)
        If my_point = "Error" Then
            txbStartingPoint.Text = ""
        Else
            txbStartingPoint.Text = my_point
        End If
        Me.Show()
    End Sub

    ''' <summary>
    ''' Runs the whole export in order. Settings are saved before validation, so even a run that
    ''' fails validation updates the stored last parameters. Validation failures stop quietly
    ''' because data_finalisation already showed its messages, while extraction failures add a
    ''' general message. The Excel step reports only through excel_published and never sets
    ''' error_occured.
    ''' </summary>
    Sub extract_coordinates_main_function()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        error_occured = False

        Cursor = Cursors.WaitCursor
        ed.WriteMessage(vbLf)
        ed.WriteMessage("Saving Current Settings...")

        Call save_current_settings()

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Checking Data...")

        Call data_finalisation()

        If error_occured Then
            Cursor = Cursors.Default
            Exit Sub
        End If

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Extracting Coordinates...")

        Call extract_coordinates()

        If error_occured Then
            Cursor = Cursors.Default
            MsgBox("An error occured. Please contact your vendor, if the program didn't show the description of the Error.", MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If

        Cursor = Cursors.Default
        ed.WriteMessage(vbLf)
        ed.WriteMessage("Coordinates successfully Extracted...")
        ed.WriteMessage(vbLf)
        MsgBox("Coordinates successfully Extracted.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)

        excel_published = False
        Cursor = Cursors.WaitCursor
        ed.WriteMessage(vbLf)
        ed.WriteMessage("Exporting Data in Excel...")

        Call write_to_excel()

        Cursor = Cursors.Default
        ed.WriteMessage(vbLf)
        If excel_published = False Then
            ed.WriteMessage("Excel file not published...")
            MsgBox("Unable to publish Excel file", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        Else
            ed.WriteMessage("Excel file published...")
            MsgBox("Excel file has been published at the location: " & vbNewLine & excelfile, MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
        ed.WriteMessage(vbLf)
    End Sub

    ''' <summary>
    ''' For each block reference whose name starts with the prefix, records the pier name from the
    ''' chosen tag, the insertion point, the chainage when an alignment is used, and the centres of
    ''' the circles and closed polylines from exploding it. The exploded pieces are added to the
    ''' transaction only so they can be measured. The transaction is aborted at the end, so the
    ''' drawing is left unchanged. Any exception in the body reaches the catch-all handler, which
    ''' shows Err.Description and sets error_occured.
    ''' </summary>
    Sub extract_coordinates()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim acadDoc As AutoCAD.AcadDocument
        Dim bRef As BlockReference
        Dim InsertionPoint = New Double(2) {}

        block_count = 0

        Dim full_path, block_name_prefix2, block_name As String
        Dim pier_layer_line_count, pile_layer_circle_count As Integer

        Try

            full_path = System.IO.Path.GetFullPath(doc.Name)
            Try
                ' Failure to get the COM document stops extraction before the database is touched.
                acadDoc = doc.GetAcadDocument
            Catch
                MsgBox("Unexpected Error occured. Please try again.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End Try
            InsertionPoint(0) = 0
            InsertionPoint(1) = 0
            InsertionPoint(2) = 0

            ' The document is locked because the code adds objects to the database from a form
            ' event.
            Using doc.LockDocument
                Using trans As Transaction = db.TransactionManager.StartTransaction
                    Dim btId As ObjectId = db.BlockTableId
                    Dim btr As BlockTableRecord
                    Dim bt As BlockTable

                    ' ObjectId.GetObject opens through the top transaction started just above.
                    bt = TryCast(btId.GetObject(OpenMode.ForRead), BlockTable)
                    ' Indexing the block table by name throws if the selected block no longer
                    ' exists, which ends extraction through the catch-all handler. The definition
                    ' found here is opened for write to host the exploded pieces.
                    btId = bt(BlockName_Selected)
                    btr = btId.GetObject(OpenMode.ForWrite)
                    ' The references of every block definition are gathered; the prefix test
                    ' below keeps those of the blocks whose names share the prefix.
                    Dim blockRefIds As New ObjectIdCollection 'Get all block Refrences
                    For Each defId As ObjectId In bt
                        For Each refId As ObjectId In CType(defId.GetObject(OpenMode.ForRead), BlockTableRecord).GetBlockReferenceIds(True, True)
                            blockRefIds.Add(refId)
                        Next
                    Next
                    For Each objBref In blockRefIds
                        bRef = objBref.GetObject(OpenMode.ForRead)
                        ' LSet pads with spaces or cuts to exactly BlockName_prefix_no characters,
                        ' so this is a prefix test. With prefix P-101 (length 5), a block named
                        ' P-101A gives P-101 and matches, while P-10 gives P-10 plus a space and
                        ' does not.
                        block_name_prefix2 = LSet(bRef.Name, BlockName_prefix_no)
                        If block_name_prefix2 = BlockName_Prefix Then
                            block_name = bRef.Name
                            ' Both counters start at 1, so each is the next free slot and also one
                            ' more than the count so far; this is why 1 is taken off at the end.
                            pile_layer_circle_count = 1
                            pier_layer_line_count = 1

                            ' block_count is the row index for every array entry written for
                            ' this block below. It advances once per matching block, so rows
                            ' start at 1; a block without the tag keeps its row, with no name.
                            block_count = block_count + 1
                            ' If several attributes carry the tag, the last one read sets the
                            ' name.
                            Dim attColl As AttributeCollection = bRef.AttributeCollection
                            For Each attColValue As ObjectId In attColl
                                Dim attTblObj As AttributeReference = TryCast(trans.GetObject(attColValue, OpenMode.ForRead), AttributeReference)
                                If attTblObj.Tag = Pier_attribute_tag Then
                                    pier_details(block_count, 1) = attTblObj.TextString
                                End If
                            Next


                            InsertionPoint(0) = bRef.Position.X
                            InsertionPoint(1) = bRef.Position.Y
                            InsertionPoint(2) = bRef.Position.Z

                            ' Only X and Y of the insertion point are written; Z is dropped.
                            pier_details(block_count, 3) = InsertionPoint(0)
                            pier_details(block_count, 4) = InsertionPoint(1)
                            ' Chainage: the starting chainage plus the distance along the
                            ' alignment from the starting point to the point of it closest to the
                            ' insertion point, positive towards the second point.
                            If chbAlignmentLine_Use.Checked Then
                                ' GetDistAtPoint expects points on the curve. starting_point and
                                ' second_point were stored as closest points on the alignment by
                                ' prompt_for_point, or restored from settings with Z set to 0.
                                Dim alignment As Curve = trans.GetObject(chainage_line.ObjectId, OpenMode.ForRead)
                                Dim along As Double = alignment.GetDistAtPoint(alignment.GetClosestPointTo(bRef.Position, False)) - alignment.GetDistAtPoint(starting_point)
                                ' Example: starting chainage 100, starting point at distance 50
                                ' along the curve, and the block's nearest curve point at 80, so
                                ' along is 30. With the second point at distance 60 the chainage
                                ' is 130; with it at 40 the sign flips and the chainage is 70. Val
                                ' reads the leading number of the text, so 100m counts as 100.
                                pier_details(block_count, 2) = Val(txbStartChainage.Text) + If(alignment.GetDistAtPoint(second_point) < alignment.GetDistAtPoint(starting_point), -along, along)
                            End If
                            ' Explode fills the collection with copies of the block's top-level
                            ' entities placed in world position. Nested blocks come back as block
                            ' references, which the tests below ignore.
                            Using dbcol As New DBObjectCollection
                                bRef.Explode(dbcol)
                                For Each obj As DBObject In dbcol
                                    Dim ent As Entity = obj
                                    ' Each piece is appended to the selected block's definition,
                                    ' opened for write above, so it gets an ObjectId and can be
                                    ' opened again. The abort at the end removes it.
                                    btr.AppendEntity(ent)
                                    trans.AddNewlyCreatedDBObject(obj, True)

                                    ent = DirectCast(trans.GetObject(obj.ObjectId, OpenMode.ForRead), Entity)

                                    ' A circle's centre is recorded for each matching layer, so if
                                    ' the pile and pier layers are the same, the circle goes into
                                    ' both lists.
                                    If TypeOf ent Is Circle Then
                                        Dim circ As Circle = DirectCast(ent, Circle)
                                        If circ.Layer = pile_layer Then
                                            pile_data_to_excel(block_count, pile_layer_circle_count, 1) = circ.Center.Coordinate(0)
                                            pile_data_to_excel(block_count, pile_layer_circle_count, 2) = circ.Center.Coordinate(1)
                                            pile_layer_circle_count = pile_layer_circle_count + 1
                                        End If
                                        If circ.Layer = pier_layer Then
                                            pier_data_to_excel(block_count, pier_layer_line_count, 1) = circ.Center.Coordinate(0)
                                            pier_data_to_excel(block_count, pier_layer_line_count, 2) = circ.Center.Coordinate(1)
                                            pier_layer_line_count = pier_layer_line_count + 1
                                        End If
                                    ElseIf TypeOf ent Is Polyline Then
                                        Dim pline As Polyline = DirectCast(ent, Polyline)
                                        If pline.Layer = pier_layer Then
                                            If GetPolyLineCentroid(pline) Then
                                                pier_data_to_excel(block_count, pier_layer_line_count, 1) = centroid.X
                                                pier_data_to_excel(block_count, pier_layer_line_count, 2) = centroid.Y
                                                pier_layer_line_count = pier_layer_line_count + 1
                                            End If
                                        End If
                                    End If
                                    ' Each piece is erased once measured, inside the same
                                    ' transaction that is aborted below.
                                    ent.Erase()
                                Next
                            End Using
                            ' The counters end one past the last used slot. For example, a block
                            ' with 3 pile circles leaves pile_layer_circle_count at 4, so 3 is
                            ' compared with the running maximum.
                            max_pier_per_block = Math.Max(max_pier_per_block, pier_layer_line_count - 1)
                            max_pile_per_block = Math.Max(max_pile_per_block, pile_layer_circle_count - 1)
                        End If
                    Next
                    ' Aborting discards the appended pieces and their erasure together, so nothing
                    ' done during extraction reaches the drawing.
                    trans.Abort()
                End Using
            End Using

        Catch
            ' Err.Description carries the message of whatever exception reached here, including an
            ' index beyond the array sizes.
            MsgBox("Error encounterd while extracting Coordinates." & vbNewLine & Err.Description, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            error_occured = True
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Finds the area centroid of a closed polyline by building a temporary region from it, and
    ''' leaves the result in the centroid field. Returns True on success, and False when the region
    ''' cannot be built, the entity is neither Polyline nor Polyline2d, or an AutoCAD exception
    ''' occurs. Its own transaction runs nested in the caller's; the True path returns before
    ''' Commit, so the transaction is aborted on disposal and the temporary region is discarded.
    ''' </summary>
    Function GetPolyLineCentroid(ByVal polyline As Polyline) As Boolean
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim ent As Entity = polyline

        Using doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction
                Try
                    'check entity is polyline
                    If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline2d" Then
                        'create a temp region of polyline
                        Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                        ' Model space is opened for write only to host the temporary region.
                        Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim curvecol As New DBObjectCollection()
                        curvecol.Add(ent)
                        Dim regcol As DBObjectCollection = New DBObjectCollection()
                        Try
                            ' CreateFromCurves throws for curves that do not bound an area, such
                            ' as an open polyline; that case is reported as False.
                            regcol = Autodesk.AutoCAD.DatabaseServices.Region.CreateFromCurves(curvecol)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Return False
                        End Try
                        ' Only the first region produced is measured.
                        Dim temp_region As Region = DirectCast(regcol(0), Region)
                        btr.AppendEntity(temp_region)
                        trans.AddNewlyCreatedDBObject(temp_region, True)

                        'get area properties and region centroid point
                        Dim apr As AreaProperties = temp_region.AreaProperties(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis)
                        ' With the origin and the world X and Y axes as the plane, the centroid
                        ' comes back in world X and Y.
                        centroid = apr.Centroid

                        'erase temp region
                        temp_region.Erase()
                        Return True
                    End If
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString())
                    trans.Abort()
                    Return False
                End Try
            End Using
        End Using

        Return False 'reached when the entity is not a polyline
    End Function

    ''' <summary>
    ''' Writes the extracted arrays through Excel automation to Coordinate Data.xlsx in the
    ''' drawing's folder, then leaves Excel open with the workbook showing. The workbook is saved
    ''' under its name before any cell is filled and saved again at the end. excel_published becomes
    ''' True only after the final save and display.
    ''' </summary>
    Sub write_to_excel()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim full_path As String

        Try
            ' A drawing name without a folder part gives an empty directory, and the export stops
            ' before Excel is started.
            full_path = System.IO.Path.GetDirectoryName(doc.Name)
            If full_path = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                excel_published = False
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Unable to generate Data in Excel file.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            excel_published = False
            Exit Sub
        End Try
        Try
            'Generate Name of Excel file and/or creation of Excel file

            If full_path.Substring(Len(full_path) - 1, 1) = "\" Then
                ' A root folder such as C:\ already ends in a backslash, so none is added.
                excelfile = full_path & "Coordinate Data.xlsx"
            Else
                excelfile = full_path & "\Coordinate Data.xlsx"
            End If


            'now access Microsoft Excel via COM Interface
            Dim oApp, oBook, oSheet ' as Object.
            ' Starts a new Excel instance on each run. oApp, oBook and oSheet are late bound, so
            ' their members are resolved at run time.
            oApp = New Excel.Application()
            If oApp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                excel_published = False
                Exit Sub
            End If

            oBook = oApp.Workbooks.Add(Reflection.Missing.Value)  'Add new Excel Workbook
            oSheet = oBook.Sheets(1)  'Write to Sheet 1 of this workbook
            ' Dir returns the file name only when the file exists.
            If Dir(excelfile) <> "" Then 'If exists already, then delete it and create fresh
                Dim response As MsgBoxResult
                ' Yes replaces the file. No falls back once to Coordinate_2.xlsx in the same
                ' folder, and aborts if that file exists too. Cancel aborts, and closing the
                ' dialog also counts as Cancel.
                response = MsgBox("An excel file already exists at the location: " & vbNewLine & excelfile & vbNewLine & "Do you wish to replace it?", MsgBoxStyle.YesNoCancel)
                If response = MsgBoxResult.Yes Then 'Replace pressed
                    System.IO.File.Delete(excelfile)
                    oBook.SaveAs(excelfile)
                End If
                If response = MsgBoxResult.No Then 'No pressed
                    ' Path.Combine adds a separator only when the folder lacks one, unlike the
                    ' concatenation above.
                    excelfile = System.IO.Path.Combine(full_path, "Coordinate_2.xlsx")
                    If Dir(excelfile) <> "" Then
                        MsgBox("An excel file still exists at the location: " & vbNewLine & excelfile & vbNewLine & "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                        oSheet = Nothing
                        oBook = Nothing
                        oApp = Nothing
                        excel_published = False
                        Exit Sub
                    End If
                    oBook.SaveAs(excelfile)
                End If
                If response = MsgBoxResult.Cancel Then 'Cancel pressed
                    oSheet = Nothing
                    oBook = Nothing
                    oApp = Nothing
                    excel_published = False
                    Exit Sub
                End If
            Else 'If file doesn't exist, create new workbook and save file
                oBook.SaveAs(excelfile)
            End If

            'Export Pier Labels

            Dim x As Integer = 0

            ' Header row: four fixed columns, then one X/Y pair per pier slot, then one per pile
            ' slot. With max_pier_per_block = 2, the pier pairs take columns 5-6 and 7-8, and pile
            ' slot 1 lands at 5 + 2*(2+1-1) = 9, with its Y in 10.
            oSheet.Cells(1, 1) = "Pier Name"
            oSheet.Cells(1, 2) = "Chainage"
            oSheet.Cells(1, 3) = "Insertion Point - X"
            oSheet.Cells(1, 4) = "Insertion Point - Y"
            For i = 1 To max_pier_per_block
                oSheet.Cells(1, 5 + 2 * (i - 1)) = "Pier - X" & i
                oSheet.Cells(1, 5 + 2 * (i - 1) + 1) = "Pier - Y" & i
            Next
            For i = 1 To max_pile_per_block
                oSheet.Cells(1, 5 + 2 * (max_pier_per_block + i - 1)) = "Pile - X" & i
                oSheet.Cells(1, 5 + 2 * (max_pier_per_block + i - 1) + 1) = "Pile - Y" & i
            Next
            ' Row i+1 holds block i, because row 1 is the header and block rows start at 1.
            For i = 1 To block_count
                oSheet.Cells(i + 1, 1) = pier_details(i, 1)
                oSheet.Cells(i + 1, 2) = pier_details(i, 2)
                oSheet.Cells(i + 1, 3) = pier_details(i, 3)
                oSheet.Cells(i + 1, 4) = pier_details(i, 4)

                For j = 1 To max_pier_per_block
                    ' Slots whose X is 0 are left blank, which covers unused slots; an entity
                    ' centred exactly at X = 0 is left out as well.
                    If pier_data_to_excel(i, j, 1) <> 0 Then
                        oSheet.Cells(i + 1, 5 + 2 * (j - 1)) = pier_data_to_excel(i, j, 1)
                        oSheet.Cells(i + 1, 5 + 2 * (j - 1) + 1) = pier_data_to_excel(i, j, 2)
                    End If
                Next

                For j = 1 To max_pile_per_block
                    If pile_data_to_excel(i, j, 1) <> 0 Then
                        ' Pile columns are shifted past all pier pairs, using the same layout as
                        ' the header.
                        oSheet.Cells(i + 1, 5 + 2 * (max_pier_per_block + j - 1)) = pile_data_to_excel(i, j, 1)
                        oSheet.Cells(i + 1, 5 + 2 * (max_pier_per_block + j - 1) + 1) = pile_data_to_excel(i, j, 2)
                    End If
                Next
            Next




            ' Saves to the path chosen above, then shows Excel so the user can see the sheet.
            oBook.Save()
            oApp.Visible = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            excel_published = False
            Exit Sub
        End Try
        excel_published = True
    End Sub

    ''' <summary>
    ''' Stores every input of the form in My.Settings so btnLastParameters can restore it. The whole
    ''' tag list is saved along with the chosen tag, and points are saved as X and Y only. Clearing
    ''' PPW_FirstUse makes the restore button appear on later loads.
    ''' </summary>
    Sub save_current_settings()
        ' The StringCollection setting is Nothing until first created, so it is created here or
        ' else emptied before refilling.
        If My.Settings.PPW_AttributeTags Is Nothing Then
            My.Settings.PPW_AttributeTags = New System.Collections.Specialized.StringCollection()
        Else
            My.Settings.PPW_AttributeTags.Clear()
        End If

        For Each item As String In cmbAttributeTags.Items
            My.Settings.PPW_AttributeTags.Add(item)
        Next


        My.Settings.PPW_UseAlignmentLine = chbAlignmentLine_Use.Checked
        ' Val keeps only the leading number of the text; for example 12.5m is stored as 12.5.
        My.Settings.PPW_StartChainage = Val(txbStartChainage.Text)

        My.Settings.PPW_PierAttTag = cmbAttributeTags.Text
        My.Settings.PPW_PierLayer = txbPierLayer.Text
        My.Settings.PPW_PileLayer = txbPileLayer.Text

        My.Settings.PPW_BlockPrefixNo = BlockName_prefix_no
        My.Settings.PPW_BlockPrefixName = BlockName_Prefix
        My.Settings.PPW_BlockPrefixSelected = BlockName_Selected

        My.Settings.PPW_StartPoint_X = starting_point.X
        My.Settings.PPW_StartPoint_Y = starting_point.Y
        My.Settings.PPW_SecondPoint_X = second_point.X
        My.Settings.PPW_SecondPoint_Y = second_point.Y

        My.Settings.PPW_FirstUse = False
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Checks the inputs before extraction. Every check runs and shows its own message, so all
    ''' problems are reported in one pass. Each failure sets error_occured, which the caller reads.
    ''' </summary>
    Sub data_finalisation()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        ' The transaction only reads the layer table and ends without a commit.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable

            lyrTbl = TryCast(trans.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

            ' Layer names are looked up in the current drawing, so names restored from settings or
            ' picked in another drawing are caught here.
            If lyrTbl.Has(pile_layer) = False Then
                MsgBox("Current Dwg does not contain Layer """ & pile_layer & """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If

            If lyrTbl.Has(pier_layer) = False Then
                MsgBox("Current Dwg does not contain Layer """ & pier_layer & """.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If

        End Using

        If cmbAttributeTags.Text = vbNullString Then
            MsgBox("Please provide the Attribute Tag of Pier/Foundation Block.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            error_occured = True
        Else
            Pier_attribute_tag = cmbAttributeTags.Text
        End If

        If chbAlignmentLine_Use.Checked = True Then
            ' A hidden lblChainage means no valid alignment was picked since the box was last
            ' toggled or settings were restored.
            If lblChainage.Visible = False Then
                MsgBox("Please select Alignment Line.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If

            If txbStartingPoint.Text = vbNullString Then
                MsgBox("Please select the Starting point on Alignment.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If

            If txbSecondPoint.Text = vbNullString Then
                MsgBox("Please select the Second point on Alignment.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If

            If txbStartChainage.Text = vbNullString Then
                MsgBox("Please select the Starting Chainage at Starting Point.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            End If
        End If

        If error_occured Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Closes the form only when extraction succeeded. A failed Excel export does not set
    ''' error_occured, so the form closes in that case too.
    ''' </summary>
    Private Sub btnExtractNE_Click(sender As Object, e As EventArgs) Handles btnExtractNE.Click
        extract_coordinates_main_function()
        If error_occured Then
            Exit Sub
        End If
        Me.Close()
    End Sub


    ''' <summary>
    ''' Prompts for a polyline and shows the centroid of the region it bounds in a message box,
    ''' using the same temporary-region method as GetPolyLineCentroid.
    ''' </summary>
    Private Sub btnPlotPiers_Click(sender As Object, e As EventArgs)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Me.Hide()

        Dim click As Entity
        Dim pr0 As PromptEntityResult
        Dim pr As PromptEntityOptions = New PromptEntityOptions("")

        pr.AllowNone = True
        pr.Message = vbLf & "Select a polyline: "

        pr0 = doc.Editor.GetEntity(pr)

        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        End If

        ' Start the transaction
        Using doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction
                Try
                    click = trans.GetObject(pr0.ObjectId, OpenMode.ForRead)
                    If click.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or click.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline2d" Then
                        Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim curvecol As New DBObjectCollection()
                        curvecol.Add(click)
                        Dim regcol As DBObjectCollection = New DBObjectCollection()
                        Try
                            ' An open polyline makes CreateFromCurves throw, and the prompt ends
                            ' with a message.
                            regcol = Autodesk.AutoCAD.DatabaseServices.Region.CreateFromCurves(curvecol)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ed.WriteMessage(vbLf)
                            ed.WriteMessage("Entity Selected is not a closed Polyline.")
                            Exit Sub
                        End Try
                        Dim acRegion As Region = DirectCast(regcol(0), Region)
                        btr.AppendEntity(acRegion)
                        trans.AddNewlyCreatedDBObject(acRegion, True)

                        Dim acAppr As AreaProperties
                        Dim sCenter As Point2d

                        'get area properties and region centroid point
                        acAppr = acRegion.AreaProperties(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis)
                        sCenter = acAppr.Centroid
                        MsgBox(sCenter.X & "," & sCenter.Y)

                        'erase temp region
                        acRegion.Erase()

                    Else
                        ed.WriteMessage(vbLf)
                        ed.WriteMessage("Entity Selected is not a Polyline.")
                    End If
                    ' The committed transaction holds only the erased region, so the drawing shows
                    ' no visible change.
                    trans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString())
                    trans.Abort()
                    error_occured = True
                End Try
            End Using
        End Using

        ed.WriteMessage(vbLf)
        Me.Show()


    End Sub


    ''' <summary>
    ''' Shows the alignment inputs only when an alignment is used. Both branches hide lblChainage,
    ''' so after a toggle the alignment must be picked again before validation passes.
    ''' </summary>
    Private Sub chbAlignmentLine_Use_CheckedChanged(sender As Object, e As EventArgs) Handles chbAlignmentLine_Use.CheckedChanged
        If chbAlignmentLine_Use.Checked = True Then
            Label8.Visible = True
            Label1.Visible = True
            Label4.Visible = True
            Label2.Visible = True
            txbStartChainage.Visible = True
            txbSecondPoint.Visible = True
            txbStartingPoint.Visible = True
            lblChainage.Visible = False
            btnAlignmentLine.Visible = True
            btnStartingPoint.Visible = True
            btnSecondPoint.Visible = True
            btnStartingPoint.Text = ""
            btnSecondPoint.Text = ""
        Else
            Label8.Visible = False
            Label1.Visible = False
            Label4.Visible = False
            Label2.Visible = False
            txbStartChainage.Visible = False
            txbSecondPoint.Visible = False
            txbStartingPoint.Visible = False
            lblChainage.Visible = False
            btnAlignmentLine.Visible = False
            btnStartingPoint.Visible = False
            btnSecondPoint.Visible = False
            btnStartingPoint.Text = ""
            btnSecondPoint.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Restores the form from My.Settings. The alignment itself is not stored, so lblChainage is
    ''' hidden and validation asks for a fresh pick. Stored points are rebuilt with Z = 0 and shown
    ''' rounded, as after a pick.
    ''' </summary>
    Private Sub btnLastParameters_Click(sender As Object, e As EventArgs) Handles btnLastParameters.Click
        If (My.Settings.PPW_AttributeTags IsNot Nothing) Then
            cmbAttributeTags.Items.Clear()
            For Each item In My.Settings.PPW_AttributeTags
                cmbAttributeTags.Items.Add(item)
            Next
            ' The saved tag is reselected if it is still in the list; otherwise the first tag is
            ' used.
            If cmbAttributeTags.Items.Contains(My.Settings.PPW_PierAttTag) Then
                cmbAttributeTags.SelectedItem = My.Settings.PPW_PierAttTag
            ElseIf cmbAttributeTags.Items.Count > 0 Then
                cmbAttributeTags.SelectedIndex = 0
            End If
        End If

        lblChainage.Visible = False
        txbPierLayer.Text = My.Settings.PPW_PierLayer
        txbPileLayer.Text = My.Settings.PPW_PileLayer
        pile_layer = txbPileLayer.Text
        pier_layer = txbPierLayer.Text
        cmbPrefixNumbers.Text = My.Settings.PPW_BlockPrefixNo
        txbBlockName.Text = My.Settings.PPW_BlockPrefixName
        ' The fields are assigned after the boxes so they hold the stored values directly.
        BlockName_prefix_no = My.Settings.PPW_BlockPrefixNo
        BlockName_Prefix = My.Settings.PPW_BlockPrefixName
        BlockName_Selected = My.Settings.PPW_BlockPrefixSelected
        btnExtractNE.Visible = True
        If My.Settings.PPW_UseAlignmentLine Then
            Dim temp_pt As New Point3d(My.Settings.PPW_StartPoint_X, My.Settings.PPW_StartPoint_Y, 0)
            starting_point = temp_pt
            Dim x As Double = Math.Round(starting_point.X, 0)
            Dim y As Double = Math.Round(starting_point.Y, 0)
            txbStartingPoint.Text = "X = " & x & ", Y = " & y

            temp_pt = New Point3d(My.Settings.PPW_SecondPoint_X, My.Settings.PPW_SecondPoint_Y, 0)
            second_point = temp_pt
            x = Math.Round(second_point.X, 0)
            y = Math.Round(second_point.Y, 0)
            txbSecondPoint.Text = "X = " & x & ", Y = " & y
            txbStartChainage.Text = My.Settings.PPW_StartChainage
            MsgBox("Please select the Alignment Line again. All other settings have been restored to Last used settings.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            ' When this changes the box, CheckedChanged shows the alignment controls and hides
            ' lblChainage.
            chbAlignmentLine_Use.Checked = True


        Else
            chbAlignmentLine_Use.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Dragging anywhere on the form's own surface moves it; MouseMove repositions it while drag is
    ''' set.
    ''' </summary>
    Private Sub Plan_Profile_Works_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        drag = True                 'Mouse Down set drag variable to true
        mousex = Windows.Forms.Cursor.Position.X - Me.Left  'Get X coordinates of the form
        mousey = Windows.Forms.Cursor.Position.Y - Me.Top   'Get Y coordinates of the form
    End Sub

    Private Sub Plan_Profile_Works_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If drag Then                                     'Check if drag is true then set the Form Location
            Me.Top = Windows.Forms.Cursor.Position.Y - mousey
            Me.Left = Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub

    Private Sub Plan_Profile_Works_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        drag = False            'Set drag variable to false if Mouse Button is up
    End Sub
    ''' <summary>
    ''' Prompts for a point that must lie on the alignment. Returns it as text with X and Y rounded
    ''' to whole units, or the string Error. On success the ByRef point gets the closest alignment
    ''' point, which equals the pick. The form is hidden for the prompt, and the callers show it
    ''' again afterwards.
    ''' </summary>
    Public Function prompt_for_point(point_type As String, ByRef point As Point3d) As String

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Me.Hide()

        Dim pr0 As PromptPointResult
        Dim pr As PromptPointOptions = New PromptPointOptions("")
        pr.AllowNone = True
        pr.Message = vbLf & "Select the " & point_type & " on the alignment: "

        pr0 = doc.Editor.GetPoint(pr)

        If pr0.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Return "Error"

        End If

        point_insertion_point = pr0.Value
        ' The alignment must be picked first because the pick is checked against it.
        If chainage_line = Nothing Then
            MsgBox("Please select Alignment line first.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            Return "Error"
        End If
        Dim ext_pt_on_aligment As Point3d

        ' The alignment was picked in a transaction that has ended, so it is opened again here.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            ' The stored entity's class decides how it is opened again. Both classes give the
            ' closest point on the curve, not on its extension.
            If chainage_line.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                Dim pline As Polyline = trans.GetObject(chainage_line.ObjectId, OpenMode.ForRead)
                ext_pt_on_aligment = pline.GetClosestPointTo(point_insertion_point, False)
            ElseIf chainage_line.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline2d" Then
                Dim pline2d As Polyline2d = trans.GetObject(chainage_line.ObjectId, OpenMode.ForRead)
                ext_pt_on_aligment = pline2d.GetClosestPointTo(point_insertion_point, False)
            End If
        End Using

        ' The pick is accepted only when the closest point on the alignment equals it, which in
        ' practice means the pick was snapped onto the curve. A point off the line is rejected
        ' with a message.
        If ext_pt_on_aligment = point_insertion_point Then
            ' For display only; the stored point keeps full precision, so X = 1234.56 is shown as
            ' 1235.
            Dim x As Double = Math.Round(point_insertion_point.X, 0)
            Dim y As Double = Math.Round(point_insertion_point.Y, 0)
            Dim z As Double = Math.Round(point_insertion_point.Z, 0) * 0
            If pr0.Status = PromptStatus.Cancel Then
                Me.Show()
                Return "Error"
            End If

            point = ext_pt_on_aligment

            Return "X = " & x & ", Y = " & y
        Else
            MsgBox("Selected point does not lie on the Alignment line. Please Recheck.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Same as the starting-point button, storing the result in second_point, which sets the
    ''' direction in which chainage grows.
    ''' </summary>
    Private Sub btnSecondPoint_Click(sender As Object, e As EventArgs) Handles btnSecondPoint.Click
        Dim my_point As String = prompt_for_point("Second Point", second_point)
        If my_point = "Error" Then
            txbSecondPoint.Text = ""
        Else
            txbSecondPoint.Text = my_point
        End If
        Me.Show()
    End Sub


End Class
