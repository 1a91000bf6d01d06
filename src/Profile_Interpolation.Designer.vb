<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Profile_Interpolation
    Inherits System.Windows.Forms.Form
End Class
