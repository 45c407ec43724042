Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>
''' The gear dialog and the gear it draws, on a part of the SolidWorks stand-in that
''' ConnectToSW handed to the add-in (the licence refuses it, as it must).
''' </summary>
Public Class GearTests
    ''' <summary>
    ''' One add-in host per test instance; xUnit builds a new instance for every test, so no sketch
    ''' or feature carries over from one test to the next.
    ''' </summary>
    Private ReadOnly app As New SldWorks()
    Private ReadOnly part As ModelDoc2
    ''' <summary>
    ''' Setup.ini is looked up next to the add-in assembly, the same place the dialog reads its
    ''' defaults from and saves the last input to.
    ''' </summary>
    Private ReadOnly iniPath As String = Path.Combine(Path.GetDirectoryName(GetType(TeldaNor.SwAddin).Assembly.Location), "Setup.ini")

    ''' <summary>
    ''' Deleting Setup.ini first makes every test start from the dialog's fallback values, and lets
    ''' a test prove nothing was saved by the ini's absence. The Front Plane is preselected because
    ''' a run refuses to draw without a selected plane.
    ''' </summary>
    Public Sub New()
        File.Delete(iniPath)
        Call New TeldaNor.SwAddin().ConnectToSW(app, 1)
        part = app.NewPart()
        part.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Searches nested containers too; indexing the first match throws if no control has that name,
    ''' so a renamed control fails loudly.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ' Opens the dialog, enters the values, clicks 実行 and returns the messages shown.
    Private Function Run(ByVal m As String, ByVal z As String, ByVal a As String, ByVal depth As String, ByVal extrude As Boolean,
                         Optional ByRef stillOpen As Boolean = False) As List(Of String)
        ' The message-box closer is created before the form, so any box shown while the click runs
        ' is closed and its text kept instead of blocking the test.
        Using boxes As New MessageBoxes(), form As New TeldaNor.CreateGearForm()
            form.Show()
            Dim combo = Find(Of ComboBox)(form, "ComboBox_m")
            ' FindStringExact gives -1 when no item matches, which leaves the combo with no module
            ' selected; the empty-module rule test relies on that.
            combo.SelectedIndex = combo.FindStringExact(m)
            Find(Of TextBox)(form, "TextBox_z").Text = z
            Find(Of TextBox)(form, "TextBox_a").Text = a
            Find(Of TextBox)(form, "TextBox_extrude").Text = depth
            Find(Of CheckBox)(form, "CheckBox_extrude").Checked = extrude
            Find(Of Button)(form, "Button2").PerformClick()
            ' Read before Using disposes the form: a successful run hides the dialog, and a
            ' refused run leaves it open.
            stillOpen = form.Visible
            Return boxes.Texts
        End Using
    End Function

    Private ReadOnly Property Drawn As List(Of SketchSegment)
        Get
            ' Only the first sketch feature is examined. When there is none, an empty list is
            ' returned, so tests that expect nothing drawn can assert Empty.
            Dim sketch = part.Features.FirstOrDefault(Function(f) f.TypeName = "ProfileFeature")
            Return If(sketch Is Nothing, New List(Of SketchSegment), sketch.Sketch.Segments)
        End Get
    End Property

    Private Function ArcsOfRadius(ByVal metres As Double) As Integer
        ' Construction arcs, such as the pitch circle, are excluded. The radius is in metres, with
        ' a 1e-9 tolerance: m=2, z=20 gives a tip radius of 20+2 = 22 mm (0.022) and a root radius
        ' of 20-2.5 = 17.5 mm (0.0175).
        Return Drawn.OfType(Of SketchArc).Count(Function(arc) Not arc.ConstructionGeometry AndAlso Math.Abs(arc.Radius - metres) < 0.000000001)
    End Function

    ' DrawGear.csv: the LINE rows, then the ARC rows, then BSPLINE blocks whose headers name their point counts.
    Private Shared Sub AssertDrawGearCsv(ByVal lines As Integer, ByVal arcs As Integer, ByVal splines As Integer)
        ' Each BSPLINE header is followed by its point rows, and each point row has exactly two
        ' fields.
        Dim rows = File.ReadAllLines(Path.Combine(Path.GetTempPath(), "DrawGear.csv"))
        Assert.All(rows.Take(lines), Sub(row) Assert.StartsWith("LINE,", row))
        Assert.All(rows.Skip(lines).Take(arcs), Sub(row) Assert.StartsWith("ARC,", row))
        ' For example, with 0 lines and 90 arcs the first spline header is row 90.
        Dim i = lines + arcs
        For spline = 1 To splines
            Dim points = CInt(rows(i).Split(","c)(1))
            Assert.Equal("BSPLINE", rows(i).Split(","c)(0))
            Assert.All(rows.Skip(i + 1).Take(points), Sub(row) Assert.Equal(2, row.Split(","c).Length))
            i += points + 1
        Next
        ' Ending exactly at the file length proves there are no trailing rows beyond the counted
        ' blocks.
        Assert.Equal(rows.Length, i)
    End Sub

    <Fact>
    Public Sub GearJob_DrawsTheProfileExtrudesItAndSavesTheInput()
        Dim stillOpen As Boolean
        ' m=2, z=20, pressure angle 20 and depth 10 are all valid, so the only message is the
        ' success text.
        Assert.Equal({"終了しました。"}, Run("2", "20", "20", "10", True, stillOpen))
        Assert.False(stillOpen)

        ' The pitch circle is the only construction arc. Its radius is m·z/2 = 20 mm.
        Dim pitch = Assert.Single(Drawn.OfType(Of SketchArc).Where(Function(arc) arc.ConstructionGeometry))
        Assert.Equal(0.02, pitch.Radius, 9)
        ' Each of the 20 teeth has two flank splines. The 40 lines appear because the 17.5 mm root
        ' lies inside the base circle (20·cos20° ≈ 18.79 mm).
        Assert.Equal(40, Drawn.OfType(Of SketchSpline).Count)
        Assert.Equal(20, ArcsOfRadius(0.022))
        Assert.Equal(20, ArcsOfRadius(0.0175))
        Assert.Equal(40, Drawn.OfType(Of SketchLine).Count)
        ' A depth of 10 mm shows up as 0.01 m on the single extrusion.
        Assert.Equal(0.01, Assert.Single(part.Features.Where(Function(f) f.TypeName = "Extrusion")).Depth, 9)

        Dim relations = part.Features.First(Function(f) f.TypeName = "ProfileFeature").Sketch.Relations
        ' Exactly two concentric relations pair the sketch origin with one other entity each.
        Assert.Equal(2, relations.Where(Function(r) r.Name = "sgCONCENTRIC" AndAlso r.Entities.Contains(part.Origin) AndAlso r.Entities.Length = 2).Count())
        ' The 20 tip arcs share one coradial relation and the 20 root arcs share another.
        Assert.Equal({20, 20}, relations.Where(Function(r) r.Name = "sgCORADIAL").Select(Function(r) r.Entities.Length))

        Dim ini = File.ReadAllLines(iniPath)
        Assert.Contains("m=2", ini)
        Assert.Contains("z=20", ini)
        Assert.Contains("a=20", ini)
        AssertDrawGearCsv(40, 40, 40)
        ' The log is read as code page 932 (Shift-JIS), so the Japanese labels compare correctly.
        Dim log = File.ReadAllText(Path.Combine(Path.GetTempPath(), "DrawGearLog.csv"), Text.Encoding.GetEncoding(932))
        Assert.Contains("モジュール,2", log)
        Assert.Contains("歯数,20", log)
    End Sub

    <Fact>
    Public Sub Dialog_ShowsSetupIniOrItsFallbacks_AndTheDiametersFollowEveryChange()
        Using form As New TeldaNor.CreateGearForm()
            form.Show()
            ' With no Setup.ini the fallbacks are m 1, a 20, z 20 and depth 2, with extrusion off.
            ' That gives a pitch diameter of 1·20 = 20 and a base diameter of 20·cos20° ≈ 18.79.
            Assert.Equal({"1", "20", "20", "2"}, {"ComboBox_m", "TextBox_a", "TextBox_z", "TextBox_extrude"}.Select(Function(n) Find(Of Control)(form, n).Text))
            Assert.False(Find(Of CheckBox)(form, "CheckBox_extrude").Checked)
            Assert.False(Find(Of TextBox)(form, "TextBox_extrude").Enabled)
            Assert.Equal("20", Find(Of Label)(form, "TextBox_pitch").Text)
            Assert.StartsWith("18.79", Find(Of Label)(form, "TextBox_Base").Text)

            Dim combo = Find(Of ComboBox)(form, "ComboBox_m")
            combo.SelectedIndex = combo.FindStringExact("2")
            ' The diameters update on every edit: m 2 gives 40, then z 30 gives 60, then a 25
            ' gives 60·cos25° ≈ 54.378.
            Assert.Equal("40", Find(Of Label)(form, "TextBox_pitch").Text)
            Find(Of TextBox)(form, "TextBox_z").Text = "30"
            Assert.Equal("60", Find(Of Label)(form, "TextBox_pitch").Text)
            Find(Of TextBox)(form, "TextBox_a").Text = "25"
            Assert.StartsWith("54.37", Find(Of Label)(form, "TextBox_Base").Text)

            ' Button1 closes the dialog without running.
            Find(Of Button)(form, "Button1").PerformClick()
            Assert.False(form.Visible)
        End Using

        ' The dialog reads these keys from the section. extrudeFlag=1 both ticks the extrude box
        ' and enables the depth box.
        File.WriteAllLines(iniPath, {"[Pririmex_SWInvGear]", "m=2.5", "a=25", "z=30", "extrudeVal=12", "extrudeFlag=1"})
        Using form As New TeldaNor.CreateGearForm()
            form.Show()
            Assert.Equal({"2.5", "25", "30", "12"}, {"ComboBox_m", "TextBox_a", "TextBox_z", "TextBox_extrude"}.Select(Function(n) Find(Of Control)(form, n).Text))
            Assert.True(Find(Of CheckBox)(form, "CheckBox_extrude").Checked)
            Assert.True(Find(Of TextBox)(form, "TextBox_extrude").Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' OnKeyPress and OnValidating are protected members of Control, so they are invoked through
    ''' reflection. The same args object is returned, so the caller can read the Handled or Cancel
    ''' value the form's handlers set on it.
    ''' </summary>
    Private Shared Function Raise(ByVal box As Control, ByVal handler As String, ByVal e As EventArgs) As EventArgs
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return e
    End Function

    <Fact>
    Public Sub Dialog_FiltersKeysAndChecksRangesOnLeavingABox()
        Using boxes As New MessageBoxes(), form As New TeldaNor.CreateGearForm()
            form.Show()
            Dim z = Find(Of TextBox)(form, "TextBox_z"), a = Find(Of TextBox)(form, "TextBox_a"), depth = Find(Of TextBox)(form, "TextBox_extrude")
            Dim refused = Function(box As TextBox, key As Char) CType(Raise(box, "OnKeyPress", New KeyPressEventArgs(key)), KeyPressEventArgs).Handled
            ' A key is refused when Handled comes back true. The tooth-count box takes digits
            ' only, the pressure-angle box also takes a point, and the depth box takes Backspace
            ' but not a point.
            Assert.Equal({False, True, True}, {refused(z, "7"c), refused(z, "."c), refused(z, "x"c)})
            Assert.Equal({False, True}, {refused(a, "."c), refused(a, "-"c)})
            Assert.Equal({False, True}, {refused(depth, ControlChars.Back), refused(depth, "."c)})

            Dim cancels = Function(box As TextBox, text As String)
                              box.Text = text
                              Return CType(Raise(box, "OnValidating", New CancelEventArgs()), CancelEventArgs).Cancel
                          End Function
            ' Ranges are checked on leaving a box: z 51 is refused, a 10.5 is refused, and depth
            ' accepts empty and 1000 but refuses 1001. Each refusal shows one message naming its
            ' field.
            Assert.Equal({False, True}, {cancels(z, "10"), cancels(z, "51")})
            Assert.Equal({False, True}, {cancels(a, "11"), cancels(a, "10.5")})
            Assert.Equal({False, False, True}, {cancels(depth, ""), cancels(depth, "1000"), cancels(depth, "1001")})
            Assert.Equal(3, boxes.Texts.Count)
            Assert.Contains("歯数", boxes.Texts(0))
            Assert.Contains("圧力角", boxes.Texts(1))
            Assert.Contains("押し出し", boxes.Texts(2))
        End Using
    End Sub

    <Fact>
    Public Sub Run_RefusesInputOutsideTheRules_WithItsMessageAndNothingDrawnOrSaved()
        ' Each case breaks exactly one rule: no module, 51 teeth, a pressure angle of 10, or a
        ' depth of 401. Each must produce one message naming its field, and the dialog must stay
        ' open.
        For Each rule In {({"", "20", "20", "10"}, "モジュール"), ({"2", "51", "20", "10"}, "歯数"), ({"2", "20", "10", "10"}, "圧力角"), ({"2", "20", "20", "401"}, "押し出し")}
            Dim stillOpen As Boolean
            Dim texts = Run(rule.Item1(0), rule.Item1(1), rule.Item1(2), rule.Item1(3), True, stillOpen)
            Assert.Contains(rule.Item2, Assert.Single(texts))
            Assert.True(stillOpen)
        Next
        Assert.Empty(Drawn)
        ' The constructor deleted Setup.ini, so its absence here shows that no refused run saved
        ' the input.
        Assert.False(File.Exists(iniPath))
    End Sub

    <Fact>
    Public Sub Run_WithDepthZeroTicked_DrawsWithoutExtruding()
        ' With extrusion ticked but a depth of 0, the profile is still drawn and no extrusion
        ' feature is made.
        Assert.Equal({"終了しました。"}, Run("1", "20", "20", "0", True))
        Assert.NotEmpty(Drawn)
        Assert.DoesNotContain(part.Features, Function(f) f.TypeName = "Extrusion")
    End Sub

    <Fact>
    Public Sub Run_WithTheRootOutsideTheBaseCircle_StartsFlanksOnTheRootAndDrawsNoLines()
        ' m=1, z=45: the root radius of 22.5-1.25 = 21.25 mm exceeds the base radius of
        ' 22.5·cos20° ≈ 21.14 mm. So the flanks begin on the root, no radial lines are needed, and
        ' the CSV holds 45 tip arcs, 45 root arcs and 90 splines.
        Assert.Equal({"終了しました。"}, Run("1", "45", "20", "2", False))
        Dim splines = Drawn.OfType(Of SketchSpline).ToList()
        Assert.Equal(90, splines.Count)
        Assert.All(splines, Sub(s) Assert.Equal(0.02125, Math.Sqrt(s.Points(0) ^ 2 + s.Points(1) ^ 2), 6))
        ' Every flank point, the first on the root included, lies on the involute of the base circle
        ' that leaves the tooth πm/2 thick on the pitch circle: φ ∓ inv θ(r) = ∓(π/2z + inv 20°)
        ' modulo the pitch angle.
        Dim rg = 22.5 * Math.Cos(Math.PI / 9), phase = Math.PI / 90 + Math.Tan(Math.PI / 9) - Math.PI / 9
        Assert.All(splines, Sub(s)
                                ' Spline points are stored as x, y, z triples, hence the step of
                                ' 3. The radius is converted to mm to match rg.
                                For k = 0 To s.Points.Length - 1 Step 3
                                    Dim r = 1000 * Math.Sqrt(s.Points(k) ^ 2 + s.Points(k + 1) ^ 2), phi = Math.Atan2(s.Points(k + 1), s.Points(k))
                                    Dim inv = Math.Tan(Math.Acos(rg / r)) - Math.Acos(rg / r)
                                    Assert.InRange(Math.Min(Math.Abs(Math.IEEERemainder(phi - inv + phase, Math.PI / 22.5)),
                                                            Math.Abs(Math.IEEERemainder(phi + inv - phase, Math.PI / 22.5))), 0, 0.000001)
                                Next
                            End Sub)
        Assert.Empty(Drawn.OfType(Of SketchLine))
        AssertDrawGearCsv(0, 90, 90)
    End Sub

    <Fact>
    Public Sub Run_WithFlanksCrossingBeforeTheTip_ShowsTheIntersectionAndDrawsNothing_AndTheNextRunDraws()
        Dim stillOpen As Boolean
        ' m=1, z=10 with a 45° pressure angle makes the flanks meet before the tip radius. The run
        ' reports the crossing, draws nothing and keeps the dialog open. The valid run that
        ' follows shows that no state is left behind.
        Assert.Contains("交差", Assert.Single(Run("1", "10", "45", "2", False, stillOpen)))
        Assert.True(stillOpen)
        Assert.Empty(Drawn)
        Assert.Equal({"終了しました。"}, Run("1", "20", "20", "2", False))
    End Sub

    <Fact>
    Public Sub Run_StopsWithoutAPlaneOrOnGeometryInTheActiveSketch_NeitherExtrudingNorReportingSuccess()
        Dim stillOpen As Boolean
        ' Clearing the selection removes the preselected plane, so the plane check refuses the
        ' run.
        part.ClearSelection2(True)
        Assert.Equal({"平面が選択されていません"}, Run("2", "20", "20", "10", True, stillOpen))
        Assert.True(stillOpen)
        Assert.Empty(Drawn)

        part.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        ' An active sketch that already holds a line makes the run stop. The single segment left
        ' afterwards is that line, and no extrusion follows.
        part.InsertSketch2(True)
        part.SketchManager.CreateLine(0, 0, 0, 0.01, 0, 0)
        Assert.Equal({"スケッチ内に既存要素があるため作図は中止します"}, Run("2", "20", "20", "10", True, stillOpen))
        Assert.True(stillOpen)
        Assert.Single(Drawn)
        Assert.DoesNotContain(part.Features, Function(f) f.TypeName = "Extrusion")
    End Sub

    <Fact>
    Public Sub Run_WithASketchPointSelected_OffsetsEveryArcAndThePitchCircleToIt()
        part.InsertSketch2(True)
        ' Selecting a point at (10 mm, 5 mm) moves the gear's centre there. 41 arcs are expected:
        ' 20 tip arcs, 20 root arcs and the pitch circle, all centred on the point.
        part.SketchManager.CreatePoint(0.01, 0.005, 0).Select(False)
        Assert.Equal({"終了しました。"}, Run("2", "20", "20", "2", False))
        Dim arcs = Drawn.OfType(Of SketchArc).ToList()
        Assert.Equal(41, arcs.Count)
        Assert.All(arcs, Sub(arc) Assert.Equal({0.01, 0.005}, arc.Center.Take(2).Select(Function(c) Math.Round(c, 9))))
        Assert.Equal(0.02, arcs.Single(Function(arc) arc.ConstructionGeometry).Radius, 9)
    End Sub
End Class
