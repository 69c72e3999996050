Imports System.Reflection
Imports Fenritia.Civil3D
Imports Fenritia.Civil3D.Controls

''' <summary>
''' These tests exercise the slope/elevation control through its text boxes and pick buttons, and
''' the site, alignment and profile combo boxes.
''' </summary>
Public Class ControlsTests

    <Fact>
    Public Sub SlopeElevationLinksWidthSlopeAndElevation()
        Dim c As New SlopeElevationControl With {.BaseElevation = 100}
        ' The elevation 99.76 = 100 − 0.02 × 12 shows the distance starts at 12.
        c.Slope = -0.02
        Assert.Equal(99.76, c.Elevation, 9)
        c.Method = CurbReturn.ElevationMethodEnum.ByElevation
        ' In ByElevation mode, typing the elevation recomputes the slope: (100.6 − 100) / 12 =
        ' 0.05.
        Ui.TypeIn(c, "ElevEdit", "100.6")
        Assert.Equal(0.05, c.Slope, 9)
        ' Changing the distance keeps the fixed elevation 100.6 and recomputes the slope: 0.6 / 20
        ' = 0.03.
        Ui.TypeIn(c, "DistanceEdit", "20")
        Assert.Equal(20.0, c.Distance)
        Assert.Equal(100.6, c.Elevation, 9)
        Assert.Equal(0.03, c.Slope, 9)

        Assert.Equal({"Error: You must enter a number."}, MessagesFrom(Sub() Ui.TypeIn(c, "SlopeEdit", "abc")))
        Assert.Equal({"Error: You must enter a number."}, MessagesFrom(Sub() Ui.TypeIn(c, "DistanceEdit", "12x")))
        Assert.Equal(0.03, c.Slope, 9)
        Assert.Equal(20.0, c.Distance)
    End Sub

    <Fact>
    Public Sub PicksSlopeElevationAndWidthInTheDrawing()
        OpenDrawing("")
        Dim c As New SlopeElevationControl With {.BaseElevation = 100}
        Dim f As New Form
        f.Controls.Add(c)
        f.Show()
        ' The end point on the start point in plan is refused and asked again; the ground then falls
        ' 0.1 over 8. Each box left as it shows its picked value keeps the exact value.
        Answer("0,0,10", "0,0,5", "8,0,9.9")
        Ui.Find(c, "SlopeButton").PerformClick()
        Ui.TypeIn(c, "SlopeEdit", Ui.Find(c, "SlopeEdit").Text)
        ' From (0,0,10) to (8,0,9.9) the slope is −0.1 / 8 = −0.0125, giving 100 − 0.0125 × 12 =
        ' 99.85 at the distance of 12.
        Assert.Equal(-0.0125, c.Slope, 9)
        Assert.Equal(99.85, c.Elevation, 9)

        c.Method = CurbReturn.ElevationMethodEnum.ByElevation
        ' A picked point's Z becomes the elevation, and the slope follows over the unchanged
        ' distance of 12.
        Answer("5,5,101.456")
        Ui.Find(c, "ElevButton").PerformClick()
        Ui.TypeIn(c, "ElevEdit", Ui.Find(c, "ElevEdit").Text)
        Assert.Equal(101.456, c.Elevation, 9)
        Assert.Equal(1.456 / 12, c.Slope, 9)

        ' The distance is measured in plan, so the two Z values are ignored: the distance from
        ' (1,1) to (2,2) is √2, while the elevation stays 101.456 and the slope becomes 1.456 /
        ' √2.
        Answer("1,1,0", "2,2,7")
        Ui.Find(c, "PickButton").PerformClick()
        Ui.TypeIn(c, "DistanceEdit", Ui.Find(c, "DistanceEdit").Text)
        Assert.Equal(Math.Sqrt(2), c.Distance, 9)
        Assert.Equal(1.456 / Math.Sqrt(2), c.Slope, 9)
        Assert.True(f.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub RightToLeftMirrorsTheRows()
        Dim c As New SlopeElevationControl With {.RightToLeft = RightToLeft.Yes}
        Dim radio = Ui.Find(c, "ElevRadio"), edit = Ui.Find(c, "ElevEdit"), button = Ui.Find(c, "ElevButton")
        Dim label = Ui.Find(c, "DistanceLabel"), dist = Ui.Find(c, "DistanceEdit"), pick = Ui.Find(c, "PickButton")
        ' In right-to-left layout each row reads from the right: radio or label, then the box,
        ' then the button.
        Assert.True(button.Left < edit.Left AndAlso edit.Left < radio.Left)
        Assert.True(pick.Left < dist.Left AndAlso dist.Left < label.Left)
        ' DistanceEdit sits inside DistanceControl1, so its Left is relative to that container;
        ' adding the two keeps both boxes in one column.
        Assert.Equal(edit.Left, Ui.Find(c, "DistanceControl1").Left + dist.Left)
        ' Tab follows the reading order, from the right, the slope row first.
        Assert.True(radio.TabIndex < edit.TabIndex AndAlso edit.TabIndex < button.TabIndex)
        Assert.True(Ui.Find(c, "SlopeButton").TabIndex < radio.TabIndex)
        Assert.Equal(HorizontalAlignment.Right, edit.TextAlign)

        c.RightToLeft = RightToLeft.No
        ' Switching back restores left-to-right order, while the tab order stays radio, box,
        ' button.
        Assert.True(radio.Left < edit.Left AndAlso edit.Left < button.Left)
        Assert.True(label.Left < dist.Left AndAlso dist.Left < pick.Left)
        Assert.Equal(edit.Left, Ui.Find(c, "DistanceControl1").Left + dist.Left)
        Assert.True(radio.TabIndex < edit.TabIndex AndAlso edit.TabIndex < button.TabIndex)
    End Sub

    <Fact>
    Public Sub CombosListSitesRoadwaysAndProfilesByName()
        ' The added Uptown site, the case-changed curb-return alignment, Elm Road and a second
        ' profile on Main Street test the sorting and filtering below.
        OpenDrawing("<AeccSite handle='20' name='Uptown'/>" & CrossingRoadways.Replace("Main Street FG", "Main Street XG") &
            "<AeccAlignment handle='15' owner='10' name='CURB RETURN Main Street-2'><Tangent start='0,0' end='9,9'/></AeccAlignment>" &
            "<AeccAlignment handle='16' owner='10' name='Elm Road'><Tangent start='0,0' end='0,9'/></AeccAlignment>" &
            "<AeccProfile handle='17' owner='11' name='Main Street EG'><PVI station='0' elevation='99'/></AeccProfile>")
        Dim sites As New SiteComboBox With {.Document = Utilities.GetAeccApplication().ActiveDocument}
        ' Sites are listed sorted by name.
        Assert.Equal({"Downtown", "Uptown"}, Ui.Names(sites))

        Dim roads As New AlignmentComboBox
        ' The filter drops "CURB RETURN Main Street-2" even though its letters differ in case, so
        ' wildcard matching here ignores case.
        roads.FilterList.Add("Curb Return*")
        roads.CurrentSite = sites.Items(0)
        Assert.Equal({"Elm Road", "Main Street", "Oak Avenue"}, Ui.Names(roads))

        ' Items(1) is Main Street, and its profiles come sorted, EG before XG.
        Dim profiles As New ProfileComboBox With {.Alignment = roads.Items(1)}
        Assert.Equal({"Main Street EG", "Main Street XG"}, Ui.Names(profiles))
    End Sub

End Class

''' <summary>Reaches the controls inside a form or user control by name, as a user would.</summary>
Public Module Ui

    ''' <summary>
    ''' The result is Object, so callers bind late to whatever control type is found; a missing name
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Function Find(ByVal owner As Control, ByVal name As String) As Object
        Return owner.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Types the text into the box and leaves it.</summary>
    Public Sub TypeIn(ByVal owner As Control, ByVal name As String, ByVal text As String)
        Dim box As Control = Find(owner, name)
        box.Text = text
        ' OnLeave is protected, so it is called by reflection; it raises Leave as if focus had
        ' moved on, which runs the box's validation without a real focus change.
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    Public Function Names(ByVal combo As ComboBox) As String()
        ' Each item's Name is read late-bound, so every item must expose a Name member.
        Return combo.Items.Cast(Of Object)().Select(Function(i) CStr(i.Name)).ToArray()
    End Function

End Module
