' Handles the form's startup and the data-gathering steps that fill shared state before any
' sections are generated. On load it sets combo defaults and may show a license countdown, which
' it gets by reading the Sentinel key's expiry for one feature as Unix seconds and converting it
' through the Epoch helpers. Tendon layer names and radii are filled into tendon_layers and
' radius_tendons from index 1, taken either from drawing layers whose names start with a prefix or
' from the first worksheet of an Excel file. The two intersection routines scan every Line on a
' chosen layer, check that it crosses the vertical or plan guide line at zero Z, and store the
' station along the guide in section_x_vert or section_x_plan. Each failure path sets the shared
' error_occured flag.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Aladdin.HASP
Imports System.Xml
Imports Autodesk.AutoCAD.Colors
Imports System.IO
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports System.Net.Http
Imports CAD_Assist_Common_Library
Imports Exception = Autodesk.AutoCAD.Runtime.Exception

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the user pick where output sections start; point_insertion_point keeps the exact point
    ''' while the text box shows it rounded to whole units.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim ppr1 As PromptPointResult

        ' The form is hidden so the user can click in the drawing, and each path below shows it
        ' again.
        Me.Hide()
        Dim ppo1 As PromptPointOptions = New PromptPointOptions("")
        ' AllowNone lets Enter end the prompt with a non-OK status, which is handled the same as
        ' cancelling.
        ppo1.AllowNone = True
        ppo1.Message = vbLf + "Select the point, from where you want to start generating the output sections: "
        ppr1 = doc.Editor.GetPoint(ppo1)
        If (ppr1.Status <> PromptStatus.OK) Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else
            point_insertion_point = ppr1.Value
            ' Math.Round with zero digits rounds halves to even, so 2.5 shows as 2 and 3.5 as 4;
            ' only the displayed text is affected.
            Dim x As Double = Math.Round(point_insertion_point.X, 0)
            Dim y As Double = Math.Round(point_insertion_point.Y, 0)
            Dim z As Double = Math.Round(point_insertion_point.Z, 0)
            If ppr1.Status = PromptStatus.Cancel Then
                Me.Show()

            Else
                txbInsertionPoint.Text = x & "," & y & "," & z
                ed.WriteMessage(vbLf)
                Me.Show()
            End If


        End If


    End Sub

    ''' <summary>
    ''' Sets the combo box defaults and the visibility of the optional controls each time the form
    ''' opens.
    ''' </summary>
    Private Sub PT_Works_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbPrefixNumbers.SelectedIndex = 0
        cmbOutputDirection.SelectedIndex = 0
        cmbPlanOutputDirection.SelectedIndex = 0
        lblLicense.Visible = False
        ' license_summary can make lblLicense visible again when an expiry is read, so it has to
        ' run after the label is hidden.
        license_summary()


        ' Button3 stays hidden until the TW_FirstUse setting is False.
        If My.Settings.TW_FirstUse = True Then
            Button3.Visible = False
        Else
            Button3.Visible = True
        End If
        If chbWebControl.Checked = False Then
            chbPlusPlan.Visible = False
        Else
            chbPlusPlan.Visible = True
        End If


        lbl1.Visible = False
        lbl_Not1.Visible = True
        lbl2.Visible = False
        lbl_Not2.Visible = True
        ' Sets the output direction text to "X" directly, after index 0 was already selected
        ' above.
        cmbOutputDirection.Text = "X"

    End Sub

    ''' <summary>
    ''' The UTC Unix epoch; FromUnix and ToUnix both count seconds from this instant.
    ''' </summary>
    Public ReadOnly Property Epoch As Date
        Get
            Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        End Get
    End Property


    ''' <summary>
    ''' Adds the seconds to the UTC epoch, so 86400 gives exactly one day after Epoch, then converts
    ''' to local time only when asked.
    ''' </summary>
    Public Function FromUnix(ByVal seconds As Integer, ByVal local As Boolean) As DateTime
        Dim ret As DateTime = Epoch.AddSeconds(seconds)
        If local Then ret = ret.ToLocalTime()
        Return ret
    End Function

    ''' <summary>
    ''' Only Local values are shifted to UTC before subtracting; Utc and Unspecified values are used
    ''' as they are. The result is rounded to whole seconds, and a value beyond the Integer range
    ''' throws an OverflowException on the cast.
    ''' </summary>
    Public Function ToUnix(ByVal dt As DateTime) As Integer
        ' if local then make it UTC
        If dt.Kind = DateTimeKind.Local Then
            dt = dt.ToUniversalTime()
        End If

        Return CType(Math.Round((dt - Epoch).TotalSeconds), Integer)
    End Function

    ''' <summary>
    ''' Gets the expiry of feature fid as Unix seconds from the key's info XML. The result is 0 if
    ''' the info can't be read or no matching exp_date is found. With no As clause the return type
    ''' is Object, and license_summary stores it in an Integer.
    ''' </summary>
    Public Function license_time_left(ByVal fid As Integer)
        Dim id_module_garlemex As HaspFeature = HaspFeature.FromFeature(fid)
        Dim vendor_code = "VENDOR_CODE_PLACEHOLDER"

        Dim sentinel As Hasp = New Hasp(id_module_garlemex)
        ' Only the GetInfo status checked below decides between the error box and parsing.
        Dim status As HaspStatus = sentinel.Login(vendor_code)
        Dim scope As String ' specifying the scope
        ' An empty haspscope puts no limit on which keys are queried.
        scope = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & "<haspscope/>"
        ' we look for all HASP keys
        Dim format As String
        ' Asks, for each feature, for its id attribute, its license element and the id and type of
        ' the key that holds it.
        format = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & "<haspformat root=""hasp_info"">" & "    <feature>" & "        <attribute name=""id"" />" & "        <element name=""license"" />" &
                "        <hasp>" & "          <attribute name=""id"" />" & "          <attribute name=""type"" />" & "        </hasp>" & "    </feature></haspformat>"
        ' requesting a result ( xml-tree )
        Dim info_string As String = Nothing
        status = Hasp.GetInfo(scope, format, vendor_code, info_string)

        Dim Expiry_Status As String = ""

        Dim time_left As Double = 0

        If status <> HaspStatus.StatusOk Then
            ' Cannot read Hasp Key info.
            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
        Else

            Dim srXmlFile As StringReader
            srXmlFile = New StringReader(info_string)
            ' create an XmlDocument object and load the XML file into it
            Dim objDocument As XmlDocument = New XmlDocument()
            ' With no resolver, external DTDs and entities are not fetched while the XML loads.
            objDocument.XmlResolver = Nothing
            objDocument.Load(srXmlFile)
            Dim objNodeReader As XmlNodeReader = New XmlNodeReader(objDocument)
            Dim license_no As String
            ' construct the feature node type branch
            While (objNodeReader.Read())
                ' The walk is forward-only and uses Expiry_Status as a small state: empty until a
                ' feature with id fid appears, "Found" until an exp_date is read, then "Done".
                Select Case objNodeReader.NodeType
                    Case XmlNodeType.Element
                        ' check for the feature node element
                        If (objNodeReader.Name = "feature") Then
                            ' found the feature branch in XML tree
                            license_no = objNodeReader(0)
                            ' objNodeReader(0) is the element's first attribute, the feature id in
                            ' the requested format; the string is compared with the Integer fid by
                            ' numeric conversion.
                            If license_no = fid And Expiry_Status <> "Found" Then
                                Expiry_Status = "Found"
                            End If
                        End If
                        ' check for the expiry date on feature
                        If (objNodeReader.Name = "exp_date" And Expiry_Status = "Found") Then
                            ' found the license branch
                            time_left = Convert.ToDouble(objNodeReader.ReadString())
                            ' Moving past "Found" means exp_date elements of features after the
                            ' match no longer overwrite time_left.
                            Expiry_Status = "Done"
                        End If
                End Select
            End While
        End If

        Return time_left

    End Function

    ''' <summary>
    ''' Shows how many days are left before the license for fid_PTworks_pass expires, or that it has
    ''' expired.
    ''' </summary>
    Sub license_summary()
        Dim current_date_time As DateTime = DateTime.Now
        Dim license_exp_date As DateTime
        Dim daydifference As Long
        Dim unix_time As Integer

        unix_time = license_time_left(fid_PTworks_pass)

        ' Zero means no expiry was read, so the label stays hidden and no message is shown.
        If unix_time <> 0 Then
            lblLicense.Visible = True
            license_exp_date = FromUnix(unix_time, True)

            ' DateDiff by day counts whole days, so an expiry 36 hours away shows 1 day, while one
            ' less than a day away gives 0 and the expired text.
            daydifference = DateDiff(DateInterval.Day, current_date_time, license_exp_date)
            If daydifference > 0 Then
                lblLicense.Text = "- License expires in " & daydifference & " day(s)."
            Else
                lblLicense.Text = "- License has expired. Please contact your Vendor."
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Fills tendon_count, tendon_layers and radius_tendons with 1-based data; index 0 is never
    ''' used. The source is the drawing's layers or, when chbExcelDatabase is checked, the Excel
    ''' file in database_file.
    ''' </summary>
    Sub getting_tendon_layer_names()
        If chbExcelDatabase.Checked = False Then

            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim ed As Editor = doc.Editor

            Dim incr As Integer = 1
            ' A scratch buffer for names at indices 1 to 10000.
            Dim all_layers_with_prefix(10000) As String

            Using tr1 = db.TransactionManager.StartTransaction()
                Try

                    Dim lt As LayerTable = tr1.GetObject(db.LayerTableId, OpenMode.ForRead)
                    For Each layerID As ObjectId In lt
                        Dim ltr As LayerTableRecord = tr1.GetObject(layerID, OpenMode.ForRead)

                        ' Checking the length first keeps Substring from throwing on short names;
                        ' with a prefix length of 3, a layer named "AB" is skipped.
                        If Len(ltr.Name) >= tendonlayer_prefix_no Then
                            If ltr.Name.Substring(0, tendonlayer_prefix_no) = TendonLayer_Prefix Then
                                all_layers_with_prefix(incr) = ltr.Name
                                incr = incr + 1
                            End If
                        End If
                    Next
                    ' incr ends one past the last filled slot, so two matches leave incr = 3 and
                    ' tendon_count = 2; no matches give 0 and arrays with only index 0.
                    tendon_count = incr - 1
                    ReDim tendon_layers(tendon_count)
                    ReDim radius_tendons(tendon_count)
                    For incr = 1 To tendon_count
                        tendon_layers(incr) = all_layers_with_prefix(incr)
                        ' Every tendon found in the drawing gets the same default radius.
                        radius_tendons(incr) = radius
                    Next

                    tr1.Commit()
                Catch ex As Exception
                    ' Exception is aliased to the AutoCAD runtime exception in the imports, so
                    ' only those are caught here; other .NET exceptions propagate.
                    ed.WriteMessage(ex.ToString())
                    tr1.Abort()
                    error_occured = True
                End Try
            End Using

        Else

            ' Excel is driven by late binding, so the workbook calls below are resolved at run
            ' time.
            Dim ExcelApp As Object = CreateObject("Excel.Application")

            If ExcelApp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            Else

                ' The workbook is opened read-only and later closed without saving, so the
                ' database file is not modified.
                Dim xlWorkbook = ExcelApp.Workbooks.Open(database_file, , ReadOnly:=True)
                Dim xlWorksheet = xlWorkbook.Sheets(1)

                Dim all_tendon_layers(10000) As String
                Dim all_radius(10000) As String
                Dim loop1 As Integer
                loop1 = 1
                ' Row 1 is treated as a header; data starts in row 2, with the layer name in
                ' column 1 and the diameter in column 2.
                all_tendon_layers(loop1) = xlWorksheet.Cells((1 + loop1), 1).value

                ' Reading stops at the first blank name; an empty cell's value compares equal to
                ' "" here.
                Do Until all_tendon_layers(loop1) = ""

                    ' The diameter is halved to a radius, so 100 gives 50. An empty diameter cell
                    ' divides as 0 and so falls back to the default radius with a warning.
                    all_radius(loop1) = xlWorksheet.Cells((1 + loop1), 2).value / 2
                    If all_radius(loop1) <= 0 Then
                        all_radius(loop1) = radius
                        MsgBox("Provided Diameter of Tendon/Duct " & all_tendon_layers(loop1) & " is INCORRECT. However, proceeding with diameter of " & radius * 2 & "mm." & vbNewLine & "Please Check.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
                    End If

                    loop1 = loop1 + 1
                    all_tendon_layers(loop1) = xlWorksheet.Cells((1 + loop1), 1).value
                Loop

                ' loop1 stops on the blank row, so names in rows 2 to 4 leave loop1 = 4 and
                ' tendon_count = 3.
                tendon_count = loop1 - 1

                ReDim tendon_layers(tendon_count)
                ReDim radius_tendons(tendon_count)

                For loop1 = 1 To tendon_count
                    tendon_layers(loop1) = all_tendon_layers(loop1)
                    radius_tendons(loop1) = all_radius(loop1)
                Next

                ' The workbook is closed and Excel quit before the references are dropped, so no
                ' hidden Excel instance keeps the file open.
                xlWorkbook.Close(SaveChanges:=False)
                ExcelApp.Quit()
                xlWorksheet = Nothing
                xlWorkbook = Nothing
                ExcelApp = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Computes the station of each section-cut line along the vertical guide line and then sorts
    ''' them ascending. Any line that misses the guide, crosses it more than once, or has a non-zero
    ''' Z aborts the transaction and sets error_occured.
    ''' </summary>
    Sub intersecting_lines_with_vertical_profile()

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim result As PromptSelectionResult

        ' Every entity in the drawing is selected, and filtering by layer and type happens in the
        ' loop.
        result = ed.SelectAll()

        Dim answer As String

        Dim intersecting_lines_not_within_profile As Integer = 0
        Dim incr As Integer = 1
        answer = ""
        Dim vert_profile_errors As Integer = 0
        Using tr1 = db.TransactionManager.StartTransaction()
            Try

                For Each id As ObjectId In result.Value.GetObjectIds()

                    Dim ent As Entity = tr1.GetObject(id, OpenMode.ForRead)

                    If ent.Layer = vertical_intersecting_line_layer Then
                        ' Exact type-name matching means only plain Line entities count; other
                        ' curve types on the layer are ignored.
                        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then

                            'Checking for intersection
                            Dim intersect_result = CInt(Line_Intersect_general(vertical_guideline, ent))
                            Dim acLine1 As Line = ent

                            ' Lines with a non-zero Z are only counted here; processing goes on,
                            ' and the count aborts the run after the loop.
                            If acLine1.StartPoint.Z <> 0 Or acLine1.EndPoint.Z <> 0 Then
                                vert_profile_errors += 1
                            End If


                            If intersect_result = 1 Then

                                ' A value above 1 is reported as more than one crossing with the
                                ' guide, and processing stops at once.
                                If intersection > 1 Then
                                    MsgBox("Lines used to cut sections must intersect at one point only with Vertical Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                                    tr1.Abort()
                                    error_occured = True
                                    Exit Sub
                                End If

                                ' The TW_XCoorAlongVertical setting chooses between distance
                                ' measured along the X axis and length along the guide from its
                                ' start.
                                If My.Settings.TW_XCoorAlongVertical = True Then
                                    section_x_vert(incr) = GetLength_from_start_along_Xaxis(vertical_guideline, intersecting_point)
                                Else
                                    section_x_vert(incr) = GetLength_from_start(vertical_guideline, intersecting_point)
                                End If
                                incr = incr + 1
                            Else
                                intersecting_lines_not_within_profile += 1
                            End If
                        End If
                    End If
                Next

                section_count_vert = incr - 1

                ' Lines that miss the guide are counted over the whole loop, so one message
                ' reports all of them before aborting.
                If intersecting_lines_not_within_profile > 0 Then
                    MsgBox(intersecting_lines_not_within_profile & " Intersecting Lines in Layer " & vertical_intersecting_line_layer & " do not intersect with the Vertical Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    tr1.Abort()
                    error_occured = True
                    Exit Sub
                End If

                If vert_profile_errors > 0 Then
                    MsgBox(vert_profile_errors & " Intersecting Lines in Layer " & vertical_intersecting_line_layer & " are in 3D coordinates. These lines must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    tr1.Abort()
                    error_occured = True
                    Exit Sub
                End If

                tr1.Commit()
            Catch ex As Exception
                ed.WriteMessage(ex.ToString())
                tr1.Abort()
                error_occured = True
            End Try
        End Using

        Dim arr As Object
        ' Sorting in place through ByRef leaves section_x_vert in ascending station order for
        ' later use.
        arr = BubbleSrt(section_x_vert, True)

    End Sub

    ''' <summary>
    ''' Exchange sort over indices 1 to section_count_vert of temp_arr, in place, whatever array is
    ''' passed. Ascending order turns (30, 10, 20) into (10, 30, 20) after i = 1, then into (10, 20,
    ''' 30).
    ''' </summary>
    Function BubbleSrt(ByRef temp_arr As Array, ByVal Ascending As Boolean)
        Try
            Dim temp_swap_var

            If Ascending = True Then
                Dim i As Long
                Dim j As Long
                For i = 1 To section_count_vert
                    For j = i + 1 To section_count_vert
                        If temp_arr(i) > temp_arr(j) Then
                            temp_swap_var = temp_arr(j)
                            temp_arr(j) = temp_arr(i)
                            temp_arr(i) = temp_swap_var
                        End If
                    Next
                Next
            Else
                Dim i As Long
                Dim j As Long
                For i = 1 To section_count_vert
                    For j = i + 1 To section_count_vert
                        If temp_arr(i) < temp_arr(j) Then
                            temp_swap_var = temp_arr(j)
                            temp_arr(j) = temp_arr(i)
                            temp_arr(i) = temp_swap_var
                        End If
                    Next
                Next
            End If
            ' The same array, now sorted, is also returned.
            BubbleSrt = temp_arr
        Catch ex As Exception
            MsgBox(ex.ToString())
            error_occured = True
            ' On failure 0 is returned in place of the array, and error_occured is set.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Does the same checks as the vertical routine for lines on plan_intersecting_line_layer
    ''' against plan_guideline, storing stations in section_x_plan and section_count_plan without
    ''' sorting them.
    ''' </summary>
    Sub intersecting_lines_with_plan_profile()

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim result As PromptSelectionResult

        result = ed.SelectAll()

        Dim answer As String

        Dim intersecting_lines_not_within_plan_profile As Integer = 0
        Dim incr As Integer = 1
        answer = ""
        Dim plan_profile_errors As Integer = 0


        Using tr1 = db.TransactionManager.StartTransaction()
            Try

                For Each id As ObjectId In result.Value.GetObjectIds()

                    Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = tr1.GetObject(id, OpenMode.ForRead)

                    If ent.Layer = plan_intersecting_line_layer Then


                        If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then


                            Dim intersect_result = CInt(Line_Intersect_general(plan_guideline, ent))

                            Dim acLine1 As Line = ent

                            If acLine1.StartPoint.Z <> 0 Or acLine1.EndPoint.Z <> 0 Then
                                plan_profile_errors += 1
                            End If

                            If intersect_result = 1 Then

                                If intersection > 1 Then
                                    MsgBox("Lines used to cut sections must intersect at one point only with Plan Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                                    tr1.Abort()
                                    error_occured = True
                                    Exit Sub
                                End If

                                ' Plan stations always use length along the guide from its start;
                                ' there is no X-axis option as in the vertical routine.
                                section_x_plan(incr) = GetLength_from_start(plan_guideline, intersecting_point)

                                incr = incr + 1
                            Else
                                intersecting_lines_not_within_plan_profile += 1
                            End If
                        End If
                    End If
                Next


                ' incr ends one past the last stored station, so three crossing lines give
                ' section_count_plan = 3.
                section_count_plan = incr - 1

                If intersecting_lines_not_within_plan_profile > 0 Then
                    MsgBox(intersecting_lines_not_within_plan_profile & " Intersecting Lines in Layer " & plan_intersecting_line_layer & " do not intersect with the Plan Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    tr1.Abort()
                    error_occured = True
                    Exit Sub
                End If

                If plan_profile_errors > 0 Then
                    MsgBox(plan_profile_errors & " Intersecting Lines in Layer " & plan_intersecting_line_layer & " are in 3D coordinates. These lines must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                    tr1.Abort()
                    error_occured = True
                    Exit Sub
                End If


                tr1.Commit()


            Catch ex As Exception
                ed.WriteMessage(ex.ToString())
                tr1.Abort()
                error_occured = True
            End Try
        End Using


    End Sub

End Class
