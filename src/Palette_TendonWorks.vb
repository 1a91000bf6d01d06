' Declares a Windows Forms user control that works alongside AutoCAD types: its labels, text
' boxes, check boxes, buttons, group boxes and file dialog, plus private fields for layer names,
' guideline entities, intersection points and section coordinates. The constructor must run
' InitializeComponent before any control is touched. Dispose releases the component container
' before the base control.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to each of these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents Label6 As Label
    Friend WithEvents txbPlanLayer As TextBox
    Friend WithEvents chbExcelDatabase As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents txbVerticalLayer As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnTendonLayer As Button
    Friend WithEvents btnVerticalIntersectLine As Button
    Friend WithEvents btnPlanGuideLine As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents btnVerticalGuideLine As Button
    Friend WithEvents chbXCoorAlongVertical As CheckBox
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txbTendonLayer As TextBox
    Friend WithEvents lblTendonLayers As Label
    Friend WithEvents lblLicense As Label

    Public fid_PTworks_pass As Integer
    Private TendonLayer_Prefix As String
    Private TendonLayer_Selected As String
    Private tendonlayer_prefix_no As Integer
    Private vertical_guideline As Entity
    Private vertical_intersecting_line_layer As String
    Private plan_guideline As Entity
    Private plan_intersecting_line_layer As String
    Private point_insertion_point As Point3d
    Private tendon_layers As String()
    Private tendon_count As Integer
    Private error_occured As Boolean
    Private intersection As Integer
    Private colIntersection As Point3dCollection
    Private intersecting_point As Point3d
    Private intersecting_point_try As Point2d
    Private offset_distance As Double
    Private offset_direction As String
    ''' <summary>
    ''' Visual Basic reads 10000 as the upper bound, so each of these arrays holds 10001 slots,
    ''' indexed 0 through 10000.
    ''' </summary>
    Private section_x_vert(10000) As Double
    Private section_x_plan(10000) As Double
    Private section_count_vert As Integer
    Private section_count_plan As Integer
    Private section_x_tolerance As Double = 1
    ''' <summary>
    ''' Declared without dimensions, so it stays Nothing until code allocates it with ReDim or New.
    ''' </summary>
    Private tendon_coord_to_excel As Double(,,,)
    Private max_plan As Integer = 10
    Private excelfile As String
    Private database_file As String
    Private excel_published As Boolean
    Private radius As Double = 57.5
    Private radius_tendons As Double()

    '''Public Sub to initialize the objects
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Skips the container when it was never created, and releases managed components only
            ' on an explicit Dispose call, where disposing is True.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base control is still released even if disposing the
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
