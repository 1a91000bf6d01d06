' Stand-in for the Sentinel HASP licence key API (Aladdin.HASP). No key is ever present here:
' Login answers HaspNotFound and GetInfo fails, so every licence check of the plug-in refuses.
Namespace Aladdin.HASP

    Public Enum HaspStatus
        StatusOk = 0
        ContainerNotFound = 1
        FeatureNotFound = 2
        HaspNotFound = 3
    End Enum

    Public Enum HaspFileId
        ReadWrite = 65524
    End Enum

    Public Class HaspFeature
        Public ReadOnly Property Feature As Integer

        Private Sub New(feature As Integer)
            Me.Feature = feature
        End Sub

        Public Shared Function FromFeature(feature As Integer) As HaspFeature
            Return New HaspFeature(feature)
        End Function
    End Class

    Public Class HaspFile
        Public Property FilePos As Integer

        Public Function IsLoggedIn() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Read leaves the buffer untouched and always reports HaspNotFound in this stub, while the
        ''' real HaspFile copies data from the key's memory, starting at FilePos, into the buffer.
        ''' </summary>
        Public Function Read(buffer As Byte(), offset As Integer, length As Integer) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function
    End Class

    Public Class Hasp
        Private ReadOnly feature As HaspFeature

        Public Sub New(feature As HaspFeature)
            Me.feature = feature
        End Sub

        Public Function Login(vendorCode As String) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function GetFile(fileId As HaspFileId) As HaspFile
            Return New HaspFile()
        End Function

        Public Function GetRtc(ByRef time As DateTime) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Shared Function GetInfo(scope As String, format As String, vendorCode As String, ByRef info As String) As HaspStatus
            info = Nothing
            Return HaspStatus.HaspNotFound
        End Function
    End Class

End Namespace
