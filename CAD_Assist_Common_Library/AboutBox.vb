Imports System.IO
Imports System.Xml
Imports Aladdin.HASP

''' <summary>
''' The About dialog: program name, version and company, and the licence expiry of feature
''' fid_def_pass where the key tells one.
''' </summary>
Public Class AboutBox

    ''' <summary>Licence feature whose expiry is shown.</summary>
    Public fid_def_pass As Integer
    ''' <summary>Version text shown, e.g. "3.4.7".</summary>
    Public version As String

    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "About " & CADAssist_name
        lblProductName.Text = CADAssist_name
        lblVersion.Text = "Version " & version
        lblCompanyName.Text = Company_name

        ' A 0 expiry means the key told none, and the licence label stays hidden.
        Dim exp_date As Double = license_exp_date(fid_def_pass)
        If exp_date <> 0 Then
            Dim exp As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(exp_date).ToLocalTime()
            Dim days_left As Long = DateDiff(DateInterval.Day, DateTime.Now, exp)
            If days_left > 0 Then
                lblLicense.Text = "License expires on " & exp.ToString("dd MMM yyyy") & " (in " & days_left & " day(s))."
            Else
                lblLicense.Text = "License expired on " & exp.ToString("dd MMM yyyy") & ". Please contact your Vendor."
            End If
            lblLicense.Visible = True
        Else
            lblLicense.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the exp_date (Unix seconds) of feature fid on the key, or 0 when the key cannot be
    ''' logged in to or read, the feature is not listed, or it has no expiry. The About dialog
    ''' shows no message for any of these.
    ''' </summary>
    Private Function license_exp_date(ByVal fid As Integer) As Double
        Dim vendor_code As String = "VENDOR_CODE_PLACEHOLDER"
        Dim sentinel As New Hasp(HaspFeature.FromFeature(fid))
        If sentinel.Login(vendor_code) <> HaspStatus.StatusOk Then Return 0

        Dim scope As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & "<haspscope/>"
        Dim format As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" &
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
        Dim info As String = Nothing
        If Hasp.GetInfo(scope, format, vendor_code, info) <> HaspStatus.StatusOk OrElse String.IsNullOrEmpty(info) Then Return 0

        Return feature_exp_date(info, fid)
    End Function

    ''' <summary>
    ''' Reads the exp_date of feature fid from the key's reply, e.g.
    ''' &lt;hasp_info&gt;&lt;feature id="12"&gt;&lt;license&gt;&lt;exp_date&gt;1767225600&lt;/exp_date&gt;...
    ''' The first listed feature with that id and an exp_date counts; 0 when there is none.
    ''' </summary>
    Private Function feature_exp_date(ByVal info As String, ByVal fid As Integer) As Double
        Try
            Dim info_document As New XmlDocument()
            ' With no resolver, loading the key's reply fetches no external DTD or entity.
            info_document.XmlResolver = Nothing
            info_document.Load(New StringReader(info))
            For Each feature_node As XmlNode In info_document.SelectNodes("//feature")
                Dim id_attribute As XmlAttribute = feature_node.Attributes("id")
                If id_attribute Is Nothing OrElse id_attribute.Value.Trim() <> fid.ToString() Then Continue For
                Dim exp_node As XmlNode = feature_node.SelectSingleNode(".//exp_date")
                If exp_node IsNot Nothing Then
                    Return Double.Parse(exp_node.InnerText.Trim(), Globalization.CultureInfo.InvariantCulture)
                End If
            Next
        Catch ex As System.Exception
            ' A reply that cannot be read tells no expiry.
        End Try
        Return 0
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

End Class
