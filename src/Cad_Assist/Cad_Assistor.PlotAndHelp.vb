' Registers AutoCAD commands that plot presentation drawings to PDF, either the active drawing or
' a batch of chosen files, plus commands for license registration, the About box and the user
' manual. Both plotting commands run a license check first and stop if license_found is False.
' They then call Every_click_start and branch on main_action. Only "Presentation Dwg" and "LASTREV
' Dwg" drawings get their title block filled and are sent to
' Presentation_Dwg_Tasks.plot_pdf_final. The batch task opens each file through the COM AcadApp
' object, plots it, then closes it.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Ribbon
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports AcadCoreDocument = Autodesk.AutoCAD.ApplicationServices.Document
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports AutoCAD
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Publishing
Imports Autodesk.AutoCAD.Windows
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Forms
Imports Hasp
Imports System.Environment
Imports System.Diagnostics
Imports CA_Common_Lib = CAD_Assist_Common_Library.CA_Common_Functions
Imports System.Net.Http
Imports System.Windows.Forms.Design
Imports System.Timers
Imports System.Management
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Principal
Imports System.IO.Compression
Imports netDxf
Imports netDxf.Tables
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.PlottingServices.PlotProgressStatus
Imports Autodesk.AutoCAD.Internal

Namespace Cad_Assist

