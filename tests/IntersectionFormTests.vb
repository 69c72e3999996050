Imports System.Runtime.ExceptionServices
Imports Fenritia.Civil3D
Imports Fenritia.Civil3D.Forms

''' <summary>
''' Each test opens a live IntersectionForm through Dialog, asserts on its controls from inside the
''' Shown callback, and then checks the results the form exposes after it closes.
''' </summary>
Public Class IntersectionFormTests

    ''' <summary>Shows the dialog on the drawing and runs the action once it is shown; the dialog
    ''' is cancelled if the action leaves it open.</summary>
    Private Shared Function Dialog(ByVal xml As String, ByVal action As Action(Of IntersectionForm)) As IntersectionForm
        ' The drawing must be open before the form is created, because the alignments, profiles
        ' and base elevations the tests read are already in place when Shown fires.
        OpenDrawing(xml)
        Dim form As New IntersectionForm
        ' An exception thrown inside the Shown handler would surface in the dialog's message loop
        ' rather than in the test. It is captured here and rethrown after ShowDialog returns,
        ' which keeps the original stack trace.
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim shown As Boolean = False
        AddHandler form.Shown,
            Sub()
                ' Mono raises Shown again each time the form is shown after a Hide.
                If shown Then Return
                shown = True
                Try
                    action(form)
                Catch ex As Exception
                    failure = ExceptionDispatchInfo.Capture(ex)
                End Try
                ' Without this close, an action that neither clicks OK nor cancels would leave
                ' ShowDialog blocked forever. An action that already set a result, such as a
                ' successful OK click, is left alone.
                If form.DialogResult = DialogResult.None Then form.Close()
            End Sub
        form.ShowDialog()
        ' The exception is rethrown only after the dialog has closed, so a failed assertion never
        ' leaves a modal form behind.
        If failure IsNot Nothing Then failure.Throw()
        Return form
    End Function

    ''' <summary>Primary and secondary base elevations of the corner.</summary>
    Private Shared Function Bases(ByVal form As Form, ByVal corner As String) As Double()
        ' Values are rounded to 9 places so the exact array comparisons in the tests are not upset
        ' by floating-point noise; for example, 100 + 0.02 * 163 computed as a double can differ
        ' from 103.26 in its last bits.
        Return {Math.Round(Ui.Find(form, corner & "PrimarySlopeElev").BaseElevation, 9),
                Math.Round(Ui.Find(form, corner & "SecondarySlopeElev").BaseElevation, 9)}
    End Function

    Private Shared Function Locations(ByVal form As IntersectionForm) As String()
        ' Reduces each selected corner to the text of its Location, so tests can compare which
        ' corners were chosen and in what order.
        Return form.SelectedCurbReturns.Cast(Of CurbReturn.CurbReturnParameters)().Select(Function(p) p.Location.ToString()).ToArray()
    End Function

    Private Shared Function Click(ByVal form As Form, ByVal button As String) As List(Of String)
        ' Returns whatever MessagesFrom collects while the click runs, so a refusal shows up as
        ' its message text and a clean click as an empty list.
        Return MessagesFrom(Sub() Ui.Find(form, button).PerformClick())
    End Function

    ' Main Street: y = 200, 100 + 0.02 * station; Oak Avenue: x = 200, 106 - 0.01 * station.
    ' Radius 25, width 12: the north-west kerb lines y = 212 and x = 188 meet the arc at (163,212),
    ' Main station 163, and (188,237), Oak station 237; the bases are the centreline elevations there.
    <Fact>
    Public Sub OpensOnTheRoadwaysWithFourCornersFromTheFillet()
        ' Worked from the comment above: UpperLeft primary is 100 + 0.02 * 163 = 103.26 and its
        ' secondary is 106 - 0.01 * 237 = 103.63. The east corners use Main station 237 (104.74)
        ' and the south corners use Oak station 163 (104.37).
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                Assert.Equal("Main Street", Ui.Find(f, "Alignment1Combo").Text)
                Assert.Equal("Main Street FG", Ui.Find(f, "Profile1Combo").Text)
                Assert.Equal("Oak Avenue", Ui.Find(f, "Alignment2Combo").Text)
                Assert.Equal("Oak Avenue FG", Ui.Find(f, "Profile2Combo").Text)
                For Each corner In {"UpperLeft", "UpperRight", "LowerLeft", "LowerRight"}
                    Assert.True(Ui.Find(f, corner & "Check").Checked)
                Next
                Assert.Equal({103.26, 103.63}, Bases(f, "UpperLeft"))
                Assert.Equal({104.74, 103.63}, Bases(f, "UpperRight"))
                Assert.Equal({103.26, 104.37}, Bases(f, "LowerLeft"))
                Assert.Equal({104.74, 104.37}, Bases(f, "LowerRight"))
                ' OK is clicked inside the action, so DialogResult becomes OK and Dialog does not
                ' close the form as cancelled.
                Click(f, "OKButton")
            End Sub)
        Assert.Equal(DialogResult.OK, form.DialogResult)
        ' All four corners come back, in this fixed order.
        Assert.Equal({"MainLeftSecondaryLeft", "MainLeftSecondaryRight", "MainRightSecondaryLeft", "MainRightSecondaryRight"}, Locations(form))
    End Sub

    <Fact>
    Public Sub OneRoadwayIsRefused()
        Dim ok As Boolean = True
        ' The dialog is opened inside MessagesFrom because the error is raised while the form
        ' loads, before the action runs. The replacement is anchored on the closing quote, so only
        ' the alignment named exactly Oak Avenue is renamed.
        Dim texts = MessagesFrom(Sub() Dialog(CrossingRoadways.Replace("Oak Avenue'", "Curb Return Oak'"),
                                              Sub(f) ok = Ui.Find(f, "OKButton").Enabled))
        Assert.Equal({"Error: There must be at least two alignments defined in the selected site."}, texts)
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub SideControlsFeedTheCornerParameters()
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                Dim primary As Control = Ui.Find(f, "UpperLeftPrimarySlopeElev"), secondary As Control = Ui.Find(f, "UpperLeftSecondarySlopeElev")
                ' The primary side is switched to Elevation before typing, so ElevEdit is the
                ' value that counts; the secondary side stays in slope mode.
                Ui.Find(primary, "ElevRadio").PerformClick()
                Ui.TypeIn(primary, "ElevEdit", "103.5")
                Ui.TypeIn(secondary, "DistanceEdit", "10")
                Ui.TypeIn(secondary, "SlopeEdit", "-0.05")
                Click(f, "OKButton")
            End Sub)
        Dim p As CurbReturn.CurbReturnParameters = form.SelectedCurbReturns(0)
        Assert.Equal(CurbReturn.ElevationMethodEnum.ByElevation, p.PrimaryElevationMethod)
        Assert.Equal(CurbReturn.ElevationMethodEnum.BySlope, p.SecondaryElevationMethod)
        ' The primary width stays at the default 12 and the secondary width is the typed distance
        ' 10. Each elevation parameter holds an elevation or a slope according to that side's
        ' method.
        Assert.Equal({103.5, 12, -0.05, 10}, {p.PrimaryElevationParameter, p.PrimaryWidth, p.SecondaryElevationParameter, p.SecondaryWidth})
    End Sub

    ' The elevation a side shows in slope mode is the one the curb return is created with, and a
    ' switch to Elevation with nothing typed keeps it.
    <Fact>
    Public Sub ShownElevationIsTheCreatedOneAndSurvivesAMethodSwitch()
        Dim shown As Double() = Nothing
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                Dim primary = Ui.Find(f, "UpperLeftPrimarySlopeElev"), secondary = Ui.Find(f, "UpperLeftSecondarySlopeElev")
                ' Only the secondary side switches to Elevation, with nothing typed, so the test
                ' checks both a slope-mode value and a switched value against the same
                ' computation.
                Ui.Find(secondary, "ElevRadio").PerformClick()
                shown = {primary.Elevation, secondary.Elevation}
                Click(f, "OKButton")
            End Sub)
        ' Each shown value sits 0.24 below its base from the first test, which are 103.26 and
        ' 103.63.
        Assert.Equal(103.02, shown(0), 6) : Assert.Equal(103.39, shown(1), 6)
        Dim cr As New CurbReturn
        ' Recomputes the first selected corner independently from the alignments and profiles the
        ' form chose, so the shown elevations are checked against the curb return that would be
        ' built.
        cr.Compute(New CurbReturn.IntersectionRoadway With {.Alignment = form.PrimaryAlignment, .Profile = form.PrimaryProfile},
                   New CurbReturn.IntersectionRoadway With {.Alignment = form.SecondaryAlignment, .Profile = form.SecondaryProfile},
                   form.SelectedCurbReturns(0))
        Assert.Equal(shown(0), cr.CurveData.StartElevation, 6)
        Assert.Equal(shown(1), cr.CurveData.EndElevation, 6)
    End Sub

    ' Radius 30: arc centre (158,242), ends (158,212) at Main station 158 and (188,242) at Oak station 242.
    <Fact>
    Public Sub RadiusBoxRecomputesItsCornerAndOkRefusesNoRadius()
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                ' Typing a radius recomputes only its own corner. UpperLeft moves to stations 158
                ' and 242 (100 + 0.02 * 158 = 103.16 and 106 - 0.01 * 242 = 103.58), while
                ' UpperRight keeps its values.
                Ui.TypeIn(f, "UpperLeftRadius", "30")
                Assert.Equal({103.16, 103.58}, Bases(f, "UpperLeft"))
                Assert.Equal({104.74, 103.63}, Bases(f, "UpperRight"))
                ' A zero radius is reported as soon as it is typed, and OK then refuses while that
                ' corner is still checked.
                Assert.Equal({"Error: Radius must be greater than zero."}, MessagesFrom(Sub() Ui.TypeIn(f, "UpperLeftRadius", "0")))
                Assert.Equal({"Error: You must set a radius greater than zero for all selected curb returns."}, Click(f, "OKButton"))
                ' Unchecking UpperLeft takes its zero radius out of the check, but an empty
                ' LowerRight radius counts as no radius and still blocks OK.
                Ui.Find(f, "UpperLeftCheck").Checked = False
                Ui.TypeIn(f, "LowerRightRadius", "")
                Assert.Equal({"Error: You must set a radius greater than zero for all selected curb returns."}, Click(f, "OKButton"))
                ' A refused OK leaves the dialog open with no result, so the action can carry on.
                Assert.True(f.Visible)
                Assert.Equal(DialogResult.None, f.DialogResult)
                Ui.Find(f, "LowerRightCheck").Checked = False
                ' With both offending corners unchecked, OK passes without a message and only the
                ' two remaining corners are returned.
                Assert.Empty(Click(f, "OKButton"))
            End Sub)
        Assert.Equal(DialogResult.OK, form.DialogResult)
        Assert.Equal({"MainLeftSecondaryRight", "MainRightSecondaryLeft"}, Locations(form))
    End Sub

    <Fact>
    Public Sub SetAllAppliesToEveryCornerAndRefusesBadInput()
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                ' LowerRight's secondary side is put in Elevation mode first, so the final
                ' assertions show that the slope Set All puts every side back in slope mode.
                Ui.Find(f, "LowerRightSecondarySlopeElev").Method = CurbReturn.ElevationMethodEnum.ByElevation
                Ui.Find(f, "RadiusAll").Text = "30"
                Ui.Find(f, "SlopeAll").Text = "-0.03"
                Ui.Find(f, "WidthAll").Text = "10"
                ' All three Set All buttons must succeed without a message before the bad inputs
                ' are tried.
                Assert.Empty(Click(f, "RadiusSetAll").Concat(Click(f, "CrossSlopeSetAll")).Concat(Click(f, "WidthSetAll")))
                Dim radius = "Invalid radius.  Please enter a number greater than zero."
                Dim width = "Invalid width.  Please enter a number greater than zero."
                ' Each entry holds the box, the bad text, the button and the one expected message.
                ' The values -5 and 0 fail the greater-than-zero rule, which the slope box does
                ' not have.
                For Each bad In {({"RadiusAll", "abc", "RadiusSetAll", radius}), ({"RadiusAll", "-5", "RadiusSetAll", radius}),
                                 ({"SlopeAll", "x", "CrossSlopeSetAll", "Invalid slope."}),
                                 ({"WidthAll", "x", "WidthSetAll", width}), ({"WidthAll", "0", "WidthSetAll", width})}
                    Ui.Find(f, bad(0)).Text = bad(1)
                    Assert.Equal({bad(3)}, Click(f, bad(2)))
                Next
                Click(f, "OKButton")
            End Sub)
        ' The rejected inputs leave no trace: every corner still carries radius 30, width 10 and
        ' slope -0.03 from the successful Set All clicks.
        Assert.Equal(4, form.SelectedCurbReturns.Length)
        For Each p As CurbReturn.CurbReturnParameters In form.SelectedCurbReturns
            Assert.Equal({30, 10, 10, -0.03, -0.03}, {p.Radius, p.PrimaryWidth, p.SecondaryWidth, p.PrimaryElevationParameter, p.SecondaryElevationParameter})
            Assert.Equal(CurbReturn.ElevationMethodEnum.BySlope, p.SecondaryElevationMethod)
        Next
    End Sub

    ' Radius 20 north-east: arc centre (232,232), ends (232,212) at Main station 232 and
    ' (212,232) at Oak station 232.
    <Fact>
    Public Sub SelectGraphicallyChoosesCornersByTheOffsets()
        Dim form = Dialog(CrossingRoadways,
            Sub(f)
                ' Of the three points, only 200,250 lies on a centreline (x = 200 is Oak Avenue),
                ' and exactly one Invalid point message is expected. The point 150,250 falls
                ' north-west and 250,260 north-east of the crossing, each followed by its radius,
                ' and the empty last answer ends picking.
                Answer("150,250", "30", "200,250", "250,260", "20", "")
                Assert.Equal({"Error: Invalid point"}, Click(f, "PickButton"))
                ' After picking, only the corners that were picked stay checked.
                Assert.Equal({True, True, False, False},
                             {"UpperLeft", "UpperRight", "LowerLeft", "LowerRight"}.Select(Function(c) CBool(Ui.Find(f, c & "Check").Checked)))
                Assert.Equal("30", Ui.Find(f, "UpperLeftRadius").Text)
                Assert.Equal({103.16, 103.58}, Bases(f, "UpperLeft"))
                ' The north-east radius of 20 puts both ends at station 232: 100 + 0.02 * 232 =
                ' 104.64 and 106 - 0.01 * 232 = 103.68.
                Assert.Equal({104.64, 103.68}, Bases(f, "UpperRight"))
                ' After picking, the dialog is still visible, so the user can carry on from it.
                Assert.True(f.Visible)
                Click(f, "OKButton")
            End Sub)
        ' Radii come back in corner order, with UpperLeft before UpperRight.
        Assert.Equal({30.0, 20.0}, form.SelectedCurbReturns.Cast(Of CurbReturn.CurbReturnParameters)().Select(Function(p) p.Radius))
    End Sub

End Class
