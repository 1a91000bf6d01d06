' Holds the designer-side partial of a Windows Forms form that imports AutoCAD geometry and
' database types, and declares the form's shared state: tendon layer names, guideline entities,
' section coordinate buffers and multidimensional result arrays for coordinates, elongations and
' cable lengths. The constructor builds the controls, and Dispose releases the designer component
' container before the base form cleans up. Every field here is instance-level, so any member of
' the partial class can read and write it.
Option Explicit On


Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry

Imports System
Imports System.Diagnostics
Imports System.Net.Mail

Imports Cad_Assist.ApplicationServices
Imports Cad_Assist.Autocad


Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing.Text
Imports System.Drawing


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally ensures the base Dispose still runs even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit dispose, not during finalization, and
            ' only if a container was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers in the class attach to this label with Handles clauses.
    ''' </summary>
    Friend WithEvents lbl_Not1 As System.Windows.Forms.Label

    Public fid_PTworks_pass As Integer

    Dim TendonLayer_Prefix As String
    Dim TendonLayer_Selected As String
    Dim tendonlayer_prefix_no As Integer
    Dim vertical_guideline As Entity
    Dim vertical_intersecting_line_layer As String
    Dim plan_guideline As Entity
    Dim plan_intersecting_line_layer As String
    ''' <summary>
    ''' VB bounds are upper indices, so this holds 21 entities (0–20), and index max_plan (20) is in
    ''' range.
    ''' </summary>
    Dim custom_plan_guideline_multiple(20) As Entity
    Dim point_insertion_point As Point3d
    Dim tendon_layers() As String
    Dim tendon_count As Integer
    Dim error_occured As Boolean
    Dim intersection As Integer
    Dim colIntersection As Point3dCollection
    Dim intersecting_point As Point3d
    Dim intersecting_point_try As Point2d

    Dim offset_distance As Double
    Dim offset_direction As String

    ''' <summary>
    ''' Fixed size of 10001 slots; an index above 10000 throws IndexOutOfRangeException.
    ''' </summary>
    Dim section_x_vert(10000) As Double
    Dim section_x_plan(10000) As Double

    Dim section_count_vert As Integer
    Dim section_count_plan As Integer

    ''' <summary>
    ''' Field initializers like this run before the constructor body, so the value is set before
    ''' InitializeComponent.
    ''' </summary>
    Dim section_x_tolerance As Double = 1

    Const section_allowed_spacing As Double = 250
    ''' <summary>
    ''' Declared without bounds, these arrays stay Nothing until ReDim sizes them, and indexing
    ''' earlier throws NullReferenceException.
    ''' </summary>
    Dim tendon_coord_to_excel(,,,) As Double
    Dim tendon_coord_to_excel_plan_new(,,,,) As Double
    Dim tendon_coord_to_excel_plan_opposite(,,,,) As Double
    Dim tendon_coord_to_excel_custom_plan_new(,,,,) As Double
    Dim tendon_coord_to_excel_custom_plan_opposite(,,,,) As Double


    Dim custom_plan_section_lines(,,,) As Double

    Dim custom_start_point() As Point3d
    Dim no_of_custom_plans As Integer
    Dim max_plan As Integer = 20

    Dim excelfile As String
    Dim database_file As String
    Dim excel_published As Boolean


    ' Plan Profile Declaration
    Dim radius As Double = 57.5
    Dim radius_tendons() As Double
    Dim plan_insertion_point As Point3d
    Dim radius_plan() As Double
    Dim no_of_plans As Integer
    Dim plan_profile_generated As Boolean
    Dim plan_offset_distance As Double
    Dim plan_offset_direction As String
    Dim plan_both_side As Boolean
    Dim plan_guide_line_layer As String
    Dim max_plan_offset As Double

    Dim plan_section_lines(,,,) As Double
    Dim mu As Double
    Dim kw As Double
    Dim Eps As Double
    Dim jacking_stress As Double

    Dim elongation(,,,) As Double
    Dim cable_length_out(,,) As Double

    Dim elongation_plan_new(,,,,) As Double
    Dim cable_length_out_plan_new(,,,) As Double

    Dim elongation_plan_new_opposite(,,,,) As Double
    Dim cable_length_out_plan_new_opposite(,,,) As Double

    Dim elongation_custom_plan_new(,,,,) As Double
    Dim cable_length_out_custom_plan_new(,,,) As Double

    Dim elongation_custom_plan_new_opposite(,,,,) As Double
    Dim cable_length_out_custom_plan_new_opposite(,,,) As Double


#Region "For multiple forms open"
    Dim drag As Boolean
    Dim mousex As Integer
    Dim mousey As Integer

    Dim start_count As Integer
#End Region

    Dim CHEMIN As String

    ''' <summary>
    ''' InitializeComponent must run first, because it creates the controls such as lbl_Not1 that
    ''' other code expects to exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
