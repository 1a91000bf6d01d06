' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Windows.PaletteSet (AutoCAD is not on this
' machine). The palette set is a plain window that shows the controls added to it, one tab each.
Namespace Autodesk.AutoCAD.Windows

    ''' <summary>A drawing's window. The stand-in shows drawings on no screen: its command line is standard input.</summary>
    Public Class Window
        ''' <summary>Typed lines always reach the command line here, so there is no focus to move.</summary>
        Public Sub Focus()
        End Sub
    End Class

    Public Class Palette
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class PaletteSet
        Implements IDisposable

        Private ReadOnly window As System.Windows.Forms.Form
        Private ReadOnly tabs As System.Windows.Forms.TabControl

        Public Sub New(name As String)
            window = New System.Windows.Forms.Form() With {.Text = name, .Width = 360, .Height = 720, .ShowInTaskbar = False}
            tabs = New System.Windows.Forms.TabControl() With {.Dock = System.Windows.Forms.DockStyle.Fill}
            window.Controls.Add(tabs)
            AddHandler window.FormClosing, Sub(sender, e)
                                               If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
                                                   e.Cancel = True
                                                   window.Hide()
                                               End If
                                           End Sub
        End Sub

        Public Function Add(name As String, control As System.Windows.Forms.Control) As Palette
            Dim page As New System.Windows.Forms.TabPage(name)
            window.ClientSize = New System.Drawing.Size(Math.Max(window.ClientSize.Width, control.Width + 8), Math.Max(window.ClientSize.Height, control.Height + 26))
            control.Dock = System.Windows.Forms.DockStyle.Fill
            page.Controls.Add(control)
            tabs.TabPages.Add(page)
            Return New Palette(name)
        End Function

        Public Property Visible As Boolean
            Get
                Return Not window.IsDisposed AndAlso window.Visible
            End Get
            Set(value As Boolean)
                If value Then window.Show() Else window.Hide()
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            window.Dispose()
        End Sub
    End Class

End Namespace
