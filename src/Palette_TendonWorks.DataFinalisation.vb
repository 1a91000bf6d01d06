' Checks that every palette input is filled in and that the offset distance is numeric, copies the
' offset direction and distance into shared fields, and then calls a fixed chain of drawing
' checks. Any failure shows a message and leaves error_occured set for the caller to read.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports CAD_Assist_Common_Library
Imports CAD_Assist_Common_Library.CA_Common_Functions
Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl


    Public Sub data_finalisation()
        ' A blank text box counts as missing, and so does either label when it is hidden; Or
        ' evaluates every condition.
        If txbTendonLayer.Text = Nothing Or txbVerticalLayer.Text = Nothing Or txbPlanLayer.Text = Nothing Or txbInsertionPoint.Text = Nothing Or txbOffsetDistance.Text = Nothing Or cmbOutputDirection.Text = Nothing Or lbl1.Visible = False Or lbl2.Visible = False Then
            MsgBox("Please provide all the inputs.", vbOKOnly + vbCritical, CA_Common_Functions.CADAssist_name)
            error_occured = True
        Else
            ' This runs only once all inputs are present, so the distance is stored only when its
            ' text is numeric.
            If Not IsNumeric(txbOffsetDistance.Text) Then
                MsgBox("Please provide integer value as offset distance.", vbOKOnly + vbCritical, CA_Common_Functions.CADAssist_name)
                error_occured = True
            Else
                ' Both fields are set before any of the checks below is called.
                offset_direction = cmbOutputDirection.Text
                offset_distance = txbOffsetDistance.Text
                ' The checks run in this order, and the first one that sets error_occured ends the
                ' run. The tendon layers are listed first: the 3D check of the tendons reads them.
                getting_tendon_layer_names()
                If error_occured Then Exit Sub
                check_if_all_lines_are_2d()
                If error_occured Then Exit Sub
                intersecting_lines_with_vertical_profile()
                If error_occured Then Exit Sub
                intersecting_lines_with_plan_profile()
                If error_occured Then Exit Sub
                check_vert_plan_sections()
                If error_occured Then Exit Sub
            End If
        End If
    End Sub
End Class
