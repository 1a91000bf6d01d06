' Stand-in for AutoCAD's managed API: layouts, page setups and layer states of
' Autodesk.AutoCAD.DatabaseServices (AutoCAD is not on this machine).
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum PlotType
        Display = 0
        Extents = 1
        Limits = 2
        View = 3
        Window = 4
        Layout = 5
    End Enum

    Public Enum StdScaleType
        ScaleToFit = 0
        StdScale1To1 = 16
    End Enum

    Public Enum PlotPaperUnit
        Inches = 0
        Millimeters = 1
        Pixels = 2
    End Enum

    Public Enum PlotSettingsShadePlotType
        AsDisplayed = 0
        Wireframe = 1
        Hidden = 2
        Rendered = 3
    End Enum

    Public Enum ShadePlotResLevel
        Draft = 0
        Preview = 1
        Normal = 2
        Presentation = 3
        Maximum = 4
        Custom = 5
    End Enum

    Public Enum PlotRotation
        Degrees000 = 0
        Degrees090 = 1
        Degrees180 = 2
        Degrees270 = 3
    End Enum

    ''' <summary>A page setup: the plotter, paper and style table, and how the drawing fits the paper.</summary>
    Public Class PlotSettings
        Inherits DBObject

        Public Sub New(modelType As Boolean)
            Me.ModelType = modelType
        End Sub

        Friend Sub New()
        End Sub

        Public Property ModelType As Boolean
        Public Property PlotSettingsName As String = ""
        Public Property PlotConfigurationName As String = "None"
        Public Property CanonicalMediaName As String = ""
        Public Property CurrentStyleSheet As String = ""
        Public Property PlotType As PlotType = PlotType.Layout
        Public Property PlotCentered As Boolean
        Public Property PlotOrigin As Point2d
        Public Property UseStandardScale As Boolean
        Public Property StdScaleType As StdScaleType = StdScaleType.StdScale1To1
        Public Property PlotPaperUnits As PlotPaperUnit = PlotPaperUnit.Millimeters
        Public Property PlotRotation As PlotRotation = PlotRotation.Degrees000
        Public Property ScaleLineweights As Boolean
        Public Property ShowPlotStyles As Boolean
        Public Property ShadePlot As PlotSettingsShadePlotType = PlotSettingsShadePlotType.AsDisplayed
        Public Property ShadePlotResLevel As ShadePlotResLevel = ShadePlotResLevel.Normal
        Public Property PrintLineweights As Boolean = True
        Public Property PlotTransparency As Boolean
        Public Property PlotPlotStyles As Boolean = True
        Public Property DrawViewportsFirst As Boolean
        Public Property ZoomToPaperOnUpdate As Boolean

        ''' <summary>Takes every page-setup value of another page setup or layout (not its name).</summary>
        Public Sub CopyFrom(other As DBObject)
            Dim source = DirectCast(other, PlotSettings)
            For Each p In GetType(PlotSettings).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                If p.CanWrite AndAlso p.Name <> "PlotSettingsName" AndAlso p.Name <> "ModelType" Then p.SetValue(Me, p.GetValue(source))
            Next
        End Sub

        Public Sub AddToPlotSettingsDictionary(database As Database)
            Dim dict As DBDictionary = database.Open(database.PlotSettingsDictionaryId)
            dict.SetAt(PlotSettingsName, Me)
        End Sub
    End Class

    Public Class Layout
        Inherits PlotSettings

        Public Sub New()
        End Sub

        Public Property LayoutName As String = ""
        Public Property TabOrder As Integer
        Public Property BlockTableRecordId As ObjectId
    End Class

    Public Class LayoutManager
        Private ReadOnly db As Database

        Private Sub New(db As Database)
            Me.db = db
        End Sub

        ''' <summary>The layout manager of the working drawing.</summary>
        Public Shared ReadOnly Property Current As LayoutManager
            Get
                Return New LayoutManager(Database.WorkingDatabase)
            End Get
        End Property

        Public Property CurrentLayout As String
            Get
                Return db.CurrentLayoutName
            End Get
            Set(value As String)
                If db.FindLayout(value) Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layout " & value)
                db.CurrentLayoutName = db.FindLayout(value).LayoutName
            End Set
        End Property

        Public Function GetLayoutId(name As String) As ObjectId
            Dim layout = db.FindLayout(name)
            Return If(layout Is Nothing, ObjectId.Null, layout.ObjectId)
        End Function
    End Class

    ''' <summary>
    ''' Checks and sets page-setup values against the plotters of this machine: one PDF plotter,
    ''' with a few ISO papers, and a few plot style tables.
    ''' </summary>
    Public Class PlotSettingsValidator
        Friend Shared ReadOnly Devices As String() = {"None", "DWG To PDF.pc3"}
        Friend Shared ReadOnly Media As String() = {
            "ISO_full_bleed_A0_(841.00_x_1189.00_MM)", "ISO_full_bleed_A1_(594.00_x_841.00_MM)",
            "ISO_full_bleed_A2_(420.00_x_594.00_MM)", "ISO_full_bleed_A3_(297.00_x_420.00_MM)",
            "ISO_full_bleed_A4_(210.00_x_297.00_MM)"}
        Friend Shared ReadOnly StyleSheets As String() = {"acad.ctb", "monochrome.ctb", "Grayscale.ctb", "acad.stb", "monochrome.stb"}

        Private Shared ReadOnly _current As New PlotSettingsValidator()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Current As PlotSettingsValidator
            Get
                Return _current
            End Get
        End Property

        Private Shared Function Find(list As String(), name As String, what As String) As String
            Dim found = list.FirstOrDefault(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New Runtime.Exception(ErrorStatus.InvalidInput, what & " """ & name & """ not found")
            Return found
        End Function

        Public Function GetPlotStyleSheetList() As Collections.Specialized.StringCollection
            Dim list As New Collections.Specialized.StringCollection()
            list.AddRange(StyleSheets)
            Return list
        End Function

        ''' <summary>The papers of the plotter of the page setup.</summary>
        Public Function GetCanonicalMediaNameList(plotSet As PlotSettings) As Collections.Specialized.StringCollection
            Dim list As New Collections.Specialized.StringCollection()
            ' AutoCAD asks the named plotter driver for its own papers; this stub gives the same
            ' fixed ISO list for any device other than "None", and an empty list for "None".
            If Not String.Equals(plotSet.PlotConfigurationName, "None", StringComparison.OrdinalIgnoreCase) Then list.AddRange(Media)
            Return list
        End Function

        Public Sub SetPlotConfigurationName(plotSet As PlotSettings, plotDeviceName As String, mediaName As String)
            Dim device = Find(Devices, plotDeviceName, "Plot device")
            Dim paper = If(String.IsNullOrEmpty(mediaName), Media(0), Find(Media, mediaName, "Media"))
            plotSet.PlotConfigurationName = device
            plotSet.CanonicalMediaName = paper
        End Sub

        Public Sub SetCurrentStyleSheet(plotSet As PlotSettings, styleSheetName As String)
            plotSet.CurrentStyleSheet = Find(StyleSheets, styleSheetName, "Plot style table")
        End Sub

        Public Sub SetPlotType(plotSet As PlotSettings, plotType As PlotType)
            plotSet.PlotType = plotType
        End Sub

        Public Sub SetPlotCentered(plotSet As PlotSettings, isCentered As Boolean)
            plotSet.PlotCentered = isCentered
        End Sub

        Public Sub SetPlotOrigin(plotSet As PlotSettings, origin As Point2d)
            plotSet.PlotOrigin = origin
        End Sub

        Public Sub SetUseStandardScale(plotSet As PlotSettings, useStandard As Boolean)
            plotSet.UseStandardScale = useStandard
        End Sub

        Public Sub SetStdScaleType(plotSet As PlotSettings, scaleType As StdScaleType)
            plotSet.StdScaleType = scaleType
        End Sub

        Public Sub SetPlotPaperUnits(plotSet As PlotSettings, units As PlotPaperUnit)
            plotSet.PlotPaperUnits = units
        End Sub

        Public Sub SetPlotRotation(plotSet As PlotSettings, rotation As PlotRotation)
            plotSet.PlotRotation = rotation
        End Sub

        Public Sub SetZoomToPaperOnUpdate(plotSet As PlotSettings, doZoom As Boolean)
            plotSet.ZoomToPaperOnUpdate = doZoom
        End Sub

        ''' <summary>Makes the page setup's paper and style table ones that the lists hold.</summary>
        Public Sub RefreshLists(plotSet As PlotSettings)
            ' AutoCAD's RefreshLists rereads the machine's plotter and paper lists; this stub
            ' rereads nothing and only throws when the device or paper name is not in the fixed
            ' lists above. It leaves the style table unchecked.
            If plotSet.PlotConfigurationName <> "None" Then Find(Devices, plotSet.PlotConfigurationName, "Plot device")
            If plotSet.CanonicalMediaName <> "" Then Find(Media, plotSet.CanonicalMediaName, "Media")
        End Sub

        ''' <summary>The paper width and height in millimetres, read from the canonical name.</summary>
        Friend Shared Function PaperSize(mediaName As String) As Double()
            Dim m = Text.RegularExpressions.Regex.Match(If(mediaName, ""), "\(([0-9.]+)_x_([0-9.]+)_MM\)")
            If Not m.Success Then Return New Double() {210, 297}
            Return New Double() {Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), Double.Parse(m.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)}
        End Function
    End Class

    <Flags>
    Public Enum LayerStateMasks
        None = 0
        [On] = 1
        Frozen = 2
        Locked = 4
        Plot = 8
        Color = 32
        LineType = 64
        LineWeight = 128
    End Enum

    ''' <summary>A named layer state: for each layer its on, frozen, locked, colour, linetype and lineweight.</summary>
    Friend Class LayerState
        Inherits DBObject

        Public Property StateName As String = ""
        Public Property Mask As LayerStateMasks
        ''' <summary>name|off|frozen|locked|colour|linetype|lineweight for each layer, separated by ";" (no layer name holds ";" or "|").</summary>
        Public Property Layers As String = ""
    End Class

    ''' <summary>
    ''' Saves, restores, exports and imports layer states. An exported .las file of this stand-in is
    ''' plain text: "LAYERSTATE name", "MASK n", then one "LAYER name|off|frozen|locked|colour|linetype|lineweight" line a layer.
    ''' </summary>
    Public Class LayerStateManager
        Private ReadOnly db As Database

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Private Function States() As DBDictionary
            Return db.Open(db.LayerStatesDictionaryId)
        End Function

        Private Function Find(name As String) As LayerState
            Dim dict = States()
            If Not dict.Contains(name) Then Return Nothing
            Return db.Open(dict.GetAt(name))
        End Function

        Public Function HasLayerState(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Public Sub DeleteLayerState(name As String)
            Dim state = Find(name)
            If state Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layer state " & name)
            state.Erase()
        End Sub

        Public Sub SaveLayerState(name As String, mask As LayerStateMasks, viewportId As ObjectId)
            ' viewportId is ignored here, and no layer's plottable flag is stored, unlike AutoCAD,
            ' which keeps viewport layer overrides and the plot setting in a layer state.
            Dim lines = db.LayerTable.Records().OfType(Of LayerTableRecord)().Select(Function(l) _
                String.Join("|", l.Name, l.IsOff, l.IsFrozen, l.IsLocked, l.ColorIndex, l.LinetypeName, CInt(l.LineWeight)))
            Dim old = Find(name)
            If old IsNot Nothing Then old.Erase()
            States().SetAt(name, New LayerState() With {.StateName = name, .Mask = mask, .Layers = String.Join(";", lines)})
        End Sub

        ''' <summary>Applies the state to the drawing's layers, adding the layers it lacks.</summary>
        Public Sub RestoreLayerState(name As String, viewportId As ObjectId, restoreFlags As Integer, mask As LayerStateMasks)
            Dim state = Find(name)
            If state Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layer state " & name)
            ' viewportId and restoreFlags are ignored in this stub, whereas AutoCAD uses them for
            ' viewport layer overrides and restore options. The Plot bit of the mask never changes
            ' a layer, because SaveLayerState stores no plottable value.
            Dim use = state.Mask And mask
            For Each line In state.Layers.Split(";"c)
                If line = "" Then Continue For
                Dim f = line.Split("|"c)
                Dim layer As LayerTableRecord
                If db.LayerTable.Has(f(0)) Then
                    layer = db.Open(db.LayerTable(f(0)))
                Else
                    layer = New LayerTableRecord() With {.Name = f(0)}
                    db.LayerTable.Add(layer)
                End If
                db.NoteChange()
                If use.HasFlag(LayerStateMasks.On) Then layer.IsOff = Boolean.Parse(f(1))
                If use.HasFlag(LayerStateMasks.Frozen) Then layer.IsFrozen = Boolean.Parse(f(2))
                If use.HasFlag(LayerStateMasks.Locked) Then layer.IsLocked = Boolean.Parse(f(3))
                If use.HasFlag(LayerStateMasks.Color) Then layer.ColorIndex = CInt(f(4))
                If use.HasFlag(LayerStateMasks.LineType) Then layer.LinetypeName = If(db.LinetypeTable.Has(f(5)), f(5), "Continuous")
                If use.HasFlag(LayerStateMasks.LineWeight) Then layer.LineWeight = CType(CInt(f(6)), LineWeight)
            Next
        End Sub

        Public Sub ExportLayerState(name As String, fileName As String)
            Dim state = Find(name)
            If state Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layer state " & name)
            Dim lines As New List(Of String) From {"LAYERSTATE " & state.StateName, "MASK " & CInt(state.Mask)}
            lines.AddRange(state.Layers.Split(";"c).Where(Function(l) l <> "").Select(Function(l) "LAYER " & l))
            IO.File.WriteAllLines(fileName, lines)
        End Sub

        ''' <summary>Reads a .las file of this stand-in; a state of the same name is replaced.</summary>
        Public Sub ImportLayerState(fileName As String)
            If Not IO.File.Exists(fileName) Then Throw New Runtime.Exception(ErrorStatus.FileNotFound, fileName)
            Dim lines = IO.File.ReadAllLines(fileName)
            If lines.Length < 2 OrElse Not lines(0).StartsWith("LAYERSTATE ") Then Throw New Runtime.Exception(ErrorStatus.InvalidInput, "not a layer state file: " & fileName)
            Dim name = lines(0).Substring(11)
            Dim layers = lines.Where(Function(l) l.StartsWith("LAYER ")).Select(Function(l) l.Substring(6))
            Dim old = Find(name)
            If old IsNot Nothing Then old.Erase()
            States().SetAt(name, New LayerState() With {.StateName = name, .Mask = CType(CInt(lines(1).Substring(5)), LayerStateMasks), .Layers = String.Join(";", layers)})
        End Sub
    End Class

End Namespace
