''' <summary>
''' One entry of Apps.json, the list of programs and their newest versions read by the update
''' check (deserialised by Newtonsoft.Json, so the names match the JSON keys).
''' </summary>
Public Class AppDefinition
    Public Property Name As String
    ''' <summary>Version text such as "3.4.7", parsed with System.Version.TryParse.</summary>
    Public Property Version As String
End Class
