' Stand-in for the Windows Script Runtime's Scripting.FileSystemObject (scrrun.dll), reached
' through CreateObject("Scripting.FileSystemObject"). Only the text file writing the plug-in uses.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ''' <summary>
        ''' Creates the file (replacing an existing one unless Overwrite is False) and returns a
        ''' stream to write it: UTF-8 text with no byte order mark, or UTF-16 when Unicode is True.
        ''' </summary>
        Public Function CreateTextFile(FileName As String, Optional Overwrite As Boolean = True, Optional Unicode As Boolean = False) As TextStream
            Dim mode = If(Overwrite, FileMode.Create, FileMode.CreateNew)
            Dim file As New FileStream(FileName, mode, FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete)
            Return New TextStream(New StreamWriter(file, If(Unicode, Encoding.Unicode, New UTF8Encoding(False))))
        End Function

    End Class

    Public Class TextStream
        Private ReadOnly writer As StreamWriter

        Friend Sub New(writer As StreamWriter)
            ' Every line goes to the file as it is written: callers may never close the stream.
            writer.AutoFlush = True
            writer.NewLine = vbCrLf
            Me.writer = writer
        End Sub

        Public Sub WriteLine(Optional Text As String = "")
            writer.WriteLine(Text)
        End Sub

        Public Sub Close()
            writer.Close()
        End Sub
    End Class

End Namespace
