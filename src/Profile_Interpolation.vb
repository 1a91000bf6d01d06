Public Class Profile_Interpolation
    Public fid_Profile_works_pass As Integer
End Class
