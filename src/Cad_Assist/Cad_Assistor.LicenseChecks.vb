' Checks Sentinel HASP licensing for the AutoCAD add-in, with one public method per product
' feature. Each method logs into the key using the vendor code and a feature id held in a class
' field, then records the outcome in the shared license_found flag for callers to test afterwards.
' The default check also sets verify from a connectivity step. Outside dev mode, on every 500th
' counted run, it reads the license period, company name, key clock and key id into class fields,
' then calls sendmail. The default, advanced and project-management checks need the Seek_License
' setting, which the release method clears.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports CAD_Assist_Common_Library
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports System.Net.Http
Imports System.Security.Cryptography

Imports System.Runtime.InteropServices
Imports System.IO
Imports Aladdin.HASP
Imports System.Xml

Namespace Cad_Assist
    Partial Public Class Cad_Assistor
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


        ''' <summary>
        ''' Leaves verify and license_found set for the caller, and on the periodic run also
        ''' License_period, Company_name, key_time and key_id. A login failure does not exit early;
        ''' it sets license_found to False so the block below is skipped.
        ''' </summary>
        Public Sub LICENSE_default_feature_check()
            ' Seek_License is the registration flag; LICENSE_Release_feature_check sets it to
            ' False, which routes every call to the unregistered message at the bottom.
            If My.Settings.Seek_License = True Then
                Dim temp_online = ""
                Dim dev_mode As Boolean = False
                dev_mode = True
                ' With dev_mode set, IsOnline is not called and the session is treated as
                ' connected.
                If dev_mode = True Then
                    temp_online = True
                Else
                    temp_online = IsOnline()
                End If

                ' When offline, verify becomes "Error" and the method returns before any key
                ' login, so no licensing data is touched.
                If temp_online = False Then
                    verify = "Error"
                    license_found = False
                    MsgBox("Internet Connection is required to run this Software.", 0 + 16, "Internet Connection not Found.")
                    Exit Sub
                Else
                    verify = "Fine"
                End If

                Dim feature = HaspFeature.FromFeature(fid_default)

                Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"
                Dim hasp_key = New Hasp(feature)
                ' Login binds this Hasp object to the feature, and the later GetFile and GetRtc
                ' calls rely on that session.
                Dim status = hasp_key.Login(vendor_code)

                ' The message body shows the status name through ToString, while the caption gets
                ' the status through string concatenation.
                If status <> HaspStatus.StatusOk Then
                    If status = HaspStatus.ContainerNotFound Then
                        MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                    Else
                        MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                    End If

                    license_found = False
                Else
                    license_found = True
                End If

                ' Both the connectivity result and the key login must succeed before the run
                ' counter advances.
                If verify = "Fine" And license_found = True Then

                    Dim remainder As Long
                    ' The remainder is taken before the increment, so a stored Count of 0, 500 or
                    ' 1000 selects the detailed read. For example, Count 1000 gives remainder 0,
                    ' then is saved as 1001.
                    Math.DivRem(My.Settings.Count, 500L, remainder)
                    ' Saving on every passing check keeps the counter across AutoCAD sessions.
                    My.Settings.Count += 1
                    My.Settings.Save()

                    ' The detailed key read and sendmail happen only on these counter multiples
                    ' and only when dev_mode is off.
                    If remainder = 0 And dev_mode = False Then

                        ' Both strings are cleared first because the loops below append to them
                        ' byte by byte.
                        License_period = ""
                        Company_name = ""

                        ' Read from memory

                        Dim tempAddress As Integer = 0
                        Dim bufferSize As Integer = 10
                        Dim buffer As Byte() = New Byte(bufferSize - 1) {}

                        ' Reads the key's read/write data file. The period occupies bytes 0 to 9
                        ' and the company name starts at byte 10.
                        Dim f As HaspFile = hasp_key.GetFile(HaspFileId.ReadWrite)
                        If Not f.IsLoggedIn() Then
                            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 0 + 16, CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If

                        ' FilePos selects the offset for the following Read, so it must be set
                        ' before reading.
                        f.FilePos = tempAddress
                        status = f.Read(buffer, 0, buffer.Length)
                        If status <> HaspStatus.StatusOk Then
                            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 0 + 16, CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If


                        ' A byte is kept when it or the next byte is non-zero, so one embedded
                        ' zero survives and a run of two ends the text. The index stops at Length
                        ' - 2, so byte 9 is never appended. For bytes "12" then all zeros, the
                        ' loop yields "12".
                        For t As Integer = 0 To buffer.Length - 2
                            If Not (buffer(t) = 0) Or Not (buffer(t + 1) = 0) Then
                                License_period += Chr(buffer(t))
                            End If

                        Next


                        ' Read from memory

                        tempAddress = 10
                        ' The second read uses a fresh 50-byte buffer at offset 10 and repeats the
                        ' same login and status checks.
                        bufferSize = 50
                        buffer = New Byte(bufferSize - 1) {}

                        f = hasp_key.GetFile(HaspFileId.ReadWrite)
                        If Not f.IsLoggedIn() Then
                            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 0 + 16, CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If

                        f.FilePos = tempAddress
                        status = f.Read(buffer, 0, buffer.Length)
                        If status <> HaspStatus.StatusOk Then
                            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 0 + 16, CA_Common_Functions.CADAssist_name)
                            Exit Sub
                        End If


                        ' Here a byte is kept if any of it and the next two bytes is non-zero, so
                        ' gaps of up to two zeros stay in the name. The index stops at Length - 3,
                        ' so bytes 48 and 49 are never appended.
                        For t As Integer = 0 To buffer.Length - 3
                            If Not (buffer(t) = 0) Or Not (buffer(t + 1) = 0) Or Not (buffer(t + 2) = 0) Then
                                Company_name += Chr(buffer(t))

                            End If
                        Next


                        ' Read protection key time

                        Dim time As Date = DateTime.Now
                        ' time starts as the local clock, and key_time takes whatever value GetRtc
                        ' passes back through it.
                        status = hasp_key.GetRtc(time)
                        key_time = time


                        ' Get information strings

                        Dim scope As String =
                        "<?xml version=""1.0"" encoding=""UTF-8"" ?>" &
                        "<haspscope/>"

                        ' The format asks GetInfo for a fixed list of key attributes under a
                        ' hasp_info root. Only the id element is used below.
                        Dim format As String =
                        "<?xml version=""1.0"" encoding=""UTF-8"" ?>" &
                        "<haspformat root=""hasp_info"">" &
                        "    <hasp>" &
                        "        <element name=""id"" />" &
                        "         <element name=""type"" />" &
                        "         <element name=""configuration"" />" &
                        "         <element name=""clone_protected"" />" &
                        "         <element name=""disabled"" />" &
                        "         <element name=""version"" />" &
                        "         <element name=""hw_version"" />" &
                        "         <element name=""updatecounter"" />" &
                        "         <element name=""production_date"" />" &
                        "         <element name=""detachable"" />" &
                        "         <element name=""attached"" />" &
                        "         <element name=""recipient"" />" &
                        "         <element name=""rehost"" />" &
                        "         <element name=""key_model"" />" &
                        "         <element name=""key_type"" />" &
                        "         <element name=""form_factor"" />" &
                        "         <element name=""response_time"" />" &
                        "         <element name=""hw_platform"" />" &
                        "         <element name=""driverless"" />" &
                        "         <element name=""hasp_enabled"" />" &
                        "         <element name=""fingerprint_change"" />" &
                        "        <element name=""vclock_enabled"" />" &
                        "    </hasp>" &
                        "</haspformat>"

                        Dim infoString As String = Nothing
                        ' GetInfo is a shared call that takes the vendor code again, because it is
                        ' not tied to the logged-in object.
                        status = Hasp.GetInfo(scope, format, vendor_code, infoString)

                        If status <> HaspStatus.StatusOk Then
                            MsgBox("Error reading Sentinel protection key. Please contact your Vendor.", 0 + 16, CA_Common_Functions.CADAssist_name)
                        Else

                            ' The returned XML is loaded into a DOM and walked with a node reader,
                            ' so every element is visited in document order.
                            Dim SR = New StringReader(infoString)
                            Dim XMLD = New XmlDocument()
                            XMLD.Load(SR)
                            Dim XNR = New XmlNodeReader(XMLD)

                            ' Get key id
                            While XNR.Read()
                                ' Each id element overwrites key_id, so if the scope returns
                                ' several keys, the last id read is kept.
                                Select Case XNR.NodeType
                                    Case XmlNodeType.Element
                                        If XNR.Name = "id" Then
                                            key_id = XNR.ReadString()
                                        End If

                                End Select
                            End While
                        End If

                        ' sendmail runs whether or not GetInfo succeeded, using the fields
                        ' gathered above.
                        sendmail()

                    End If
                End If
            Else
                ' Reached when the product is unregistered. license_found is cleared so callers
                ' treat the feature as unlicensed.
                MsgBox("Software License is not registered. Please register to work with " & CA_Common_Functions.CADAssist_name & ".", vbOKOnly + vbInformation, CA_Common_Functions.CADAssist_name)
                license_found = False
            End If

        End Sub

        ''' <summary>
        ''' Logs into the advanced feature id only, with no connectivity step or memory read. Like
        ''' the other feature checks, it reports a missing feature separately from a missing key.
        ''' </summary>
        Public Sub LICENSE_advanced_featue_check()
            If My.Settings.Seek_License = True Then
                Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"

                Dim feature = HaspFeature.FromFeature(fid_Advanced)
                Dim hasp_key = New Hasp(feature)
                Dim status = hasp_key.Login(vendor_code)

                If status <> HaspStatus.StatusOk Then
                    If status = HaspStatus.ContainerNotFound Then

                        MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                    ElseIf status = HaspStatus.FeatureNotFound Then

                        ' Chr(13) & Chr(10) puts the second sentence on its own line in the
                        ' dialog.
                        MsgBox("This feature is not available in your subscription." & Chr(13) & Chr(10) & "Please contact your System administartor.", 0 + 16, "Licensing Error : " & status)
                    Else
                        MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                    End If

                    license_found = False
                Else
                    license_found = True
                End If
            Else
                MsgBox("Software License is not registered. Please register to work with " & CA_Common_Functions.CADAssist_name & ".", vbOKOnly + vbInformation, CA_Common_Functions.CADAssist_name)
                license_found = False
            End If
        End Sub


        ''' <summary>
        ''' Same flow as the advanced check, using the project-management feature id.
        ''' </summary>
        Public Sub LICENSE_Project_manage_feature_check()
            If My.Settings.Seek_License = True Then
                Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"

                Dim feature = HaspFeature.FromFeature(fid_Project_manage)
                Dim hasp_key = New Hasp(feature)
                Dim status = hasp_key.Login(vendor_code)

                If status <> HaspStatus.StatusOk Then
                    If status = HaspStatus.ContainerNotFound Then

                        MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                    ElseIf status = HaspStatus.FeatureNotFound Then

                        MsgBox("This feature is not available in your subscription." & Chr(13) & Chr(10) & "Please contact your System administartor.", 0 + 16, "Licensing Error : " & status)
                    Else
                        MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                    End If

                    license_found = False
                Else
                    license_found = True
                End If

            Else
                MsgBox("Software License is not registered. Please register to work with " & CA_Common_Functions.CADAssist_name & ".", vbOKOnly + vbInformation, CA_Common_Functions.CADAssist_name)
                license_found = False
            End If
        End Sub


        ''' <summary>
        ''' Unlike the checks above, this one does not test Seek_License, so it still logs into the
        ''' key after the license has been released.
        ''' </summary>
        Public Sub LICENSE_Tendon_works_featue_check()

            Dim feature = HaspFeature.FromFeature(lic_id_Tendonworks)


            Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"
            Dim hasp_key = New Hasp(feature)
            Dim status = hasp_key.Login(vendor_code)

            If status <> HaspStatus.StatusOk Then
                If status = HaspStatus.ContainerNotFound Then

                    MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                ElseIf status = HaspStatus.FeatureNotFound Then

                    MsgBox("This feature is not available in your subscription." & Chr(13) & Chr(10) & "Please contact your System administartor.", 0 + 16, "Licensing Error : " & status)
                Else
                    MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                End If

                license_found = False
            Else
                license_found = True
            End If
        End Sub
        ''' <summary>
        ''' Same login and message pattern as the Tendon check, using the profile feature id and
        ''' without the Seek_License gate.
        ''' </summary>
        Public Sub LICENSE_profile_works_featue_check()
            Dim feature = HaspFeature.FromFeature(lic_id_profileworks)

            Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"
            Dim hasp_key = New Hasp(feature)
            Dim status = hasp_key.Login(vendor_code)

            If status <> HaspStatus.StatusOk Then
                If status = HaspStatus.ContainerNotFound Then

                    MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                ElseIf status = HaspStatus.FeatureNotFound Then

                    MsgBox("This feature is not available in your subscription." & Chr(13) & Chr(10) & "Please contact your System administartor.", 0 + 16, "Licensing Error : " & status)
                Else
                    MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                End If

                license_found = False
            Else
                license_found = True
            End If

        End Sub
        ''' <summary>
        ''' Same pattern again for the pile-grid feature id, also without the Seek_License gate.
        ''' </summary>
        Public Sub LICENSE_Pile_Grid_works_featue_check()
            Dim feature = HaspFeature.FromFeature(lic_id_pile_grid_works)

            Dim vendor_code =
            "VENDOR_CODE_PLACEHOLDER"
            Dim hasp_key = New Hasp(feature)
            Dim status = hasp_key.Login(vendor_code)

            If status <> HaspStatus.StatusOk Then
                If status = HaspStatus.ContainerNotFound Then

                    MsgBox("Sentinel protection key no longer available.", 0 + 16, "Licensing Error : " & status)
                ElseIf status = HaspStatus.FeatureNotFound Then

                    MsgBox("This feature is not available in your subscription." & Chr(13) & Chr(10) & "Please contact your System administartor.", 0 + 16, "Licensing Error : " & status)
                Else
                    MsgBox(status.ToString, 0 + 16, "Licensing Error : " & status)
                End If

                license_found = False
            Else
                license_found = True
            End If

        End Sub

        ''' <summary>
        ''' Only clears and saves the registration flag and does not touch the key or license_found.
        ''' The gated checks pick up the change on their next call.
        ''' </summary>
        Public Sub LICENSE_Release_feature_check()
            My.Settings.Seek_License = False
            My.Settings.Save()
            MsgBox("Software License has been unregistered. Please register again to work.", vbOKOnly + vbInformation, CA_Common_Functions.CADAssist_name)
        End Sub


    End Class
End Namespace
