Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library

''' <summary>The start of the plug-in and the licence checks that guard every command.</summary>
Public Class StartTests

    <Fact>
    Public Sub A_command_stops_at_its_licence_check_when_the_key_refuses()
        TestSupport.NewDrawing()
        Dim plugin As New Cad_Assistor()
        Dim messages = WithDialogs(Sub() plugin.TOOL_TENDONDWorks())
        Assert.Equal(1, messages.Count)
        Assert.Contains("HaspNotFound", messages(0))
        Assert.False(CBool(GetField(plugin, "license_found")))
    End Sub

End Class
