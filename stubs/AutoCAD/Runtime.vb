' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Runtime (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Runtime

    Public Enum ErrorStatus
        OK = 0
        InvalidInput = 3
        KeyNotFound = 52
        NullObjectId = 56
        NotApplicable = 63
        InvalidIndex = 67
        DuplicateKey = 68
        OnLockedLayer = 81
        NotOpenForWrite = 84
        WasErased = 85
        FileNotFound = 123
        InvalidDwgFile = 127
        NotAnEntity = 131
        DegenerateGeometry = 152
        NotInDatabase = 170
        InvalidXrefObject = 357
    End Enum

    ''' <summary>The exception AutoCAD throws, with its ErrorStatus.</summary>
    Public Class Exception
        Inherits System.Exception

        Public ReadOnly Property ErrorStatus As ErrorStatus

        Public Sub New(status As ErrorStatus)
            MyBase.New("e" & status.ToString())
            ErrorStatus = status
        End Sub

        Public Sub New(status As ErrorStatus, message As String)
            MyBase.New("e" & status.ToString() & ": " & message)
            ErrorStatus = status
        End Sub
    End Class

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
        Session = &H200000
    End Enum

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags

        ''' <summary>
        ''' Only a global name and flags are kept here, while AutoCAD's attribute also has
        ''' constructors that take a group name and a localized name.
        ''' </summary>
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

End Namespace