Partial Public Class Cad_Assistor
    Implements IExtensionApplication



    <CommandMethod("CAPlotPDF")>
    Public Sub plot_pdf_2021()
        LICENSE_default_feature_check()
        If license_found = False Then
            Exit Sub
        End If
        plot_pdf_task()
    End Sub

    ''' <summary>
    ''' "Default Dwg" gets the critical message, and any main_action other than the two presentation
    ''' kinds ends the command without a message.
    ''' </summary>
    Public Sub plot_pdf_task()
        Every_click_start()

        If main_action = "Default Dwg" Then
            MsgBox(criticalmsg, MsgBoxStyle.Critical, CA_Common_Lib.CADAssist_name)
            Exit Sub
        Else
            If main_action = "Presentation Dwg" Or main_action = "LASTREV Dwg" Then
                recording = "False"
                Fill_in_title_block()
                Presentation_Dwg_Tasks.plot_pdf_final(internal_pdf_name, filled_dwg)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Session flag runs the command in application context, which lets it open and close other
    ''' documents while it runs.
    ''' </summary>
    <CommandMethod("CAPlotPDFMult", CommandFlags.Session)>
    Public Sub plot_pdf_mult()
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Exit Sub
        End If
        plot_pdf_mult_task()
    End Sub

    Public Sub plot_pdf_mult_task()
        ' Slot 0 holds the file count and the paths start at slot 1. For example, picking three
        ' files fills slots 1 to 3 and leaves n at 4, so slot 0 becomes "3".
        Dim dwg_list(1000) As String
        Dim errno As Integer

        recording = "False"
        mult_recording = "True"
        ' The batch flag is saved to settings as well as held in memory, and is cleared again once
        ' all drawings are processed or the selection is cancelled.
        My.Settings.Mult_Record_Process = True
        My.Settings.Save()
        support_open = False

        Dim openFileBox As New System.Windows.Forms.OpenFileDialog
        With openFileBox
            .Filter = "Presentation Dwg(*.dwg)|*.dwg"
            .Title = "Select Multiple Presentation Dwg Files for Plotting: "
            .FileName = "*.dwg"
            .FilterIndex = 1
            .Multiselect = True
        End With

        Dim n As Integer = 1
        Dim fname As String
        If openFileBox.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            For Each fname In openFileBox.FileNames
                dwg_list(n) = fname
                n = n + 1
            Next fname
        Else
            mult_recording = "False"
            My.Settings.Mult_Record_Process = False
            My.Settings.Save()
            Exit Sub
        End If
        ' The count is stored as text in the String array and converted back to Integer as the
        ' upper bound of the loop below.
        dwg_list(0) = n - 1

        Dim saveCurrentDrawing As Boolean
        ' Always True here, so every opened drawing is closed again: saved after a plot attempt,
        ' discarded after a rejection.
        saveCurrentDrawing = True
        Try
            ' Attaches to a running AutoCAD instance and starts a new one only if none can be
            ' found.
            AcadApp = GetObject(, "autocad.Application")
        Catch
            Try
                AcadApp = CreateObject("autocad.Application")
            Catch ex As Autodesk.AutoCAD.Runtime.[Exception]
                MsgBox(ex.Message, vbExclamation, CA_Common_Lib.CADAssist_name)
                Exit Sub
            End Try
        End Try

        ' count_plot counts drawings whose fill succeeded; count_selection is never assigned.
        Dim count_selection, count_plot As Integer
        count_plot = 0

        For n = 1 To dwg_list(0)
            errno = 0
            Dim objectInfo As New FileInfo(dwg_list(n))
            Dim isFileExisting As Boolean = objectInfo.Exists
            Dim isReadOnly As Boolean
            If isFileExisting = True Then
                isReadOnly = objectInfo.IsReadOnly()
                If isReadOnly = True Then
                    MsgBox(dwg_list(n) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, CA_Common_Lib.CADAssist_name)

                End If
            End If


            If isReadOnly = False Then
                Dim adocs As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                Dim cur_dwg_path As String = dwg_list(n)
                ' An already-open drawing is skipped. The match uses its full path, compared as an
                ' exact, case-sensitive string with the selected file name.
                For Each d As Document In adocs
                    Dim dwg_name As String = Path.GetFullPath(d.Name)
                    If dwg_name = cur_dwg_path Then
                        isReadOnly = True
                        MsgBox(dwg_list(n) & " is either Open or Read only. Moving to Next Dwg.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, CA_Common_Lib.CADAssist_name)

                    End If

                Next

            End If
            If isReadOnly = False Then
                Try
                    AcadDoc = AcadApp.Documents.Open(dwg_list(n))
                Catch ex As System.Exception
                    MsgBox(ex.Message, vbExclamation, CA_Common_Lib.CADAssist_name)
                    ' A drawing that fails to open is skipped like a read-only one.
                    Continue For
                End Try
                ' Rerun for each newly opened drawing so that main_action is evaluated again for
                ' that file.
                Every_click_start()
                If main_action <> "Presentation Dwg" And main_action <> "LASTREV Dwg" Then
                    MsgBox(dwg_list(n) & " is not a Presentation Dwg." & vbLf &
                            "Please select proper dwgs." & vbLf &
                            "Moving to Next Dwg.",
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, CA_Common_Lib.CADAssist_name)

                    errno = 1
                End If
                If errno = 0 Then
                    recording = "False"

                    If errno = 0 Then
                        ' Reset before each drawing so an earlier success is not counted again if
                        ' this fill leaves the flag alone.
                        filled_dwg = False
                        Fill_in_title_block()
                        Presentation_Dwg_Tasks.plot_pdf_final(internal_pdf_name, filled_dwg)
                        If filled_dwg = True Then
                            count_plot = count_plot + 1
                        End If
                        If saveCurrentDrawing Then
                            ' Closing with True saves the drawing, so the filled title block is
                            ' kept in the file.
                            AcadDoc.Close(True)
                        End If
                    End If
                End If

                If errno = 1 Then
                    If saveCurrentDrawing Then
                        ' Drawings that are not presentation drawings are closed without saving,
                        ' which leaves them unchanged on disk.
                        AcadDoc.Close(False)
                    End If


                End If
            End If
        Next


        ' Both batch flags are cleared once the loop finishes, matching the cleanup on a cancelled
        ' selection.
        mult_recording = "False"
        If count_plot = 0 Then
            MsgBox("No Drawings has been Plotted. Please check.", MsgBoxStyle.Information, CA_Common_Lib.CADAssist_name)
        Else
            MsgBox("Successfully plotted " & count_plot & " number of Dwgs.", MsgBoxStyle.Information, CA_Common_Lib.CADAssist_name)
        End If
        My.Settings.Mult_Record_Process = False
        My.Settings.Save()

    End Sub
    <CommandMethod("CAUNREGLICENSE")> Public Sub UNREGISTER_license()
        LICENSE_Release_feature_check()
    End Sub

    <CommandMethod("CAREGLICENSE")> Public Sub REGISTER_license()
        ' Shows the license summary right after registering so the user sees the result.
        LICENSE_register_featue_check()
        license_summary2()

    End Sub

    <CommandMethod("CAAbout")> Public Sub SHOWabout()
        Using dialog As New CAD_Assist_Common_Library.AboutBox
            ' The About box gets the default feature id and version string before it is shown
            ' modally.
            dialog.fid_def_pass = fid_default
            dialog.version = current_version_string
            dialog.ShowDialog
        End Using
    End Sub
    <CommandMethod("CAHelp")> Public Shared Sub HELP_file()
        ' Installed_Path is joined without a separator, so the setting must end in a backslash.
        ' For example, "…\CA\" yields "…\CA\Manual\User Manual.pdf".
        Dim manual_path As String = My.Settings.Installed_Path & "Manual\User Manual.pdf"
        If My.Computer.FileSystem.FileExists(manual_path) = True Then
            Try
                ' Starting the PDF path opens it with the viewer Windows associates with .pdf
                ' files; any failure shows a generic error message.
                System.Diagnostics.Process.Start(manual_path)
            Catch ex As System.Exception
                MsgBox("Some error occurred while opening the User Manual. Please contact your administrator.", MsgBoxStyle.Critical, CA_Common_Lib.CADAssist_name)
            End Try

        Else
            MsgBox("User Manual is not available. Please Check the program folder.", MsgBoxStyle.Critical, "User Manual not found")

        End If
    End Sub


End Class

End Namespace
