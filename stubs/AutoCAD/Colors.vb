' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Colors (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Colors

    ''' <summary>
    ''' Holds index colours only: this enum lacks AutoCAD's ByPen, LayerOff and LayerFrozen members,
    ''' and Color has no RGB values or FromRgb, unlike AutoCAD's Color.
    ''' </summary>
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        Foreground = 197
        None = 200
    End Enum

    ''' <summary>An AutoCAD Color Index colour: 0 is ByBlock, 256 ByLayer, 1 to 255 a colour.</summary>
    Public Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short

        Private Sub New(method As ColorMethod, index As Short)
            ColorMethod = method
            ColorIndex = index
        End Sub

        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Select Case method
                Case ColorMethod.ByLayer
                    Return New Color(method, 256)
                Case ColorMethod.ByBlock
                    Return New Color(method, 0)
                Case Else
                    If index = 256 Then Return New Color(ColorMethod.ByLayer, 256)
                    If index = 0 Then Return New Color(ColorMethod.ByBlock, 0)
                    If index < 1 OrElse index > 255 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "colour index " & index)
                    Return New Color(ColorMethod.ByAci, index)
            End Select
        End Function

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return ColorIndex = 256
            End Get
        End Property

        Public ReadOnly Property IsByBlock As Boolean
            Get
                Return ColorIndex = 0
            End Get
        End Property

        Public Overrides Function ToString() As String
            If IsByLayer Then Return "BYLAYER"
            If IsByBlock Then Return "BYBLOCK"
            Return ColorIndex.ToString()
        End Function
    End Class

End Namespace
