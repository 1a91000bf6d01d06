' Runs the AutoCAD add-in's startup work and its licence and update checks. On load, Initialize
' passes the program name and version to the common library, hooks document creation and assembly
' resolution, loads the menu file, then decides whether an online update check is due.
' license_time_left reads the expiry of a HASP feature as Unix seconds, which FromUnix turns into
' a date for the two license_summary messages. The update check downloads a JSON list of
' applications, compares the matching entry with the running assembly version, and can launch an
' external manager with elevation. sendmail collects machine details through WMI and DNS and mails
' them together with the licence fields held on the instance.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Imports System.IO
Imports System.Management
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Net
Imports System.Net.Mail
Imports System.Reflection
Imports System.Text
Imports CAD_Assist_Common_Library
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace Cad_Assist

    Partial Public Class Cad_Assistor
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
        Private update_log_file_name As String
        Private current_version As Double = Val(My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor)
        Private current_version_string As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        ''' <summary>
        ''' Check_for_Version_Online matches this name against each entry's Name in the downloaded
        ''' list, so it must equal the name used there exactly.
        ''' </summary>
        Dim CADAssist_name As String = "CAD Assist"
        Private Company_name As String = "zalmeRo"
        Private zalmeRo_Application_Manager As String = "C:\Program Files (x86)\zalmeRo\Application Manager\zalmeRo Application Manager.exe"

        ''' <summary>
        ''' ResolveNewtonsoftJson loads the JSON library from this fixed path whenever the runtime
        ''' cannot find it by itself.
        ''' </summary>
        Private Newtonsoft_Path As String = "C:\Program Files (x86)\zalmeRo\CAD Assist\Library\Addon APIs\Newtonsoft.Json.CA.dll"
        Public AcadApp As AutoCAD.AcadApplication
        Public AcadDoc As AutoCAD.AcadDocument
        Public LASTREVDoc As AutoCAD.AcadDocument
        Public LayerDoc As AutoCAD.AcadDocument
        Dim layDoc As Autodesk.AutoCAD.ApplicationServices.Document
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
        Public readonly_MainDwg As String
        Public Xref_out_ofproject As Boolean
        ''' <summary>
        ''' Evaluated when the instance is constructed, so it holds the editor of the document that
        ''' was active at that moment. It does not follow later document switches.
        ''' </summary>
        Private ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim plot_or_not As Boolean
        Private License_period As String
        Private key_time As DateTime
        Dim key_id As String
        Dim criticalmsg As String = "This Function is not allowed for this dwg."
        Private readsettings_again As Boolean

        ''' <summary>
        ''' Feature ids passed to license_time_left. Of the ids shown here, only fid_default is
        ''' queried in this file, by both license_summary routines.
        ''' </summary>
        Public fid_default As Integer = 6001
        Public fid_Advanced As Integer = 6002
        Public fid_Project_manage As Integer = 6003
        Public fid_Release_featue As Integer = 6004
        Public lic_id_Tendonworks As Integer = 6011
        Public lic_id_profileworks As Integer = 6012
        Public lic_id_pile_grid_works As Integer = 6013
        Public excelfile As String
        Public oXl As Object
        Public oXltext As Object
        Public oWB As Object
        Public ProjectWB As Object
        Public oXl_pass As Object
        Public oWB_pass As Object
        Private license_found As Boolean
        Private Error_in_project As Boolean
        Public main_action As String
        Private mult_recording As String
        Private job_support_found As Boolean
        Private job_support_tab As String
        Private analysisoption As String
        Private verify As String
        Private installdate As DateTime
        Public closesub As String

        Private settings_file_error As Boolean
        Private dwgpath As String
        Private error_occured As String
        Private revision As String
        Private doc_opening As Boolean

        Dim moSpace As AutoCAD.AcadModelSpace
        Dim paSpace As AutoCAD.AcadPaperSpace
        Dim count As Integer
        Dim filled_dwg As Boolean
        Public dwgname As String
        Public Workingdir As String
        Public WORKDIR As String
        Dim SNo As Integer
        Dim filename As String
        Dim supportfile As String
        Dim lastrevfile As String
        Dim recording As String
        Dim supportfilepath As String
        Dim cartdigit As Integer
        Dim CARTname As String
        Dim XREFdigit As Integer
        Dim xrefinitial As String
        Dim jobdigit As Integer
        Dim jobname As String
        Dim workdir_original As String
        Dim xref_to_be_attached As String
        Dim import_layerfile As String
        Dim dwgfullpath As String
        Dim linetypeName() As String

        Dim SETTitleBName As String
        Dim SETXRefBName As String
        Dim SETSufPres As String
        Dim SETSufXRef As String
        Dim SETWorkRev As String
        Dim SETAttSign As String
        Dim SETStorageDate As String
        Dim SETProjectName As String
        Dim SETAttachDraft As String
        Dim SETTemplatefilename As String
        Dim SETZeroZ As String
        Dim SETTexttoText As String
        Dim SETHatchtoHatch As String
        Dim SETDimtoDim As String
        Dim SETColorbyLayer As String
        Dim SETBindLayBlock As String
        Dim SETCheck0Layer As String
        Dim SETRevCloudControl As String
        Dim SETPC3Filename As String
        Private support_open As Boolean
        Private settings_read_for_mult As Boolean
        Public Project_dir As String
        Private SUB_FOLDER As String
        Private SUB_SUBFOLDER As String
        Private INTERNAL_SUBMISSIONDir As String
        Private FINAL_SUBMISSIONDir As String
        Private SUBMISSION_FOLDER_DATE As String
        Private submission_folder_entry As Boolean
        Private internal_pdf_name As String
        Private publish_pdf_internal As Boolean
        Private submission_directory_transfer As String
        ''' <summary>
        ''' Shared tag strings, so every instance and every caller sees the same values without
        ''' creating a Cad_Assistor.
        ''' </summary>
        Public Shared SUB_FOLDER_tag As String = "SUB_FOLDER1"
        Public Shared SUB_SUBFOLDER_tag As String = "SUB_FOLDER2"
        Public Shared submission_folder_name_tag As String = "SUB_FOLDERNAME"

        '*****************Constants****************

        Friend Shared m_Tendon_works As PaletteSet = Nothing
        ''' <summary>
        ''' Shared palette sets that outlive any single document. docBeginDocClose disposes the
        ''' first one.
        ''' </summary>
        Friend Shared m_Profile_Interpolation As PaletteSet = Nothing

        ''' <summary>
        ''' Called by AutoCAD when the assembly loads. The common-library values are set first so
        ''' that later code can use them in messages, and the resolve handler is registered before
        ''' anything touches the JSON library. Any exception shows a message and skips the remaining
        ''' steps: if loadtoolbars throws, no update check runs.
        ''' </summary>
        Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
            Try


                CA_Common_Functions.current_version = current_version
                CA_Common_Functions.CADAssist_name = CADAssist_name
                CA_Common_Functions.Company_name = Company_name
                AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf docopened
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveNewtonsoftJson
                loadtoolbars()
                update_Program_occasionally()
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End Try
        End Sub
        ''' <summary>
        ''' Handles every assembly request whose name starts with "Newtonsoft.Json", whatever
        ''' version it asks for. Returning Nothing leaves the request unresolved, so the runtime
        ''' raises its normal load error.
        ''' </summary>
        Private Function ResolveNewtonsoftJson(sender As Object, args As ResolveEventArgs) As Assembly
            If args.Name.StartsWith("Newtonsoft.Json") Then
                If File.Exists(Newtonsoft_Path) Then
                    Return Assembly.LoadFrom(Newtonsoft_Path)
                End If
            End If
            Return Nothing
        End Function
        Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
            ' at this moment there is no need to put anything here to terminate any Dll.
        End Sub

        ''' <summary>
        ''' Disposes the tendon palette only when a single document remains open, so the palette
        ''' survives while other drawings still use it.
        ''' </summary>
        Sub docBeginDocClose()
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count = 1 Then
                If m_Tendon_works IsNot Nothing Then
                    m_Tendon_works.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Manual update check. auto_check is False, so an up-to-date result is reported to the
        ''' user, and network or parsing errors from Load_JSON_from_Net appear in a message box.
        ''' </summary>
        <CommandMethod("CAUPDATE")>
        Public Sub UPDATE_Program()
            Dim auto_check As Boolean = False
            Try
                Check_for_Version_Online(auto_check)
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            End Try
        End Sub

        ''' <summary>
        ''' Automatic check run at startup. It has no Try block of its own, so its exceptions reach
        ''' the handler in Initialize.
        ''' </summary>
        Public Sub update_Program_occasionally()
            Dim auto_check As Boolean = True
            Dim last_update_check As DateTime
            ' An unset DateTime setting equals Nothing (DateTime.MinValue). On the first run,
            ' today's date is stored before the check so that a failing check still sets the
            ' baseline.
            If My.Settings.Updatecheck = Nothing Then
                My.Settings.Updatecheck = Today
                My.Settings.Save()
                Check_for_Version_Online(auto_check)
            Else
                last_update_check = My.Settings.Updatecheck
                ' DateDiff gives the number of days between today and the stored date. A check 12
                ' days ago gives -12, whose absolute value 12 exceeds 10, so the check runs; 10
                ' days does not.
                Dim difference As Long = DateDiff(DateInterval.Day, Today, last_update_check)
                If Math.Abs(difference) > 10 Then
                    Check_for_Version_Online(auto_check)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Looks up this program in the downloaded list. If the online version is newer, it offers
        ''' to start the update manager; otherwise it reports the result when run manually and
        ''' records today as the last check. The date is saved only in the up-to-date branch, so a
        ''' declined update is offered again at the next startup. Entries whose version text fails
        ''' to parse are skipped silently.
        ''' </summary>
        Public Sub Check_for_Version_Online(auto_check As Boolean)
            Dim appname As String = CADAssist_name
            Dim CA_Version = My.Application.Info.Version
            Dim latestAppVersion As System.Version
            Dim Appslist As List(Of AppDefinition) = Load_JSON_from_Net()

            For Each Appfromlist In Appslist
                If Appfromlist.Name = appname Then
                    If System.Version.TryParse(Appfromlist.Version, latestAppVersion) Then
                        ' System.Version compares component by component, so an online "2.1.0" is
                        ' newer than a local 2.0.9.0.
                        If latestAppVersion > CA_Version Then
                            Dim msg As MsgBoxResult = MsgBox("A New version " & Appfromlist.Version & " of " & appname & " is available. " & vbCrLf & "Do you want to update your Program?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, appname)
                            If msg = MsgBoxResult.Yes Then
                                MsgBox("Kindly close all the windows/programs before updating via zalmeRo Application Manager.", MsgBoxStyle.Information, appname)
                                Dim psi As New ProcessStartInfo
                                Dim proc As Process

                                With psi
                                    .UseShellExecute = True
                                    .FileName = zalmeRo_Application_Manager
                                    .WindowStyle = ProcessWindowStyle.Normal
                                    ' The "runas" verb asks Windows for elevation. Verbs are
                                    ' honoured only when UseShellExecute is True.
                                    .Verb = "runas"

                                End With
                                proc = Process.Start(psi)
                            End If
                        Else
                            If auto_check = False Then
                                MsgBox(appname & "'s Current Version is: " & current_version_string & " and is up-to-date.", MsgBoxStyle.Information, appname)
                            End If
                            My.Settings.Updatecheck = Today
                            My.Settings.Save()
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Downloads the JSON text from the URL in user settings and deserializes it into a list.
        ''' Waiting with GetAwaiter().GetResult() blocks the calling thread and rethrows the
        ''' original exception instead of an AggregateException. Network and parse errors go to the
        ''' caller.
        ''' </summary>
        Public Function Load_JSON_from_Net() As List(Of AppDefinition)

            Using client As New HttpClient()
                ' Fetch raw JSON synchronously
                Dim json As String = client.GetStringAsync(My.Settings.AppsJsonUrl).GetAwaiter().GetResult()
                Dim appsList As List(Of AppDefinition) =
                    JsonConvert.DeserializeObject(Of List(Of AppDefinition))(json)
                ' Deserializing the JSON text "null" or empty input gives Nothing. The empty list
                ' lets callers loop without a null check.
                If appsList Is Nothing Then
                    ' Return empty list if deserialization failed
                    Return New List(Of AppDefinition)()
                End If
                Return appsList
            End Using
        End Function

        ''' <summary>
        ''' The Unix epoch as a UTC value, rebuilt on each access. FromUnix and ToUnix count seconds
        ''' from it.
        ''' </summary>
        Public ReadOnly Property Epoch() As DateTime
            Get
                Dim dt As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
                Return dt
            End Get
        End Property
        ''' <summary>
        ''' Example: 86400 seconds gives 2 January 1970 00:00 UTC. When local is True, the result is
        ''' converted to the machine's time zone.
        ''' </summary>
        Public Function FromUnix(ByVal seconds As Integer, ByVal local As Boolean) As DateTime
            Dim dt As DateTime = Epoch.AddSeconds(CDbl(seconds))
            If local Then
                dt = dt.ToLocalTime()
            End If
            Return dt
        End Function
        ''' <summary>
        ''' Local values are converted to UTC first. Utc and Unspecified values are used as they
        ''' stand, and the seconds are rounded to an Integer by CInt.
        ''' </summary>
        Public Function ToUnix(ByVal dt As DateTime) As Integer
            If dt.Kind = DateTimeKind.Local Then
                dt = dt.ToUniversalTime()
            End If
            Return CInt((dt - Epoch).TotalSeconds)
        End Function

        ''' <summary>
        ''' Returns the feature's expiry as Unix seconds, or 0 when the info query fails or no
        ''' matching expiry appears. With no As clause, the return type is Object, so callers
        ''' convert it with CInt.
        ''' </summary>
        Public Function license_time_left(ByVal fid As Integer)
            Dim feature As Aladdin.HASP.HaspFeature = Aladdin.HASP.HaspFeature.FromFeature(fid)
            Dim vendor_code As String = "YOUR_HASP_VENDOR_CODE"
            Dim hasplogin As Aladdin.HASP.Hasp = New Aladdin.HASP.Hasp(feature)
            Dim status As Aladdin.HASP.HaspStatus = hasplogin.Login(vendor_code)
            Dim scope_xml As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?><haspscope/>"
            Dim format_xml As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?><haspformat root=""hasp_info"">" +
    "    <feature>" +
    "        <attribute name=""id"" />" +
    "        <element name=""license"" />" +
    "        <hasp>" +
    "          <attribute name=""id"" />" +
    "          <attribute name=""type"" />" +
    "        </hasp>" +
    "    </feature>" +
    "</haspformat>"

            Dim info As String = Nothing
            ' Asks for information on every key and feature in the given format. The XML text is
            ' returned through info.
            status = Aladdin.HASP.Hasp.GetInfo(scope_xml, format_xml, vendor_code, info)
            Dim Found As String = ""
            Dim license_time As Double = 0
            ' A status other than OK leaves license_time at 0, which the summary routines treat as
            ' "nothing to report".
            If status <> Aladdin.HASP.HaspStatus.StatusOk Then
            Else
                Dim info_reader As New System.IO.StringReader(info)
                Dim info_doc As New System.Xml.XmlDocument()
                info_doc.Load(info_reader)
                Dim node_reader As New System.Xml.XmlNodeReader(info_doc)
                While node_reader.Read()
                    Select Case node_reader.NodeType
                        Case System.Xml.XmlNodeType.Element
                            If node_reader.Name = "feature" Then
                                ' The first attribute of a feature element is its id. The id text
                                ' is compared with the Integer fid through VB's implicit
                                ' conversion.
                                Dim feature_id As String = node_reader(0)
                                ' Found moves from "" to "Found" on a matching feature, then to
                                ' "Done" once an exp_date has been read. A later matching feature
                                ' sets it back to "Found", so the last expiry read is the one
                                ' returned.
                                If feature_id = fid And Found <> "Found" Then
                                    Found = "Found"
                                End If
                            End If
                            ' Only an exp_date after a matching feature is taken. Expiry elements
                            ' of other features are ignored.
                            If node_reader.Name = "exp_date" And Found = "Found" Then
                                license_time = Convert.ToDouble(node_reader.ReadString())
                                Found = "Done"
                            End If
                    End Select
                End While
            End If
            Return license_time
        End Function
        ''' <summary>
        ''' Startup licence warning. With 10 days left it warns; with 20 days left it stays silent;
        ''' at 0 or fewer days it reports expiry. A licence time of 0 shows nothing.
        ''' </summary>
        Public Sub license_summary()
            Dim DaysLeft As Long
            Dim ExpiryDate As DateTime
            Dim TodaysDate As DateTime = System.DateTime.Now
            Dim license_time As Integer

            ' A result larger than the Integer range makes CInt throw, which Initialize then
            ' catches.
            license_time = CInt(license_time_left(fid_default))
            If license_time = 0 Then
            Else
                ExpiryDate = FromUnix(license_time, True)
                DaysLeft = DateDiff(DateInterval.Day, TodaysDate, ExpiryDate)
                ' DateDiff counts calendar-day boundaries from now to the expiry date, so an
                ' expiry later today gives 0 and is reported as expired.
                If DaysLeft > 0 Then
                    If DaysLeft < 16 Then
                        MsgBox("Your license of """ & CA_Common_Functions.CADAssist_name & """ is about to expire in " & DaysLeft & " day(s). Please contact your Vendor.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
                    End If
                Else
                    MsgBox("Your license of """ & CA_Common_Functions.CADAssist_name & """ has expired. Please contact your Vendor.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same lookup as license_summary, but it always shows a message when a licence time
        ''' exists. For example, 20 days gives a plain notice and 15 days gives the warning.
        ''' </summary>
        Public Sub license_summary2()
            Dim DaysLeft As Long
            Dim ExpiryDate As DateTime
            Dim TodaysDate As DateTime = System.DateTime.Now
            Dim license_time As Integer

            license_time = CInt(license_time_left(fid_default))
            If license_time = 0 Then
            Else
                ExpiryDate = FromUnix(license_time, True)
                DaysLeft = DateDiff(DateInterval.Day, TodaysDate, ExpiryDate)
                If DaysLeft > 0 Then
                    If DaysLeft > 15 Then
                        MsgBox("Your license of """ & CA_Common_Functions.CADAssist_name & """ expires in " & DaysLeft & " day(s).", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
                    Else
                        MsgBox("Your license of """ & CA_Common_Functions.CADAssist_name & """ is about to expire in " & DaysLeft & " day(s). Please contact your Vendor.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
                    End If
                Else
                    MsgBox("Your license of """ & CA_Common_Functions.CADAssist_name & """ has expired. Please contact your Vendor.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Shows the licence summary before loading the menu, so the licence message appears first
        ''' at startup.
        ''' </summary>
        Public Sub loadtoolbars()
            license_summary()

            Dim filename As String
            Dim ret As String

            ' Any language value other than "English" selects the French menu file. Installed_Path
            ' is joined without a separator, so it must end with a backslash.
            If My.Settings.Language = "English" Then
                filename = My.Settings.Installed_Path & "Library\Language Support\" & CA_Common_Functions.CADAssist_name & "-English.cuix"
            Else
                filename = My.Settings.Installed_Path & "Library\Language Support\" & CA_Common_Functions.CADAssist_name & "-French.cuix"
            End If
            If My.Computer.FileSystem.FileExists(filename) = False Then
                MsgBox(CA_Common_Functions.CADAssist_name & " Database has been corrupted. Default files are missing. Please re-install the program.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, CA_Common_Functions.CADAssist_name)
            Else
                ' LoadPartialMenu is given the full path of the .cuix file.
                ret = Autodesk.AutoCAD.ApplicationServices.Application.LoadPartialMenu(filename)
            End If
        End Sub
        ''' <summary>
        ''' Treats a successful DNS lookup of a public host name as being online. Any exception,
        ''' such as no network, returns False.
        ''' </summary>
        Private Function IsOnline() As Boolean
            Try
                Dim objIPHE As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry("www.google.com")
                IsOnline = True
            Catch ex As System.Exception
                IsOnline = False
            End Try
        End Function
        ''' <summary>
        ''' When online, it mails the licence and machine details and increments a send counter kept
        ''' in settings. When offline, it sets verify to "Error" and tells the user a connection is
        ''' needed. Errors while building or sending the mail are swallowed, and in that case the
        ''' counter is not changed.
        ''' </summary>
        Public Sub sendmail()
            ' IsOnline's Boolean is stored as the text "True" or "False", and the If statement
            ' converts it back.
            Dim send_or_not As String = IsOnline()
            Dim username1 As String = ""

            If send_or_not Then

                If TypeOf My.User.CurrentPrincipal Is
                   System.Security.Principal.WindowsPrincipal Then

                    Dim parts() As String = Split(My.User.Name, "\")
                    Dim username As String = parts(1)
                    username1 = username
                End If

                Dim hostName As String
                Dim Ip_add As String
                hostName = System.Net.Dns.GetHostName()
                ' Takes the first address the host resolves to, which can be IPv4 or IPv6
                ' depending on the order returned.
                Ip_add = System.Net.Dns.GetHostEntry(hostName).AddressList(0).ToString

                Try
                    Dim smtpServer As New SmtpClient()
                    Dim mail As New MailMessage()

                    smtpServer.UseDefaultCredentials = False
                    smtpServer.Credentials = New Net.NetworkCredential("license.sender@vendor.example", "YOUR_SMTP_PASSWORD")
                    smtpServer.Port = 587
                    smtpServer.EnableSsl = True
                    smtpServer.Host = "smtp.gmail.com"

                    mail = New MailMessage()
                    mail.From = New MailAddress("license.sender@vendor.example")
                    mail.To.Add("license.desk@vendor.example")

                    mail.Subject = License_period & CA_Common_Functions.CADAssist_name & "-Login " & Company_name
                    mail.IsBodyHtml = False
                    mail.Body = "Company Name is: " & Company_name & vbCrLf & "Time of Dongle is:" & key_time & vbCrLf & "System Time is:" & DateTime.Now & vbCrLf & "Key Id is:" & key_id & vbCrLf & "License Period is:" & License_period & vbCrLf & "MAC Address is:" & getMacAddress() & vbCrLf & "Processor/CPU ID is:" & getCPU_ID() & vbCrLf & "Operating System Version is:" & OSversion() & vbCrLf & "User Name is:" & username1 & vbCrLf & "Host Name  is:" & hostName & vbCrLf & "IP address is:" & Ip_add
                    smtpServer.Send(mail)
                    MsgBox("Mail Sent")
                    ' The counter wraps: at 10000 it is reset to 0 and then incremented, so the
                    ' next stored value is 1.
                    If My.Settings.Count = 10000 Then
                        My.Settings.Count = 0
                    End If
                    My.Settings.Count = My.Settings.Count + 1

                    My.Settings.Save()

                Catch ex As System.Exception
                End Try
            Else
                verify = "Error"
                MsgBox("Internet Connection is required to run this Software.", MsgBoxStyle.Critical, "Internet Connection not Found.")

            End If
        End Sub

        ''' <summary>
        ''' Returns the MAC address of the first adapter with IPEnabled set to True, or an empty
        ''' string if there is none. Later adapters are skipped once one is found.
        ''' </summary>
        Public Function getMacAddress() As String
            Dim sMacAddress As String = String.Empty
            Dim mc As New ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc

                If sMacAddress = String.Empty And CBool(mo.Properties("IPEnabled").Value) Then
                    sMacAddress = mo.Properties("MacAddress").Value.ToString()
                End If
            Next

            Return sMacAddress
        End Function

        ''' <summary>
        ''' Returns the ProcessorId of the first processor instance WMI lists.
        ''' </summary>
        Public Function getCPU_ID() As String
            Dim sProcessorId As String = String.Empty
            Dim mc As New ManagementClass("Win32_Processor")
            Dim moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc

                If sProcessorId = String.Empty Then
                    sProcessorId = mo.Properties("ProcessorId").Value.ToString()
                End If
            Next

            Return sProcessorId
        End Function

        Public Function OSversion() As String
            Dim operatingsystemversion As String = String.Empty
            operatingsystemversion = My.Computer.Info.OSVersion
            Return operatingsystemversion
        End Function

    End Class
End Namespace
