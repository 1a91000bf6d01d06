' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.PlottingServices (AutoCAD and its plotters
' are not on this machine). The publish engine writes a PDF file with one page a plotted layout,
' at the page setup's paper size, showing the layout's and the drawing's names and the layout's
' lines (with those of the blocks and xrefs on it); the progress dialog is a plain object that keeps its values.
Imports System.Globalization
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.PlottingServices

    Public Enum ProcessPlotState
        NotPlotting = 0
        ForegroundPlotting = 1
        BackgroundPlotting = 2
    End Enum

    Public Enum MatchingPolicy
        MatchDisabled = 1
        MatchEnabled = 2
        MatchEnabledCustom = 3
        MatchEnabledTmpCustom = 4
    End Enum

    Public Enum PlotMessageIndex
        DialogTitle = 0
        CancelJobButtonMessage = 1
        CancelSheetButtonMessage = 2
        SheetSetProgressCaption = 3
        SheetProgressCaption = 4
        Status = 5
    End Enum

    Public Class PlotInfo
        Implements IDisposable

        Public Property Layout As ObjectId
        Public Property OverrideSettings As PlotSettings
        Friend Validated As Boolean

        ''' <summary>The page setup the plot uses: the override, else the layout's own.</summary>
        Friend Function Settings() As PlotSettings
            If OverrideSettings IsNot Nothing Then Return OverrideSettings
            Return Layout.Db.Open(Layout)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PlotInfoValidator
        Implements IDisposable

        ''' <summary>
        ''' The policy is stored but Validate never reads it, so paper is accepted only by its exact
        ''' canonical name, whereas AutoCAD's validator uses this policy to choose a matching paper.
        ''' </summary>
        Public Property MediaMatchingPolicy As MatchingPolicy = MatchingPolicy.MatchDisabled

        ''' <summary>Checks that the plot has a layout and a plotter and paper of this machine.</summary>
        Public Sub Validate(info As PlotInfo)
            If info.Layout.IsNull Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "no layout to plot")
            Dim settings = info.Settings()
            If Not PlotSettingsValidator.Devices.Contains(settings.PlotConfigurationName, StringComparer.OrdinalIgnoreCase) OrElse settings.PlotConfigurationName = "None" Then
                Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "no plotter set for the layout")
            End If
            If Not PlotSettingsValidator.Media.Contains(settings.CanonicalMediaName, StringComparer.OrdinalIgnoreCase) Then
                Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "paper """ & settings.CanonicalMediaName & """ not found")
            End If
            info.Validated = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PlotPageInfo
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class PlotFactory
        Private Sub New()
        End Sub

        Friend Shared State As ProcessPlotState = ProcessPlotState.NotPlotting

        Public Shared ReadOnly Property ProcessPlotState As ProcessPlotState
            Get
                Return State
            End Get
        End Property

        Public Shared Function CreatePublishEngine() As PlotEngine
            Return New PlotEngine()
        End Function
    End Class

    ''' <summary>Keeps the progress values the plot code sets; nothing is shown.</summary>
    Public Class PlotProgressDialog
        Implements IDisposable

        Private ReadOnly messages As New Dictionary(Of PlotMessageIndex, String)

        ''' <summary>
        ''' The arguments are ignored and no window is created, unlike AutoCAD, where this dialog
        ''' shows plot progress on screen.
        ''' </summary>
        Public Sub New(isPreview As Boolean, sheetCount As Integer, showCancelSheetButton As Boolean)
        End Sub

        Public Sub set_PlotMsgString(index As PlotMessageIndex, value As String)
            messages(index) = value
        End Sub

        Public Property LowerPlotProgressRange As Integer
        Public Property UpperPlotProgressRange As Integer
        Public Property PlotProgressPos As Integer
        Public Property LowerSheetProgressRange As Integer
        Public Property UpperSheetProgressRange As Integer
        Public Property SheetProgressPos As Integer
        Public Property IsVisible As Boolean

        ''' <summary>
        ''' These notifications do nothing here, while in AutoCAD they drive the progress window.
        ''' </summary>
        Public Sub OnBeginPlot()
        End Sub

        Public Sub OnEndPlot()
        End Sub

        Public Sub OnBeginSheet()
        End Sub

        Public Sub OnEndSheet()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Collects the pages of a plot and writes them as a PDF file at EndDocument.</summary>
    Public Class PlotEngine
        Implements IDisposable

        Private Class Page
            Public WidthMm As Double
            Public HeightMm As Double
            Public Title As String
            Public Lines As New List(Of Point3d())
        End Class

        Private ReadOnly pages As New List(Of Page)
        Private fileName As String
        Private documentName As String
        Private toFile As Boolean

        Public Sub BeginPlot(progress As PlotProgressDialog, parameters As Object)
            PlotFactory.State = ProcessPlotState.ForegroundPlotting
        End Sub

        ''' <summary>
        ''' The copies count is ignored, so each page is written once, and with plotToFile False
        ''' nothing is output at all, whereas AutoCAD sends the job to the plotter device.
        ''' </summary>
        Public Sub BeginDocument(info As PlotInfo, documentName As String, parameters As Object, copies As Integer, plotToFile As Boolean, fileName As String)
            If Not info.Validated Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "plot info not validated")
            Me.documentName = documentName
            Me.fileName = fileName
            toFile = plotToFile
            pages.Clear()
        End Sub

        Public Sub BeginPage(pageInfo As PlotPageInfo, info As PlotInfo, lastPage As Boolean, parameters As Object)
            Dim settings = info.Settings()
            Dim size = PlotSettingsValidator.PaperSize(settings.CanonicalMediaName)
            If settings.PlotRotation = PlotRotation.Degrees090 OrElse settings.PlotRotation = PlotRotation.Degrees270 Then size = {size(1), size(0)}
            Dim layout As Layout = info.Layout.Db.Open(info.Layout)
            Dim page As New Page() With {.WidthMm = size(0), .HeightMm = size(1), .Title = IO.Path.GetFileName(documentName.Replace("\", "/")) & " - " & layout.LayoutName}
            AddLines(page, info.Layout.Db.Open(layout.BlockTableRecordId), Matrix3d.Identity)
            pages.Add(page)
        End Sub

        ''' <summary>The curves of a block, and of the blocks and xrefs it shows, in world coordinates.</summary>
        Private Shared Sub AddLines(page As Page, block As BlockTableRecord, transform As Matrix3d)
            For Each ent In block.EntityObjects()
                Dim curve = TryCast(ent, Curve)
                If curve IsNot Nothing Then
                    For Each s In curve.Segments()
                        page.Lines.Add(s.Sample().Select(Function(p) p.TransformBy(transform)).ToArray())
                    Next
                End If
                Dim br = TryCast(ent, BlockReference)
                If br IsNot Nothing AndAlso br.Definition() IsNot Nothing Then AddLines(page, br.Definition(), transform * br.BlockTransform)
            Next
        End Sub

        ''' <summary>
        ''' This and EndGenerateGraphics are empty because BeginPage already builds the page from
        ''' the layout's curves, unlike AutoCAD, which renders the layout's graphics between these
        ''' calls.
        ''' </summary>
        Public Sub BeginGenerateGraphics(parameters As Object)
        End Sub

        Public Sub EndGenerateGraphics(parameters As Object)
        End Sub

        Public Sub EndPage(parameters As Object)
        End Sub

        Public Sub EndDocument(parameters As Object)
            ' The output is always the PDF built by Pdf from curves and a title, whatever plotter
            ' the page setup names, unlike AutoCAD, where the plotter configuration decides the
            ' file format.
            If toFile AndAlso Not String.IsNullOrEmpty(fileName) Then IO.File.WriteAllBytes(fileName, Pdf())
        End Sub

        Public Sub EndPlot(parameters As Object)
            PlotFactory.State = ProcessPlotState.NotPlotting
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            PlotFactory.State = ProcessPlotState.NotPlotting
        End Sub

        ''' <summary>A PDF 1.4 file: catalog, page tree, and per page its content and the Helvetica font.</summary>
        Private Function Pdf() As Byte()
            Dim inv = CultureInfo.InvariantCulture
            Dim objects As New List(Of String)
            Dim pageCount = pages.Count
            ' 1 catalog, 2 page tree, 3 font, then a page object and its content for each page.
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objects.Add("<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(0, pageCount).Select(Function(i) (4 + 2 * i) & " 0 R")) & "] /Count " & pageCount & " >>")
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>")
            For i = 0 To pageCount - 1
                Dim p = pages(i)
                Dim w = p.WidthMm * 72 / 25.4, h = p.HeightMm * 72 / 25.4
                Dim content As New StringBuilder()
                content.AppendLine("BT /F1 14 Tf 36 " & (h - 36).ToString("0.##", inv) & " Td (" & PdfText(p.Title) & ") Tj ET")
                Dim pts = p.Lines.SelectMany(Function(l) l).ToList()
                If pts.Count > 0 Then
                    Dim minX = pts.Min(Function(q) q.X), minY = pts.Min(Function(q) q.Y)
                    Dim spanX = Math.Max(pts.Max(Function(q) q.X) - minX, 0.000001), spanY = Math.Max(pts.Max(Function(q) q.Y) - minY, 0.000001)
                    Dim scale = Math.Min((w - 72) / spanX, (h - 108) / spanY)
                    content.AppendLine("0.5 w")
                    For Each line In p.Lines
                        For k = 0 To line.Length - 1
                            Dim x = 36 + (line(k).X - minX) * scale, y = 36 + (line(k).Y - minY) * scale
                            content.Append(x.ToString("0.###", inv)).Append(" "c).Append(y.ToString("0.###", inv)).AppendLine(If(k = 0, " m", " l"))
                        Next
                        content.AppendLine("S")
                    Next
                End If
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & w.ToString("0.##", inv) & " " & h.ToString("0.##", inv) & "] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * i) & " 0 R >>")
                Dim stream = content.ToString()
                objects.Add("<< /Length " & Encoding.ASCII.GetByteCount(stream) & " >>" & vbLf & "stream" & vbLf & stream & "endstream")
            Next
            Dim output As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i = 0 To objects.Count - 1
                offsets.Add(Encoding.ASCII.GetByteCount(output.ToString()))
                output.Append(i + 1).Append(" 0 obj" & vbLf).Append(objects(i)).Append(vbLf & "endobj" & vbLf)
            Next
            Dim xref = Encoding.ASCII.GetByteCount(output.ToString())
            output.Append("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                output.Append(o.ToString("D10")).Append(" 00000 n " & vbLf)
            Next
            output.Append("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            Return Encoding.ASCII.GetBytes(output.ToString())
        End Function

        Private Shared Function PdfText(text As String) As String
            Dim ascii = New String(text.Select(Function(c) If(AscW(c) < 32 OrElse AscW(c) > 126, "?"c, c)).ToArray())
            Return ascii.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
        End Function
    End Class

End Namespace
