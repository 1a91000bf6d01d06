' Implements the drawing recording commands. CARecord checks the licence, waits for confirmation
' from a PlotPDF dialog and accepts only drawings classed as presentation drawings. It then sets
' the recording and plot flags, stops if attached xrefs are read-only or outside the project, and
' hands over to Fill_in_title_block. CARecordCustom checks the advanced licence and opens an xref
' selection dialog. SetAttributeValue copies one spreadsheet row into the paper-space title block
' attributes, then replaces signature attributes with bound signature drawings in a fixed order:
' fill, collect, erase, purge, insert, purge.
Imports System.IO.Path
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CAD_Assist_Common_Library
Imports Autodesk.AutoCAD.ApplicationServices
Imports Newtonsoft.Json
Imports System.IO
Imports System.Linq.Expressions
Imports System.Web.UI
Imports NCalc2
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Colors
Imports System.Xml.XPath
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO.Directory
Imports Autodesk.AutoCAD.Windows


Namespace Cad_Assist
Partial Public Class Cad_Assistor
    Implements IExtensionApplication

    ''' <summary>
    ''' Takes attribute tags from row 1 of the worksheet, starting in column B, and values from row
    ''' SNo beneath them. A title block is any paper-space block reference whose name, padded or cut
    ''' by LSet to cartdigit characters, equals CARTname. For example, with cartdigit 5, a block
    ''' named ABCDE_A3 is compared as ABCDE.
    ''' </summary>
    Public Sub SetAttributeValue()
        Dim attname(100) As String
        Dim attvalue(100) As String
        Dim headerno As Integer
        headerno = 1

        Dim oblock As AutoCAD.AcadBlockReference
        Dim varParameters As Object
        Dim str As String

        ' When job_support_found is False the first worksheet is read, otherwise the sheet at
        ' job_support_tab. Both branches stop at the first empty header cell, so a gap in row 1
        ' hides every column after it.
        If job_support_found = False Then
            Dim celvalue As String
            celvalue = oXl.Sheets(1).Cells(1, headerno + 1).Value
            Do Until celvalue = ""
                attname(headerno) = celvalue
                attvalue(headerno) = oXl.Sheets(1).Cells(SNo, headerno + 1).Value
                headerno = headerno + 1
                celvalue = oXl.Sheets(1).Cells(1, headerno + 1).Value
            Loop
        Else
            Dim celvalue As String
            celvalue = oXl.Sheets(job_support_tab).Cells(1, headerno + 1).Value
            Do Until celvalue = ""
                attname(headerno) = celvalue
                attvalue(headerno) = oXl.Sheets(job_support_tab).Cells(SNo, headerno + 1).Value
                headerno = headerno + 1
                celvalue = oXl.Sheets(job_support_tab).Cells(1, headerno + 1).Value
            Loop
        End If

        Dim lastattno As Integer
        ' For example, with headers in columns B to D the loop ends with headerno = 4, so lastattno
        ' = 3.
        lastattno = headerno - 1
        Dim oAtt As AutoCAD.AcadAttributeReference
        Dim dwgblockname As String
        Dim attindex As Integer
        Dim attno As Integer
        Dim workspacelayout As Object

        ' Skipping the Model layout keeps every pass of this method on paper-space blocks only.
        For Each workspacelayout In AcadDoc.Layouts
            If workspacelayout.Name <> "Model" Then
                Dim objBlock As AutoCAD.AcadEntity
                For Each objBlock In workspacelayout.Block
                    If TypeOf objBlock Is AutoCAD.AcadBlockReference Then
                        oblock = objBlock
                        dwgblockname = LSet(oblock.Name, cartdigit)

                        If dwgblockname = CARTname Then
                            varParameters = oblock.GetAttributes()
                            For attindex = LBound(varParameters) To UBound(varParameters)
                                oAtt = varParameters(attindex)
                                str = oAtt.TagString
                                ' Each tag is checked against every header. An empty value cell
                                ' comes back as Nothing and is written as an empty string, which
                                ' clears the attribute.
                                For attno = 1 To lastattno
                                    If str = attname(attno) Then
                                        If attvalue(attno) = Nothing Then
                                            oAtt.TextString = ""
                                        Else
                                            oAtt.TextString = attvalue(attno)
                                        End If

                                    End If
                                Next
                                ' REVISION is written after the header loop, so SETWorkRev wins
                                ' even if the sheet also has a REVISION column.
                                If oAtt.TagString = "REVISION" Then
                                    oAtt.TextString = SETWorkRev
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        '***********search for Existing signatures
        Dim signnames(100) As String
        ' Second pass: collects every title block tag that begins with SETAttSign. The insert pass
        ' renames each bound signature block to exactly such a tag, so these tags also name the
        ' signature blocks left by an earlier run.
        Dim existingsigncount As Integer
        existingsigncount = 0

        For Each workspacelayout In AcadDoc.Layouts
            If workspacelayout.Name <> "Model" Then
                Dim oEnt As AutoCAD.AcadEntity
                For Each oEnt In workspacelayout.Block
                    If TypeOf oEnt Is AutoCAD.AcadBlockReference Then
                        oblock = oEnt
                        dwgblockname = LSet(oblock.Name, cartdigit)
                        If dwgblockname = CARTname Then

                            varParameters = oblock.GetAttributes()
                            For attindex = LBound(varParameters) To UBound(varParameters)
                                oAtt = varParameters(attindex)
                                str = oAtt.TagString
                                If LSet(str, Len(SETAttSign)) = SETAttSign Then
                                    ' The array starts with 101 slots and grows one slot at a time
                                    ' only after those are used.
                                    If existingsigncount > UBound(signnames) Then ReDim Preserve signnames(existingsigncount)
                                    signnames(existingsigncount) = oAtt.TagString
                                    existingsigncount = existingsigncount + 1
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        Dim lastsignindex As Integer
        lastsignindex = existingsigncount - 1

        Dim signindex As Integer

        '****************Erase existing Signatures
        For signindex = 0 To lastsignindex
            For Each workspacelayout In AcadDoc.Layouts
                If workspacelayout.Name <> "Model" Then
                    Dim objBlock As AutoCAD.AcadEntity
                    For Each objBlock In workspacelayout.Block
                        If TypeOf objBlock Is AutoCAD.AcadBlockReference Then
                            oblock = objBlock

                            dwgblockname = oblock.Name
                            If dwgblockname = signnames(signindex) Then
                                Try
                                    oblock.Delete()
                                Catch
                                    MsgBox("Unable to delete the Sign block" & dwgblockname, vbCritical, CA_Common_Functions.CADAssist_name)
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
        Next

        ' Purging after the deletes removes the now-unreferenced signature definitions, freeing
        ' their names for the renames in the insert pass.
        AcadDoc.PurgeAll()


        For Each workspacelayout In AcadDoc.Layouts
            If workspacelayout.Name <> "Model" Then
                Dim objBlock As AutoCAD.AcadEntity
                For Each objBlock In workspacelayout.Block
                    If TypeOf objBlock Is AutoCAD.AcadBlockReference Then
                        oblock = objBlock
                        dwgblockname = LSet(oblock.Name, cartdigit)

                        If dwgblockname = CARTname Then
                            varParameters = oblock.GetAttributes()

                            For attindex = LBound(varParameters) To UBound(varParameters)
                                oAtt = varParameters(attindex)
                                str = oAtt.TagString

                                ' Third pass: a signature attribute with non-empty text names a
                                ' drawing in the SIGNATURES folder under supportfilepath. For
                                ' example, text ABC gives supportfilepath\SIGNATURES\ABC.dwg.
                                If LSet(str, Len(SETAttSign)) = SETAttSign And oAtt.TextString <> "" Then
                                    Dim docfileName As String
                                    docfileName = supportfilepath & "\SIGNATURES\" & oAtt.TextString & ".dwg"

                                    ' Paper space is made active because the signature is attached
                                    ' to the PaperSpace collection at the attribute's insertion
                                    ' point.
                                    AcadDoc.ActiveSpace = AutoCAD.AcActiveSpace.acPaperSpace

                                    Dim signatureinsert As AutoCAD.AcadExternalReference
                                    Dim filetoattach_Exists As Integer
                                    filetoattach_Exists = 0

                                    If My.Computer.FileSystem.FileExists(docfileName) = False Then
                                        MsgBox("Signature for " & oAtt.TagString & " : " & oAtt.TextString & " not available. Please check.", vbCritical, CA_Common_Functions.CADAssist_name)
                                    Else
                                        Try
                                            ' The file is attached at unit scale with no rotation,
                                            ' bound into the drawing, and its definition renamed
                                            ' to the attribute tag so the erase pass of the next
                                            ' run can find it.
                                            signatureinsert = AcadDoc.PaperSpace.AttachExternalReference(docfileName, str, oAtt.InsertionPoint, 1, 1, 1, 0, False)
                                            filetoattach_Exists = 1
                                            If filetoattach_Exists = 1 Then
                                                AcadDoc.Blocks.Item(signatureinsert.Name).Bind(False)
                                                AcadDoc.Blocks.Item(signatureinsert.Name).Name = str
                                            End If
                                        Catch
                                            MsgBox("Unable to attach Signature for " & oAtt.TagString & " : " & oAtt.TextString, vbInformation, CA_Common_Functions.CADAssist_name)
                                        End Try
                                    End If

                                    ' The text is cleared whether the file was missing, the attach
                                    ' failed or it succeeded, so the file name is not left as text
                                    ' on the sheet.
                                    oAtt.TextString = ""

                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        ' A final purge removes any block definitions left unreferenced after the inserts.
        AcadDoc.PurgeAll()

    End Sub

    ''' <summary>
    ''' CommandFlags.Session runs the command in application context rather than a single
    ''' document's. The wait cursor is reset here only on the unlicensed exit; otherwise
    ''' record_dwg_task resets it.
    ''' </summary>
    <CommandMethod("CARecord", CommandFlags.Session)>
    Public Sub RECORD_dwg()

        Cursor.Current = Cursors.WaitCursor

        LICENSE_default_feature_check()

        If license_found = False Then
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        record_dwg_task()
    End Sub

    ''' <summary>
    ''' Every early exit below resets the cursor that RECORD_dwg set, as does the normal end.
    ''' </summary>
    Public Sub record_dwg_task()
        Dim dlg As New PlotPDF
        If dlg.ShowDialog() <> Forms.DialogResult.OK Then
            dlg.Dispose()
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        dlg.Dispose()
        ' main_action is tested only after Every_click_start has run.
        Every_click_start()

        ' Only a Presentation Dwg continues. A Default Dwg gets criticalmsg, and any other value
        ' gets a generic refusal.
        If main_action = "Default Dwg" Then
            Cursor.Current = Cursors.Default
            MsgBox(criticalmsg, vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        ElseIf main_action <> "Presentation Dwg" Then

            MsgBox(" This Function is not supported for this dwg file. Select a proper drawing.", vbCritical, CA_Common_Functions.CADAssist_name)
            Cursor.Current = Cursors.Default
            Exit Sub
        End If


        ' recording and plot_or_not are set before the xref checks and are left set if those
        ' checks abort.
        recording = "True"
        plot_or_not = True
        check_if_Xref_readonly()
        If readonly_MainDwg = "Yes" Then
            Cursor.Current = Cursors.Default
            MsgBox("Attached XRefs in Dwg to be recorded are either open or ""Read-Only"". Please Check. Aborting..", vbCritical, CA_Common_Functions.CADAssist_name)
            Exit Sub
        End If
        ' This exit shows no message of its own.
        If Xref_out_ofproject = True Then
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        ' Fill_in_title_block runs only after every check above has passed.
        Fill_in_title_block()

        Cursor.Current = Cursors.Default
        Exit Sub

    End Sub


    ''' <summary>
    ''' Needs the advanced licence rather than the default one, and does not change the cursor.
    ''' </summary>
    <CommandMethod("CARecordCustom", CommandFlags.Session)>
    Public Sub RECORD_Custom_dwg()
        LICENSE_advanced_featue_check()
        If license_found = False Then
            Exit Sub
        End If
        record_custom_dwg_task()
    End Sub

    Public Sub record_custom_dwg_task()
        ' The xref selection dialog is shown modally, and its result is not read here.
        Dim XER As New CA_XrefSelect
        XER.ShowDialog()
    End Sub




End Class
End Namespace
