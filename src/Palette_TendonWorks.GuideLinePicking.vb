' Lets the user pick AutoCAD entities, a point and an Excel file from the tendon palette, and
' keeps the results in fields shared by the class. The picked layer names, guideline entities and
' insertion point are also shown in the palette's text boxes and labels. Each pick handler focuses
' the drawing window, prompts through the editor, opens the picked object read-only in a
' transaction and records what it needs before committing. A helper intersects two entities and
' leaves the hit count and first hit point in shared fields. On load the palette reads a HASP key
' for a feature's expiry and shows the days of maintenance left.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD

Imports NCalc
Imports System.Math
Imports System.Drawing

Imports Aladdin.HASP 'Enables you to use Aladdin HASP libraries
Imports System.IO
Imports System.Xml

Imports CAD_Assist_Common_Library

Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns 0 when the two entities do not cross and 1 when they do. It writes the number of
    ''' hits to intersection, and the first hit to intersecting_point; with no hit,
    ''' intersecting_point keeps its earlier value. No return type is declared, so the result is an
    ''' Object holding an Integer.
    ''' </summary>
    Private Function Line_Intersect_general_try(line1 As Entity, line2 As Entity)

        'Purpose: Function is used extensively by other functions that determine the point of intersection between two lines
        'This function starts with a try

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim pline(2) As Polyline
        Dim line(2) As Line
        Dim i As Integer
        Dim pline_index As Integer = 0
        Dim line_index As Integer = 0
        i = 0

        ' The type checks compare the full runtime type name, so only exact Polyline and Line
        ' objects are recognised. The Try covers only these checks, so an exception raised by
        ' IntersectWith below reaches the caller.
        Try
            If line1.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                pline(i) = line1
                i = i + 1
                pline_index = pline_index + 1
            End If
            If line1.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                line(i) = line1
                i = i + 1
                line_index = line_index + 1
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(ex.ToString)
            error_occured = True
        End Try

        Dim pts_int As Point3dCollection = New Point3dCollection

        ' OnBothOperands keeps only points lying on both entities, not on their extensions; two
        ' lines that would meet only if lengthened give no points, and the function returns 0.
        line1.IntersectWith(line2, Intersect.OnBothOperands, pts_int, IntPtr.Zero, IntPtr.Zero)

        intersection = pts_int.Count


        If intersection = 0 Then

            Return 0

        Else
            ' With several crossings, for example a polyline crossing a line twice, only the first
            ' point in the collection is kept.
            intersecting_point = pts_int(0)

            For i = 0 To intersection - 1
                Dim x_coordinate As Double = pts_int(i).X
                Dim y_coordinate As Double = pts_int(i).Y
                Dim z_coordinate As Double = pts_int(i).Z
            Next
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Lets the user select objects and collects the Polyline and Line entities among them into a
    ''' one-based array. The first two are passed to Line_Intersect_general. The palette is hidden
    ''' during selection and shown again at the end or when the selection fails.
    ''' </summary>
    Sub UNUSED_intersection_lines_general()
        'Purpose: Used for Plan and Vertical Sections.
        'This function is not called anywhere

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Me.Hide()

        Dim PromptEntityResult As PromptSelectionResult
        PromptEntityResult = ed.GetSelection()

        Dim obj As DBObject
        Dim line() As Entity
        Dim i As Integer
        Dim num_object As Integer

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Try
                If PromptEntityResult.Status = PromptStatus.OK Then

                    num_object = PromptEntityResult.Value.Count

                    ' Shows the number of selected objects in a message box.
                    MsgBox(num_object)

                    ' ReDim gives slots 0 to num_object while filling starts at 1; with 3 picked
                    ' objects, line(1) to line(3) can be filled and slot 0 stays empty.
                    ReDim line(num_object)

                    Dim objectIds() As ObjectId = PromptEntityResult.Value.GetObjectIds()

                    i = 1

                    For Each objectId As ObjectId In objectIds

                        obj = tr.GetObject(objectId, OpenMode.ForRead)

                        ' Echoes each selected object's type name to the command line.
                        ed.WriteMessage(obj.GetType.ToString & vbNewLine)

                        If obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                            line(i) = obj
                            i = i + 1
                        End If

                    Next

                    Dim status_code As Integer
                    ' i is one past the last filled slot, so i > 2 means at least two lines or
                    ' polylines were collected. Picking a line, a circle and a polyline leaves i =
                    ' 3 and intersects line(1) with line(2).
                    If i > 2 Then status_code = Line_Intersect_general(line(1), line(2))

                    tr.Commit()

                Else
                    Me.Show()
                    ' Leaving the Using block here disposes the transaction without a commit.
                    Exit Sub
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString)
                tr.Abort()
                error_occured = True
            End Try

        End Using

        ed.WriteMessage(vbLf)
        Me.Show()

    End Sub

    ''' <summary>
    ''' In drawing mode, stores the picked entity's layer name in TendonLayer_Selected and its first
    ''' tendonlayer_prefix_no characters in TendonLayer_Prefix, shown in txbTendonLayer. With
    ''' chbExcelDatabase checked, it asks for an Excel file instead and shows its path in the same
    ''' text box.
    ''' </summary>
    Private Sub btnTendonLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTendonLayer.Click
        'Purpose: Plan Sections - Layer containing tendons.
        'Functionality: allows to select a tendon and the layers containing them will be selected as the tendon layer on plan section tab.

        If chbExcelDatabase.Checked = False Then

            Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim ed As Editor = doc.Editor

            doc.Window.Focus()

            Dim per2 As PromptEntityOptions = New PromptEntityOptions("")
            ' AllowNone lets Enter end the prompt with status None, which the check below treats
            ' the same as a cancel.
            per2.AllowNone = True
            per2.Message = vbLf & "Select any Tendon: "
            Dim PromptEntityResult As PromptEntityResult
            PromptEntityResult = doc.Editor.GetEntity(per2)

            If PromptEntityResult.Status <> PromptStatus.OK Then
                ed.WriteMessage(vbLf)
                ed.WriteMessage("Nothing Selected.")
                ed.WriteMessage(vbLf)
                Me.Show()
                Exit Sub
            Else

                Using tr As Transaction = db.TransactionManager.StartTransaction()

                    Try
                        Dim pline_obj As Entity
                        pline_obj = CType(tr.GetObject(PromptEntityResult.ObjectId, OpenMode.ForRead), Entity)

                        TendonLayer_Selected = pline_obj.Layer

                        ' An empty combo takes the whole layer name up to 10 characters: a layer
                        ' "TENDON-A-01" of 11 characters gives 10 and the prefix "TENDON-A-0". A
                        ' layer "PT" gives 2.
                        If cmbPrefixNumbers.Text = Nothing Then
                            tendonlayer_prefix_no = Math.Min(Len(TendonLayer_Selected), 10)
                            cmbPrefixNumbers.Text = tendonlayer_prefix_no
                        Else
                            ' The combo text is compared to the length as a number. A combo value
                            ' of 20 with an 11-character layer is clamped to 11 and written back,
                            ' so Substring never runs past the end of the name.
                            If cmbPrefixNumbers.Text > Len(TendonLayer_Selected) Then
                                tendonlayer_prefix_no = Len(TendonLayer_Selected)
                                cmbPrefixNumbers.Text = tendonlayer_prefix_no
                            Else
                                tendonlayer_prefix_no = CInt(cmbPrefixNumbers.Text)
                            End If
                        End If

                        ' Takes the first n characters; with a combo value of 4 and layer
                        ' "TENDON-A-01" the prefix is "TEND".
                        TendonLayer_Prefix = TendonLayer_Selected.Substring(0, tendonlayer_prefix_no)

                        txbTendonLayer.Text = TendonLayer_Prefix

                        tr.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ed.WriteMessage(ex.ToString)
                        tr.Abort()
                        error_occured = True
                    End Try

                End Using

                ed.WriteMessage(vbLf)
                Me.Focus()
            End If
        Else
            'Read database list from Excel datafile

            With OpenFileDialog1
                ' FilterIndex is one-based, so 1 selects the first entry, whose *.xl* pattern
                ' covers the xls, xlsx and xlsm files listed after it.
                .Filter = "All Excel Files(*.xl*)|*.xl*|Excel(Macro-Enabled)(*.xlsm)|*.xlsm|Excel(*.xlsx)|*.xlsx|Excel(97-2003)(*.xls)|*.xls"
                .Title = "Select File"
                ' This second Title assignment replaces the first one.
                .Title = "Select the Excel file containing Tendon details: "
                .FileName = "*.xl*"
                .FilterIndex = 1             'Default filter will be set to the requested .xl* format 
                .Multiselect = False         'Multiple selection not allowed 
            End With

            If OpenFileDialog1.ShowDialog = DialogResult.OK Then
                ' In this mode database_file holds the full path, and txbTendonLayer shows that
                ' path instead of a layer prefix.
                database_file = OpenFileDialog1.FileName
                txbTendonLayer.Text = database_file
            Else
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Recomputes the prefix from the stored TendonLayer_Selected with the same rules as
    ''' btnTendonLayer_Click, but only when txbTendonLayer already holds text. With layer
    ''' "PT-LEVEL2" and a choice of 2, the text box becomes "PT".
    ''' </summary>
    Private Sub cmbPrefixNumbers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPrefixNumbers.SelectedIndexChanged

        If txbTendonLayer.Text <> Nothing Then

            If cmbPrefixNumbers.Text = Nothing Then
                tendonlayer_prefix_no = Math.Min(Len(TendonLayer_Selected), 10)
            Else
                If cmbPrefixNumbers.Text > Len(TendonLayer_Selected) Then
                    tendonlayer_prefix_no = Len(TendonLayer_Selected)
                    ' Writing the clamped value back keeps the combo showing the length actually
                    ' used for the prefix.
                    cmbPrefixNumbers.Text = tendonlayer_prefix_no
                Else
                    tendonlayer_prefix_no = CInt(cmbPrefixNumbers.Text)
                End If
            End If

            TendonLayer_Prefix = TendonLayer_Selected.Substring(0, tendonlayer_prefix_no)
            txbTendonLayer.Text = TendonLayer_Prefix

        End If
    End Sub

    ''' <summary>
    ''' Stores the picked entity itself in vertical_guideline, but only when it is exactly a
    ''' Polyline or a Line. lbl1 is hidden first and shown only on acceptance, so it marks a valid
    ''' pick. Any other entity type leaves the previous vertical_guideline in place while lbl1 stays
    ''' hidden.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnVerticalGuideLine.Click
        'Purpose: Vertical Sections - Layer containing Guideline to create sections.
        'Functionality: allows to select a guideline and the guideline layer will be selected as the layer containing the guide drawing for vertical section.
        lbl1.Visible = False

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        doc.Window.Focus()

        Dim per2 As PromptEntityOptions = New PromptEntityOptions("")
        per2.AllowNone = True
        per2.Message = vbLf & "Select the line, to be used as reference, to calculate the Vertical Coordinate of Tendon: "
        Dim PromptEntityResult As PromptEntityResult
        PromptEntityResult = doc.Editor.GetEntity(per2)

        ' A status other than OK covers both Escape (Cancel) and Enter (None, allowed by AllowNone
        ' above).
        If PromptEntityResult.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else

            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Try
                    Dim pline_obj As Entity
                    pline_obj = CType(tr.GetObject(PromptEntityResult.ObjectId, OpenMode.ForRead), Entity)

                    If pline_obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or pline_obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                        vertical_guideline = pline_obj
                        lbl1.Visible = True
                    End If

                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString)
                    tr.Abort()
                    error_occured = True
                End Try
            End Using

            ed.WriteMessage(vbLf)
            Me.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Stores only the layer name of the picked entity in vertical_intersecting_line_layer and
    ''' txbVerticalLayer; any entity type is accepted. AllowNone keeps its default of False, so
    ''' Enter does not end the prompt.
    ''' </summary>
    Private Sub btnVerticalIntersectLine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerticalIntersectLine.Click
        'Purpose: Vertical Sections - Tendon size and Cross sectional line layer.
        'Functionality: allows to select a cross sectional lines and the layer containing them will be selected as the tendon x-sectional layer both in horizontal and vertical sections tabs.
        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        doc.Window.Focus()

        Dim per2 As PromptEntityOptions = New PromptEntityOptions("")
        'set message and cursor
        per2.Message = vbLf & "Select any line, to select the layer containing Lines, which will be used to cut the sections along the Vertical Profile: "
        Dim PromptEntityResult As PromptEntityResult
        PromptEntityResult = doc.Editor.GetEntity(per2)

        If PromptEntityResult.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else

            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Try

                    Dim pline_obj As Entity
                    pline_obj = CType(tr.GetObject(PromptEntityResult.ObjectId, OpenMode.ForRead), Entity)

                    vertical_intersecting_line_layer = pline_obj.Layer
                    txbVerticalLayer.Text = vertical_intersecting_line_layer

                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString)
                    tr.Abort()
                    error_occured = True
                End Try

            End Using

            ed.WriteMessage(vbLf)
            Me.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Works like the vertical guideline pick, but stores the entity in plan_guideline and uses
    ''' lbl2 as the marker. AllowNone is False, so Enter does not end the prompt and only Escape
    ''' leaves it.
    ''' </summary>
    Private Sub btnPlanGuideLine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlanGuideLine.Click
        'Purpose: Plan Sections - Layer containing Guideline to create sections.
        'Functionality: allows to select a guideline and the guideline layer will be selected as the layer containing the guide drawing for plan section.

        lbl2.Visible = False

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        doc.Window.Focus()

        Dim per2 As PromptEntityOptions = New PromptEntityOptions("")
        per2.AllowNone = False
        per2.Message = vbLf & "Select the line, to be used as reference, to calculate the Coordinate in Plan of Tendon: "
        Dim PromptEntityResult As PromptEntityResult
        PromptEntityResult = doc.Editor.GetEntity(per2)

        If PromptEntityResult.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else

            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Try
                    Dim pline_obj As Entity
                    pline_obj = CType(tr.GetObject(PromptEntityResult.ObjectId, OpenMode.ForRead), Entity)

                    If pline_obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or pline_obj.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                        plan_guideline = pline_obj
                        lbl2.Visible = True
                    End If

                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString)
                    tr.Abort()
                    error_occured = True
                End Try
            End Using

            ed.WriteMessage(vbLf)
            Me.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Stores the layer name of the picked entity in plan_intersecting_line_layer and shows it in
    ''' txbPlanLayer; any entity type is accepted.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'Purpose: Plan Sections - Tendon size and Cross sectional line layer.
        'Functionality: allows to select a cross sectional lines and the layer containing them will be selected as the tendon x-sectional layer both in horizontal and vertical sections tabs.
        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        doc.Window.Focus()

        Dim per2 As PromptEntityOptions = New PromptEntityOptions("")
        per2.AllowNone = True
        'set message and cursor
        per2.Message = vbLf & "Select any line, to select the layer containing Lines, which will be used to cut the sections along the Plan Profile: "
        Dim PromptEntityResult As PromptEntityResult
        PromptEntityResult = doc.Editor.GetEntity(per2)


        If PromptEntityResult.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else

            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Try

                    Dim pline_obj As Entity
                    pline_obj = CType(tr.GetObject(PromptEntityResult.ObjectId, OpenMode.ForRead), Entity)

                    plan_intersecting_line_layer = pline_obj.Layer
                    txbPlanLayer.Text = plan_intersecting_line_layer

                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString)
                    tr.Abort()
                    error_occured = True
                End Try

            End Using

            ed.WriteMessage(vbLf)
            Me.Focus()


        End If

    End Sub

    ''' <summary>
    ''' point_insertion_point keeps the picked point at full precision; only the text shown in
    ''' txbInsertionPoint is rounded.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        'Purpose: Tendon Sections - insertion point to locate the first drawing registered.
        'Functionality: allows to select a point and this point will be used as the insertion point for the first drawing of the tendon section. The manual entry is preferred
        '               independently if the insertion point has been selected.

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        doc.Window.Focus()

        Dim per2 As PromptPointOptions = New PromptPointOptions("")

        per2.AllowNone = True
        per2.Message = vbLf & "Select the point, from where you want to start generating the output sections: "

        Dim ppr As PromptPointResult
        ppr = doc.Editor.GetPoint(per2)

        If ppr.Status <> PromptStatus.OK Then
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Nothing Selected.")
            ed.WriteMessage(vbLf)
            Me.Show()
            Exit Sub
        Else
            point_insertion_point = ppr.Value

            ' Math.Round to 0 decimals rounds halves to the even neighbour: 12.6 gives 13, 2.5
            ' gives 2 and 3.5 gives 4, so a point (12.6, 2.5, 0) is shown as "13,2,0".
            Dim x As Double = Math.Round(point_insertion_point.X, 0)
            Dim y As Double = Math.Round(point_insertion_point.Y, 0)
            Dim z As Double = Math.Round(point_insertion_point.Z, 0)

            If ppr.Status = PromptStatus.Cancel Then
                Me.Show()
            Else
                txbInsertionPoint.Text = x & "," & y & "," & z
                ed.WriteMessage(vbLf)
                Me.Focus()
            End If
        End If

    End Sub

#Region "Handle License"

    ''' <summary>
    ''' Sets the starting state of the palette. The license label stays hidden unless
    ''' license_summary finds an expiry, and Button3 is shown only when the TW_FirstUse setting is
    ''' False. chbPlusPlan follows chbWebControl, the guideline markers stay hidden until a pick
    ''' succeeds, and the output direction starts at X.
    ''' </summary>
    Private Sub Palette_TendonWorks_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lblLicense.Visible = False
        license_summary()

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
        lbl2.Visible = False

        cmbOutputDirection.Text = "X"
    End Sub

    ''' <summary>
    ''' The Unix epoch in UTC, shared by both conversions below.
    ''' </summary>
    ReadOnly Property Epoch As DateTime
        Get
            Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        End Get
    End Property

    ''' <summary>
    ''' Adds the seconds to the epoch, giving a UTC value unless local is True. For example, 86400
    ''' gives one day after the epoch, converted to the machine's time zone when local is set.
    ''' </summary>
    Function FromUnix(ByVal seconds As Integer, ByVal local As Boolean) As DateTime
        Dim dt = Epoch.AddSeconds(seconds)
        If local Then dt = dt.ToLocalTime()
        Return dt
    End Function

    ''' <summary>
    ''' Local values are converted to UTC first; Utc and Unspecified values are used as they are.
    ''' CInt rounds fractional seconds to the nearest whole number and throws OverflowException
    ''' outside the Int32 range.
    ''' </summary>
    Function ToUnix(ByVal dt As DateTime) As Integer
        If dt.Kind = DateTimeKind.Local Then
            dt = dt.ToUniversalTime()
        End If
        Return CInt((dt - Epoch).TotalSeconds)
    End Function

    ''' <summary>
    ''' Returns the expiry in seconds since the epoch, as read from the key information for feature
    ''' fid. It returns 0 when the key cannot be read or when no exp_date follows a matching
    ''' feature. No return type is declared, so the result is an Object holding a Double.
    ''' </summary>
    Function license_time_left(ByVal fid As Integer)

        Dim Vendor_2DSection_feature As Aladdin.HASP.HaspFeature
        Vendor_2DSection_feature = Aladdin.HASP.HaspFeature.FromFeature(fid)

        'Basic HASP API parameters.
        Dim Vendor_2DSection_key_content As String = "YOUR_HASP_VENDOR_CODE"
        Dim Vendor_2DSection_hasp As New Aladdin.HASP.Hasp(Vendor_2DSection_feature)

        Dim Vendor_2DSection_status As HaspStatus

        ' Login to the protection key.
        Vendor_2DSection_status = Vendor_2DSection_hasp.Login(Vendor_2DSection_key_content)

        Dim scope As String = Nothing
        ' The scope element carries no filter conditions.
        scope = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" &
            "<haspscope/>"

        Dim format As String = Nothing
        ' Asks for each feature's id attribute and license element, plus the id and type of the
        ' key holding it, all under a hasp_info root.
        format = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" &
             "<haspformat root=""hasp_info"">" &
             "    <feature>" &
             "        <attribute name=""id"" />" &
             "        <element name=""license"" />" &
             "        <hasp>" &
             "          <attribute name=""id"" />" &
             "          <attribute name=""type"" />" &
             "        </hasp>" &
             "    </feature>" &
             "</haspformat>"


        'Get information about features from the key chosen by a feature description
        'that resides on the key and write it to the string "info"
        Dim vendor_2DSection_info As String = Nothing

        ' The shared GetInfo call writes the requested XML into vendor_2DSection_info, and only
        ' its status is tested below.
        Vendor_2DSection_status = Hasp.GetInfo(scope, format, Vendor_2DSection_key_content, vendor_2DSection_info)

        Dim license_text As String = ""
        Dim exp_date As Double = 0.0

        If Vendor_2DSection_status <> HaspStatus.StatusOk Then
            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
        Else

            Dim offsetTextReader As New StringReader(vendor_2DSection_info)
            'StringReader is in the System.IO Namespace.

            Dim offsetXmlDocument As New XmlDocument
            ' With no resolver, loading does not fetch external resources such as DTDs referenced
            ' by the XML.
            offsetXmlDocument.XmlResolver = Nothing

            'The test variables are in the System.Xml Namespace.
            offsetXmlDocument.Load(offsetTextReader)

            'Load will select a character encoding for you.
            'By explicitly passing it the TextReader, you ensure the
            'character encoding that's set equals that of the content.

            Dim reader As New XmlNodeReader(offsetXmlDocument)
            'XmlNodeReader is in the System.Xml Namespace.

            While (reader.Read()) 'While we are not at the end of the file.
                ' license_text acts as a state marker: it moves from empty to "Found" at a feature
                ' element whose first attribute (the id, per the format above) equals fid. It then
                ' moves to "Done" once an exp_date element has been read. A later feature with the
                ' same id sets it back to "Found", so a later exp_date overwrites the earlier one.
                Select Case reader.NodeType
                    Case XmlNodeType.Element 'The node is an element.

                        If reader.Name = "feature" Then
                            Dim node_feature_id = reader(0)   'Read feature ID

                            If node_feature_id = fid And license_text <> "Found" Then
                                license_text = "Found"
                            End If
                        End If

                        If reader.Name = "exp_date" And license_text = "Found" Then
                            'Read expiration date in seconds
                            exp_date = System.Convert.ToDouble(reader.ReadString())
                            license_text = "Done"
                        End If

                End Select
            End While
        End If

        ' Assigning to the function name sets the return value, which stays 0.0 when no matching
        ' exp_date was read.
        license_time_left = exp_date

    End Function

    ''' <summary>
    ''' Converts the key's expiry to local time and writes the days remaining to lblLicense. When
    ''' license_time_left returns 0, the label keeps the hidden state set in Load.
    ''' </summary>
    Sub license_summary()

        Dim today_date As DateTime = DateTime.Now
        ' The Double result is converted to Integer on assignment, rounding any fractional
        ' seconds.
        Dim exp_date As Integer = license_time_left(fid_PTworks_pass)

        If exp_date <> 0 Then

            lblLicense.Visible = True

            Dim exp As DateTime = FromUnix(exp_date, True)

            ' Counts days from now to the expiry. A positive count gives the remaining-days text,
            ' for example an expiry 30 days ahead shows "expires in 30 day(s)"; zero or a negative
            ' count shows the expired message.
            Dim days_left = DateDiff(DateInterval.Day, today_date, exp)

            If days_left > 0 Then
                lblLicense.Text = "- Maintenance period expires in " & days_left & " day(s)."
            Else
                lblLicense.Text = "- Maintenance period has expired. Please contact your Vendor."
            End If

        End If

    End Sub

#End Region

End Class
