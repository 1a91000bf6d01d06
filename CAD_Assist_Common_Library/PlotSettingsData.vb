''' <summary>
''' The PlotPDF form's presets file, AppData\&lt;Company_name&gt;\Plot Settings.json:
''' {"plotSettings":[...]}. Serialised by Newtonsoft.Json, so the names are the JSON keys.
''' </summary>
Public Class PlotSettingsData
    Public Property plotSettings As List(Of PlotSetting)
End Class

''' <summary>
''' One plot preset of the PlotPDF form.
''' </summary>
Public Class PlotSetting
    Public Property settingName As String
    Public Property paperSize As String
    ''' <summary>Plot style table (.ctb) name.</summary>
    Public Property plotStyleTable As String
    Public Property scaleLineweights As Boolean
    Public Property plotObjectLineweights As Boolean
    Public Property plotTransparency As Boolean
End Class
