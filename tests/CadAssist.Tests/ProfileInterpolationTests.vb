Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist

''' <summary>Profile Interpolation (CAProxiProfile): the Profile_Interpolation form and its Publish Settings.</summary>
Public Class ProfileInterpolationTests

    Private Function NewPolyline(ParamArray points As Double()) As Polyline
        Dim pline As New Polyline()
        For i = 0 To points.Length - 1 Step 2
            pline.AddVertexAt(pline.NumberOfVertices, New Point2d(points(i), points(i + 1)), 0, 0, 0)
        Next
        Return pline
    End Function

    ''' <summary>A drawing with profile Y1 0,100 - 50,110.5 - 100,105.25, profile Y2 20,90 - 80,96.1 and a sample text; returns the sample.</summary>
    Private Function ProfileDrawing() As DBText
        Dim db = NewDrawing().Database
        AddLayers(db, "LEVELS")
        ' Position and AlignmentPoint are the same point, because a text justified right and top
        ' is placed by its alignment point. The π/2 rotation is what the settings later hold as
        ' "90".
        Dim sample As New DBText() With {.Layer = "LEVELS", .Height = 1.5, .Rotation = Math.PI / 2, .HorizontalMode = TextHorizontalMode.TextRight,
                                         .VerticalMode = TextVerticalMode.TextTop, .TextString = "100.00", .Position = New Point3d(0, -50, 0), .AlignmentPoint = New Point3d(0, -50, 0)}
        AddToModel(db, NewPolyline(0, 100, 50, 110.5, 100, 105.25), NewPolyline(20, 90, 80, 96.1), sample)
        Return sample
    End Function

    ''' <summary>Types the answers to the prompts, then clicks the button; returns the texts of the messages shown.</summary>
    Private Function Click(form As Form, button As String, Optional onForm As Action(Of Form) = Nothing, Optional typed As String() = Nothing) As List(Of String)
        ' The answers are queued before the click because the prompts are read while PerformClick
        ' runs. When no answers are given, an empty queue is used.
        TestSupport.Type(If(typed, {}))
        ' Each message loses everything up to its first ": ", which leaves its text without the
        ' title. A message with no ": " loses only its first character, since IndexOf gives -1 and
        ' -1 + 2 = 1.
        Return WithDialogs(Sub() Find(Of Button)(form, button).PerformClick(), onForm).Select(Function(m) m.Substring(m.IndexOf(": ") + 2)).ToList()
    End Function

    <Fact>
    Public Sub OK_writes_the_chainage_the_interpolated_levels_and_A1_at_each_master_point()
        Dim sample = ProfileDrawing()
        ' As CAProxiProfile does after its licence check.
        Dim form As New Profile_Interpolation()
        form.fid_Profile_works_pass = 6012
        form.Show()
        ' 25,105.25 lies on Y1's first segment (100 + 10.5 * 25 / 50 = 105.25), so this pick
        ' selects Y1.
        Click(form, "btnProfileY1", typed:={"25,105.25"})
        ' 50,93.05 lies on Y2 (90 + 6.1 * 30 / 60 = 93.05), so this pick selects Y2.
        Click(form, "btnProfileY2", typed:={"50,93.05"})
        ' An empty answer selects nothing, which leaves txbProfileY3 empty, as the next assertion
        ' shows.
        Click(form, "btnProfileY3", typed:={""})
        Assert.Equal({"Selected", "Selected", ""}, {"txbProfileY1", "txbProfileY2", "txbProfileY3"}.Select(Function(n) Find(Of TextBox)(form, n).Text))
        ' A1 is one fixed value written at every point. With precision 0 it appears as 13 (12.6
        ' rounded).
        Find(Of TextBox)(form, "txbA1").Text = "12.6"

        ' Publish Settings: the text settings read from the sample text, offsets and precisions typed.
        Click(form, "btnSettings", Sub(settings)
                                       ' The sample is picked by typing its handle in hexadecimal
                                       ' before Button4 is clicked. The assertion after the dialog
                                       ' shows that its layer, height, rotation and justification
                                       ' became the settings.
                                       TestSupport.Type(sample.Handle.Value.ToString("X"))
                                       Find(Of Button)(settings, "Button4").PerformClick()
                                       ' Each item is numbered and the items are grouped by index
                                       ' \ 2, which pairs each name with the value after it. For
                                       ' example, ("X", 0) and ("-5", 1) form group 0 and set
                                       ' txbOffsetX to -5.
                                       For Each pair In {"X", "-5", "Y1", "0", "Y2", "5", "Y3", "10", "A1", "15", "A2", "20"}.Select(Function(v, i) Tuple.Create(v, i)).GroupBy(Function(t) t.Item2 \ 2)
                                           Find(Of TextBox)(settings, "txbOffset" & pair.First().Item1).Text = pair.Last().Item1
                                       Next
                                       ' Precisions X 1, Y1 2, Y2 3 and A1 0 produce "25.0",
                                       ' "105.25", "90.508" and "13" in the expected texts. Y3 is
                                       ' never picked, so it needs no precision.
                                       Find(Of ComboBox)(settings, "cmbPrecisionX").SelectedItem = "1"
                                       Find(Of ComboBox)(settings, "cmbPrecisionY1").SelectedItem = "2"
                                       Find(Of ComboBox)(settings, "cmbPrecisionY2").SelectedItem = "3"
                                       Find(Of ComboBox)(settings, "cmbPrecisionA1").SelectedItem = "0"
                                       Find(Of Button)(settings, "btnOK").PerformClick()
                                   End Sub)
        ' The rotation is stored in degrees: π/2 read from the sample becomes "90".
        Assert.Equal({"LEVELS", "1.5", "90", "Right", "Top"}, {Cad_Assist.My.MySettingsProperty.Settings.PISet_TextLayer, Cad_Assist.My.MySettingsProperty.Settings.PISet_TextHeight, Cad_Assist.My.MySettingsProperty.Settings.PISet_Rotation, Cad_Assist.My.MySettingsProperty.Settings.PISet_JustifyHori, Cad_Assist.My.MySettingsProperty.Settings.PISet_JustifyVert})

        ' The three answers pick the master points, and the empty answer ends the prompt. No
        ' message appears, and the form is disposed after writing.
        Assert.Empty(Click(form, "btnOK", typed:={"25,0", "60,0", "90.26,-10", ""}))
        Assert.True(form.IsDisposed)

        ' Y1 at 25: 100 + 10.5 * 25 / 50; at 60: 110.5 - 5.25 * 10 / 50; at 90.26: 110.5 - 5.25 * 40.26 / 50 = 106.2727.
        ' Y2 at 25: 90 + 6.1 * 5 / 60 = 90.5083; at 60: 90 + 6.1 * 40 / 60 = 94.0667; at 90.26 beyond its end: no text.
        Dim expected = {"25.0 @25,-5", "105.25 @25,0", "90.508 @25,5", "13 @25,15",
                        "60.0 @60,-5", "109.45 @60,0", "94.067 @60,5", "13 @60,15",
                        "90.3 @90.26,-15", "106.27 @90.26,-10", "13 @90.26,5"}
        ' These are all texts except the sample, in the order they were added. The ordered
        ' comparison requires that X, Y1, Y2 and A1 are written in that order at each point. Each
        ' text sits at the picked Y plus its offset; at 90.26,-10 the X text lands at -15 and A1
        ' at 5.
        Dim texts = ModelEntities(sample.Database).OfType(Of DBText)().Where(Function(t) t.ObjectId <> sample.ObjectId).ToList()
        ' Coordinates are rounded to 6 places so that floating-point noise cannot break the string
        ' comparison.
        Assert.Equal(expected, texts.Select(Function(t) t.TextString & " @" & Math.Round(t.AlignmentPoint.X, 6) & "," & Math.Round(t.AlignmentPoint.Y, 6)))
        For Each t In texts
            ' 1.5708 is π/2 rounded to 4 places. Every written level repeats the sample's layer,
            ' height, rotation and justification.
            Assert.Equal({"LEVELS", "1.5", "1.5708", "TextRight", "TextTop"}, {t.Layer, t.Height.ToString(), Math.Round(t.Rotation, 4).ToString(), t.HorizontalMode.ToString(), t.VerticalMode.ToString()})
        Next
    End Sub

    <Fact>
    Public Sub Publish_Settings_refuses_non_numeric_offsets_heights_and_rotations_and_texts_it_cannot_read()
        Dim sample = ProfileDrawing()
        Dim settings As New Profile_Settings()
        settings.Show()
        ' The stored Y2 offset is captured so the test can show that the refused OK saves nothing.
        Dim before = Cad_Assist.My.MySettingsProperty.Settings.PISet_OffsetY2
        Find(Of TextBox)(settings, "txbOffsetY2").Text = "5M"
        Find(Of TextBox)(settings, "txbTextHeight").Text = "-1"
        Find(Of TextBox)(settings, "txbRotation").Text = "right"
        ' A single OK reports all three refusals: offsets first, then rotation, then height.
        Assert.Equal({"Please provide Numeric value only as offset distances.", "Please provide Numeric value as Rotation angle.", "Please provide positive value as Text Height."}, Click(settings, "btnOK"))
        ' After refusing, the dialog stays open for correction.
        Assert.True(settings.Visible)
        Assert.Equal(before, Cad_Assist.My.MySettingsProperty.Settings.PISet_OffsetY2)

        ' 50,110.5 is a vertex of Y1, so the pick finds a polyline instead of a text.
        Assert.Equal({"Please select a Text only."}, Click(settings, "Button4", typed:={"50,110.5"}))
        Using tr = sample.Database.TransactionManager.StartTransaction()
            ' Setting the sample's vertical mode to TextBase gives it a justification the dialog
            ' refuses, as the next assertion shows.
            DirectCast(tr.GetObject(sample.ObjectId, OpenMode.ForWrite), DBText).VerticalMode = TextVerticalMode.TextBase
            tr.Commit()
        End Using
        Assert.Equal({"Please select a text having compatible ""Justify Properties"""}, Click(settings, "Button4", typed:={sample.Handle.Value.ToString("X")}))
        settings.Close()
    End Sub

End Class
