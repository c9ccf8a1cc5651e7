''' <summary>
''' Each test starts a fresh game through Play, feeds it keys, holds, waits and status commands, and
''' checks the printed state of the package, its light and the one RANDOM_PED helper. Helper and
''' Orders pull the helper's status line and its order count out of a status block, so tests can
''' compare the snapshots that After picks by number.
''' </summary>
Public Class MouseControlTests
    Private Shared Function Helper(ByVal status As String) As String
        ' The trailing .* stops at the line end, so only the first helper's line is returned; with
        ' no helper the result is empty.
        Return Regex.Match(status, "STATUS: ped#\d+ RANDOM_PED .*").Value
    End Function

    Private Shared Function Orders(ByVal status As String) As Integer
        ' An empty helper line makes CInt throw, which fails the test.
        Return CInt(Regex.Match(Helper(status), "orders (\d+):").Groups(1).Value)
    End Function

    <Fact>
    Public Sub LeftCreatesThePackageAndSwitchesItsLightOn()
        Dim output As String = Play("key Left", "status")
        Assert.Contains("TEXT: OBJECT CREATED", output)
        Dim status As String = After(output, "status")
        Assert.Contains("cj_coke_pack at (0.00, 0.00, 0.00) scale 30", status)
        Assert.Contains("light at (0.00, 0.00, 0.00) color Crimson range 0 on", status)
    End Sub

    <Fact>
    Public Sub EightMakesOneHelperWalkingToTheLight()
        ' The second D8 replaces the helper, so the second snapshot must show one new RANDOM_PED.
        Dim output As String = Play("key Left", "key D8", "status", "key D8", "status")
        Dim first As String = Helper(After(output, "status"))
        Assert.Contains("RANDOM_PED at (0.00, 0.00, 0.00) alive", first)
        Assert.EndsWith("orders 1: GoTo (0.00, 0.00, 0.00)", first)
        Dim second As String = After(output, "status", 2)
        ' The second word of the line is the ped#N id; the trailing space keeps ped#1 from
        ' matching ped#12.
        Assert.DoesNotContain(first.Split(" "c)(1) & " ", second)
        Assert.Single(Regex.Matches(second, "RANDOM_PED"))
    End Sub

    <Fact>
    Public Sub EachTickParksThePackageAboveTheHelperAndTheLightAheadOfIt()
        ' After 200 ms of ticks the package sits 3.70 above the helper at the origin and the light
        ' is 5 ahead in y.
        Dim status As String = After(Play("key Left", "key D8", "wait 200", "status"), "status")
        Assert.Contains("cj_coke_pack at (0.00, 0.00, 3.70) scale 30 frozen hidden", status)
        Assert.Contains("light at (0.00, 5.00, 0.00)", status)
    End Sub

    <Fact>
    Public Sub UpAndDownMoveTheLightByTwo()
        ' The light starts at y 5, so two Ups give 9 and one Down gives 7.
        Dim output As String = Play("key Left", "key D8", "key Up", "key Up", "wait 100", "status", "key Down", "wait 100", "status")
        Assert.Contains("light at (0.00, 9.00, 0.00)", After(output, "status"))
        Assert.Contains("light at (0.00, 7.00, 0.00)", After(output, "status", 2))
    End Sub

    <Fact>
    Public Sub HoldingNumPad8OrdersTheHelperEachTick()
        Dim output As String = Play("key Left", "key D8", "hold NumPad8", "wait 300", "status", "hold RShiftKey", "wait 100", "status",
                                    "release NumPad8", "wait 100", "status", "wait 100", "status",
                                    "hold NumPad8", "hold LControlKey", "key Up", "wait 200", "status")
        Assert.EndsWith(": GoTo (0.00, 5.00, 0.00)", Helper(After(output, "status")))
        ' A range is used because the number of ticks in 300 ms can vary.
        Assert.InRange(Orders(After(output, "status")), 3, 20)
        Assert.EndsWith(": RunTo (0.00, 5.00, 0.00)", Helper(After(output, "status", 2)))
        ' The third and fourth snapshots come after release, so equal counts mean no new orders.
        Assert.Equal(Orders(After(output, "status", 3)), Orders(After(output, "status", 4)))
        ' Left Ctrl held: no light update and no order.
        Assert.Equal(Orders(After(output, "status", 4)), Orders(After(output, "status", 5)))
        Assert.Contains("light at (0.00, 5.00, 0.00)", After(output, "status", 5))
    End Sub

    <Fact>
    Public Sub ZeroPutsTheHelperInANearbyCarThatNumPad8Drives()
        ' The first D0 with no car nearby adds no order, so the count stays at 1.
        Dim output As String = Play("key Left", "key D8", "key D0", "status", "spawn car", "key D0", "status",
                                    "hold NumPad8", "wait 100", "status", "hold RControlKey", "wait 100", "status")
        Assert.Equal(1, Orders(After(output, "status")))
        Dim car As String = Regex.Match(output, "SPAWNED: (vehicle#\d+)").Groups(1).Value
        Assert.Matches("in " & car & " .*EnterVehicle " & car & " Driver$", Helper(After(output, "status", 2)))
        Assert.Matches(": DriveTo \(.*\) speed 10$", Helper(After(output, "status", 3)))
        Assert.Matches(": DriveTo \(.*\) speed 100$", Helper(After(output, "status", 4)))
    End Sub

    <Fact>
    Public Sub BackSendsTheHelperToTheLightAndRightRemovesBoth()
        Dim output As String = Play("key Left", "key D8", "wait 100", "key Back", "status", "key Right", "status")
        ' The D8 order plus the Back order make two, both to the light at y 5.
        Assert.Matches("orders 2: GoTo \(0\.00, 5\.00, 0\.00\)$", Helper(After(output, "status")))
        Dim status As String = After(output, "status", 2)
        Assert.Contains("color Crimson range 0 off", status)
        Assert.DoesNotContain("RANDOM_PED", status)
    End Sub
End Class
