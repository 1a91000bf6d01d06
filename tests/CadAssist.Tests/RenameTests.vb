Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library

''' <summary>
''' The Rename form (CARenameDWG, behind its licence check): renaming or replacing a drawing and
''' re-pathing its xref in the host drawings chosen.
''' </summary>
Public Class RenameTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder, drawings and
    ''' plug-in from these fields and the constructor.
    ''' </summary>
    Private ReadOnly plugin As Cad_Assistor
    Private ReadOnly folder As String = NewFolder()
    Private ReadOnly base As String = Path.Combine(folder, "Base.dwg")
    Private ReadOnly hosts As String() = {Path.Combine(folder, "HostA.dwg"), Path.Combine(folder, "HostB.dwg")}

    ''' <summary>A folder of Base.dwg, Other.dwg and two hosts that reference Base.dwg on layer XREF.</summary>
    Public Sub New()
        NewDrawing()
        plugin = New Cad_Assistor()
        ' The plug-in's private name is copied into the common library's shared field, so the
        ' library's code uses the same name as the plug-in.
        CA_Common_Functions.CADAssist_name = CStr(GetField(plugin, "CADAssist_name"))
        ' Base and Other each hold one line, so both are valid drawings to rename or swap in.
        For Each file In {base, Path.Combine(folder, "Other.dwg")}
            Dim db As New Database(True, True)
            AddToModel(db, New Line(Point3d.Origin, New Point3d(10, 10, 0)))
            db.SaveAs(file, DwgVersion.Current)
        Next
        ' Each host attaches Base as the xref block "Base" and inserts one reference to it at 5,0
        ' on layer XREF. Xrefs reports this as "Base|Base.dwg|XREF".
        For Each host In hosts
            Dim db As New Database(True, True)
            AddLayers(db, "XREF")
            AddToModel(db, New BlockReference(New Point3d(5, 0, 0), db.AttachXref(base, "Base")) With {.Layer = "XREF"})
            db.SaveAs(host, DwgVersion.Current)
        Next
    End Sub

    <Fact>
    Public Sub Renaming_a_drawing_renames_the_file_and_repaths_the_xref_of_each_host_chosen()
        Dim messages = RunRename(Sub(form)
                                     ClickAndPick(form, "Button2", base)
                                     ChooseHosts(form)
                                     ' A name that another drawing of the folder has.
                                     Find(Of TextBox)(form, "txbNewDwgName").Text = "Other"
                                     ' "Other" names an existing drawing of the folder, so this OK
                                     ' is refused with the first message and the form stays open
                                     ' for a second try.
                                     Find(Of Button)(form, "btnOK").PerformClick()
                                     ' Site is a free name, so the second OK renames Base.dwg to
                                     ' Site.dwg and repaths both hosts.
                                     Find(Of TextBox)(form, "txbNewDwgName").Text = "Site"
                                     Find(Of Button)(form, "btnOK").PerformClick()
                                 End Sub)
        Assert.Equal({"CAD Assist: Dwg with same name as New Name of Dwg already exists in the same folder. Please Check.",
                      "CAD Assist: 2 dwgs with External Reference of Dwg successfully updated."}, messages)
        Assert.False(File.Exists(base))
        Assert.True(File.Exists(Path.Combine(folder, "Site.dwg")))
        For Each host In hosts
            ' The xref block is renamed along with the file, giving "Site|Site.dwg|XREF" in each
            ' host.
            Assert.Equal({"Site|Site.dwg|XREF"}, Xrefs(host))
        Next
    End Sub

    <Fact>
    Public Sub Replacing_a_drawing_repaths_the_xref_of_each_host_chosen_to_the_other_drawing()
        Dim messages = RunRename(Sub(form)
                                     ' The replace box is ticked before the picks. Button2 then
                                     ' picks the drawing to replace and btnReplacedDwg picks its
                                     ' replacement.
                                     Find(Of CheckBox)(form, "chbReplaceDwg").Checked = True
                                     ClickAndPick(form, "Button2", base)
                                     ClickAndPick(form, "btnReplacedDwg", Path.Combine(folder, "Other.dwg"))
                                     ChooseHosts(form)
                                     Find(Of Button)(form, "btnOK").PerformClick()
                                 End Sub)
        Assert.Equal({"CAD Assist: 2 dwgs with External Reference of Dwg successfully updated."}, messages)
        ' Replacing repaths the hosts but leaves Base.dwg on disk.
        Assert.True(File.Exists(base))
        For Each host In hosts
            Assert.Equal({"Other|Other.dwg|XREF"}, Xrefs(host))
        Next
    End Sub

    <Fact>
    Public Sub Replacing_asks_for_the_other_drawing_and_skips_empty_and_locked_hosts_and_extra_references()
        ' HostA: a second reference of Base and a line on a locked layer. HostB: open by another user.
        Dim db = ReadDrawing(hosts(0))
        ' HostA gets the layer LOCKED, which is locked inside the transaction. HostA then receives
        ' a second reference to Base at 50,0 and a line on that layer.
        AddLayers(db, "LOCKED")
        Dim baseId As ObjectId
        Using tr = db.TransactionManager.StartTransaction()
            ' The Base definition already in HostA is looked up by name so the second reference
            ' can use it.
            baseId = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)("Base")
            CType(tr.GetObject(CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)("LOCKED"), OpenMode.ForWrite), LayerTableRecord).IsLocked = True
            tr.Commit()
        End Using
        AddToModel(db, New BlockReference(New Point3d(50, 0, 0), baseId) With {.Layer = "XREF"}, New Line(Point3d.Origin, New Point3d(1, 0, 0)) With {.Layer = "LOCKED"})
        db.SaveAs(hosts(0), DwgVersion.Current)
        Dim empty = Path.Combine(folder, "Empty.dwg")
        ' This drawing holds no xref at all and is listed among the folder's drawings.
        Call New Database(True, True).SaveAs(empty, DwgVersion.Current)
        Dim failure As Exception = Nothing
        Dim messages As List(Of String)
        ' HostB is held open with FileShare.None while the command runs, so the command reports it
        ' as opened by another user.
        Using New FileStream(hosts(1), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            messages = RunRename(Sub(form)
                                     ' The steps run inside a BeginInvoke callback, where an
                                     ' exception would not reach the test. The exception is kept
                                     ' in failure instead, and the form is closed so WithDialogs
                                     ' can return.
                                     Try
                                         Find(Of CheckBox)(form, "chbReplaceDwg").Checked = True
                                         ClickAndPick(form, "Button2", base)
                                         Dim list = Find(Of CheckedListBox)(form, "ListofDwgs")
                                         For i = 0 To list.Items.Count - 1
                                             ' Every drawing except Base and Other is ticked:
                                             ' Empty, HostA and HostB.
                                             list.SetItemChecked(i, Not CStr(list.Items(i)).Contains("Base") AndAlso Not CStr(list.Items(i)).Contains("Other"))
                                         Next
                                         Find(Of CheckBox)(form, "chbSaveClose").Checked = True
                                         ' Pressing OK before a replacement is chosen gives the
                                         ' first message. The pick and the second OK then run the
                                         ' replacement.
                                         Find(Of Button)(form, "btnOK").PerformClick()
                                         ClickAndPick(form, "btnReplacedDwg", Path.Combine(folder, "Other.dwg"))
                                         Find(Of Button)(form, "btnOK").PerformClick()
                                     Catch ex As Exception
                                         failure = ex
                                         form.Close()
                                     End Try
                                 End Sub)
        End Using
        Assert.Null(failure)
        ' The folder's drawings are listed in the order the file system gives.
        Assert.Equal({"CAD Assist: Please select Dwg to be replaced with.",
                      "CAD Assist: " & folder & "\Empty.dwg does not contain External Reference of Dwg." & vbLf & "Switching to next Dwg.",
                      "CAD Assist: " & folder & "\HostB.dwg is opened by another user." & vbLf & "Switching to next Dwg.",
                      "CAD Assist: 1 dwgs with External Reference of Dwg successfully updated."}.OrderBy(Function(m) m), messages.OrderBy(Function(m) m))
        ' A single XREF in the layer list shows that HostA ends with one reference, to Other,
        ' although it held two references to Base. The locked layer did not stop the change.
        Assert.Equal({"Other|Other.dwg|XREF"}, Xrefs(hosts(0)))
        ' HostB could not be opened, so it still references Base.
        Assert.Equal({"Base|Base.dwg|XREF"}, Xrefs(hosts(1)))
    End Sub

    ''' <summary>
    ''' Runs the command's job; steps fill the Rename form, after the tick that hands it over, so
    ''' that its message boxes are answered.
    ''' </summary>
    Private Function RunRename(steps As Action(Of Form)) As List(Of String)
        ' The handler acts only on the Rename form and leaves every other form it is given alone.
        Return WithDialogs(Sub() plugin.rename_xref_dwg_task(),
                           Sub(form)
                               If TypeOf form Is Global.Cad_Assist.Rename Then form.BeginInvoke(New Action(Sub() steps(form)))
                           End Sub)
    End Function

    ''' <summary>Clicks a button of the form that opens its file dialog, and picks the file in it.</summary>
    Private Shared Sub ClickAndPick(form As Form, button As String, file As String)
        ' The form keeps one file dialog, which the dialog handler sees only the first time.
        Dim timer As New Timer() With {.Interval = 50}
        ' The tick runs on the UI thread while the file dialog's modal loop runs. It finds the
        ' dialog as the first visible modal form other than the Rename form.
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso f IsNot form)
                                   If dialog Is Nothing Then Return
                                   ' The timer stops before picking, so a dialog is answered only
                                   ' once.
                                   timer.Stop()
                                   PlotTests.PickFiles(dialog, file)
                               End Sub
        timer.Start()
        Find(Of Button)(form, button).PerformClick()
        ' PerformClick returns after the dialog closes. Disposing the timer here also stops it if
        ' no dialog ever appeared.
        timer.Dispose()
    End Sub

    ''' <summary>Ticks the two hosts in the list of the folder's drawings, to be saved and closed.</summary>
    Private Shared Sub ChooseHosts(form As Form)
        Dim list = Find(Of CheckedListBox)(form, "ListofDwgs")
        ' Before the rename the list holds four drawings: Base, Other, HostA and HostB.
        Assert.Equal(4, list.Items.Count)
        For i = 0 To list.Items.Count - 1
            list.SetItemChecked(i, CStr(list.Items(i)).Contains("Host"))
        Next
        ' Save and close are ticked so that the hosts' changes reach the files Xrefs reads.
        Find(Of CheckBox)(form, "chbSaveClose").Checked = True
    End Sub

    ''' <summary>The xrefs of a saved drawing: "block|file|layers of its references".</summary>
    Private Shared Function Xrefs(file As String) As List(Of String)
        Dim db = ReadDrawing(file)
        Dim result As New List(Of String)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            For Each id As ObjectId In bt
                Dim def As BlockTableRecord = tr.GetObject(id, OpenMode.ForRead)
                ' Only xref definitions are listed; ordinary and layout block records are skipped.
                If def.IsFromExternalReference Then
                    ' GetBlockReferenceIds(True, False) takes the direct references, one layer
                    ' name each. Two references on XREF would therefore read "XREF,XREF".
                    Dim layers = def.GetBlockReferenceIds(True, False).Cast(Of ObjectId)().Select(Function(r) CType(tr.GetObject(r, OpenMode.ForRead), BlockReference).Layer)
                    ' Backslashes become slashes before the file name is taken, so the result does
                    ' not depend on the separator stored in the path.
                    result.Add(def.Name & "|" & Path.GetFileName(def.PathName.Replace("\", "/")) & "|" & String.Join(",", layers))
                End If
            Next
        End Using
        Return result
    End Function

End Class
