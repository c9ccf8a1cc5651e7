Imports System.Globalization

Public Class KillFrenzyTests
    ''' <summary>How far a status line's thing stands from the player of the same status, in the XY plane.</summary>
    Private Shared Function Distance(ByVal statusLine As String, ByVal status As String) As Double
        ' Both patterns take X and Y from the first "at (x, y, " in their line; the second one
        ' reads it from the player's STATUS line. For example, a thing at (3.00, 4.00) and the
        ' player at (0.00, 0.00) give 5. If either line has no such match, the empty group makes
        ' Double.Parse throw, and the test fails.
        Dim a As Match = Regex.Match(statusLine, "at \((-?[\d.]+), (-?[\d.]+), ")
        Dim b As Match = Regex.Match(Regex.Match(status, "STATUS: player .*").Value, "at \((-?[\d.]+), (-?[\d.]+), ")
        Return Math.Sqrt((Double.Parse(a.Groups(1).Value, CultureInfo.InvariantCulture) - Double.Parse(b.Groups(1).Value, CultureInfo.InvariantCulture)) ^ 2 +
                         (Double.Parse(a.Groups(2).Value, CultureInfo.InvariantCulture) - Double.Parse(b.Groups(2).Value, CultureInfo.InvariantCulture)) ^ 2)
    End Function

    ''' <summary>
    ''' Presses M, walks to the pickup and waits three seconds, as one string of steps joined by
    ''' line feeds. The tests below use it to begin a ped frenzy.
    ''' </summary>
    Private Shared ReadOnly StartPedFrenzy As String = "key M" & vbLf & "goto pickup" & vbLf & "wait 3000"

    ''' <summary>
    ''' Only M is pressed, so the pickup is not collected. The 10.01 limit allows for positions
    ''' printed to two decimals.
    ''' </summary>
    <Fact>
    Public Sub MPlacesTheCakeBoxPickupNearThePlayer()
        Dim status As String = After(Play("key M", "status"), "status")
        Dim pickup As Match = Regex.Match(status, "STATUS: (pickup#\d+) cscakebox at .* collectable-by-car")
        Assert.True(pickup.Success, status)
        Assert.InRange(Distance(pickup.Value, status), 0, 10.01)
        Assert.Contains("blip on " & pickup.Groups(1).Value & " icon Fire_Fire color DarkOrchid", status)
    End Sub

    <Fact>
    Public Sub CollectingThePickupStartsOneFrenzy()
        ' The first screen comes 1 second after collecting and the second 3.5 seconds after. With
        ' a 60 second count, the second screen shows about 60 − 3.5 = 56.5, hence the 5x.xx
        ' pattern below.
        Dim output As String = Play("key M", "goto pickup", "wait 1000", "screen", "wait 2500", "status", "screen")
        ' Exactly one enable text: collecting the pickup must not start a second frenzy.
        Assert.Single(Regex.Matches(output, "TEXT: Frenzy Enabled Event"))
        Assert.Contains("MP3: ", output)
        Assert.Contains("sprite killfrenzy.png", After(output, "screen"))
        Dim status As String = After(output, "status")
        Assert.Contains("stats 459=1 ", status)
        Assert.Contains("weapon AssaultRifle_AK47 ammo 100000 switching False", status)
        Dim mission As Match = Regex.Match(status, "STATUS: (ped#\d+) .* mission .*RunTo")
        Assert.Single(Regex.Matches(status, " mission "))
        ' The single mission ped must stand 30 units from the player, with 0.1 either way allowed
        ' for rounding.
        Assert.InRange(Distance(mission.Value, status), 29.9, 30.1)
        Assert.Contains("blip on " & mission.Groups(1).Value & " icon Terrorism_Howitzer_Cannon color White", status)
        Dim screen As String = After(output, "screen", 2)
        Assert.Contains("""PEDS HARMED IN AREA: 0""", screen)
        Assert.Matches("text ""5\d\.\d\d""", screen)
        Assert.Contains("""KILL FRENZY v0.77""", screen)
    End Sub

    <Fact>
    Public Sub HarmingTenPedsFinishesLevelOneAndRaisesTheNextTarget()
        ' Two rounds, each spawning ten peds and shooting ten times. The first round's status
        ' comes 1.5 seconds after its screen, and the second round's 0.5 seconds after its shots.
        Dim output As String = Play(StartPedFrenzy, Repeat("spawn ped", 10), Repeat("shoot", 10), "wait 1", "screen", "wait 1500", "status",
                                    StartPedFrenzy, Repeat("spawn ped", 10), Repeat("shoot", 10), "wait 500", "status", "screen")
        Assert.Contains("""YOU FINISHED FRENZY LEVEL 1. YOU EARNED $1000!!!""", After(output, "screen"))
        Assert.Contains("TEXT: KILLED PEDS:10  ATTEMPED FRENZIES: 1  MAX KILLS: 10", After(output, "wait 1500"))
        Dim status As String = After(output, "status")
        Assert.Contains("money 1000 weapon AssaultRifle_AK47 ammo 100000 switching True", status)
        Assert.Contains("wanted 0", status)
        ' World.Harm raises stat 257 by one per victim, so ten shots give 257=10.
        Assert.Contains("stats 257=10 454=10 459=1 ", status)
        Assert.DoesNotContain(" mission ", status)
        ' Level 2 needs 20: ten more are not enough.
        Assert.Contains("money 1000 ", After(output, "status", 2))
        Assert.Contains("""PEDS HARMED IN AREA: 10""", After(output, "screen", 2))
    End Sub

    <Fact>
    Public Sub TStartsTheCountdownAgain()
        ' T is pressed 5 seconds after collecting, when about 55 seconds would be left. The count
        ' shown just after must be back between 59.5 and 60.
        Dim screen As String = After(Play(StartPedFrenzy, "wait 2000", "key T", "wait 1", "screen"), "screen")
        Dim left As Double = Double.Parse(Regex.Match(screen, "text ""(\d+\.\d\d)""").Groups(1).Value, CultureInfo.InvariantCulture)
        Assert.InRange(left, 59.5, 60)
    End Sub

    <Fact>
    Public Sub DialingShowsTheNumberAndUnloadingDisposes()
        ' The dialed number must come back as screen text after the dial step, and disposing must
        ' print its text after the quit step.
        Dim output As String = Play("dial 5550100")
        Assert.Contains("TEXT: 5550100", After(output, "dial 5550100"))
        Assert.Contains("TEXT: DISPOSING", After(output, "quit"))
    End Sub

    <Fact>
    Public Sub RunningDownTenPedsFinishesTheVehicleFrenzy()
        ' RControlKey+M is expected to bring the car. The first status comes 2.5 seconds later,
        ' and the second 3 seconds after entering. Ten peds are then run down, and the last status
        ' comes 3 seconds after the screen.
        Dim output As String = Play("key RControlKey+M", "wait 2500", "status", "enter", "wait 3000", "status",
                                    Repeat("spawn ped", 10), Repeat("runover", 10), "wait 1000", "screen", "wait 2000", "status")
        Dim car As Match = Regex.Match(After(output, "status"), "STATUS: (vehicle#\d+) INFERNUS at .*")
        ' The car must stand 5 units from the player, within 0.01.
        Assert.InRange(Distance(car.Value, After(output, "status")), 4.99, 5.01)
        Dim inside As String = After(output, "status", 2)
        Assert.Contains(car.Groups(1).Value & " INFERNUS at", inside)
        Assert.Contains("doors LockedForPlayer", inside)
        Assert.Contains("weapon Unarmed ammo 0 switching False windscreen False", inside)
        Assert.Contains("""YOU FINISHED VEHICLE FRENZY LEVEL 1. YOU EARNED $5000!!!""", After(output, "screen"))
        ' By the third status, the reward is paid, the player is out of the car and the car is no
        ' longer listed.
        Dim final As String = After(output, "status", 3)
        Assert.Contains("money 5000 weapon Unarmed ammo 0 switching True", final)
        Assert.DoesNotContain(" in vehicle#", final)
        Assert.DoesNotContain("STATUS: " & car.Groups(1).Value, final)
    End Sub
End Class

''' <summary>A frenzy left alone for its 60 seconds fails: in a class of its own, so that it runs beside the others.</summary>
Public Class FailedFrenzyTests
    <Fact>
    Public Sub APedFrenzyLeftAloneFailsAfterSixtySeconds()
        ' No failure text has appeared 58 seconds after collecting, but it has by 62 seconds. The
        ' 60 second limit therefore falls between the two statuses.
        Dim output As String = Play("key M", "goto pickup", "wait 58000", "status", "wait 4000", "status")
        Assert.DoesNotContain("KILLED PEDS", After(output, "wait 58000"))
        Assert.Contains("TEXT: KILLED PEDS:0  ATTEMPED FRENZIES: 1  MAX KILLS: 0", After(output, "wait 4000"))
        Dim status As String = After(output, "status", 2)
        Assert.Contains("money 0 weapon AssaultRifle_AK47 ammo 100000 switching True", status)
        Assert.DoesNotContain(" mission ", status)
    End Sub
End Class

Public Class FailedVehicleFrenzyTests
    <Fact>
    Public Sub AVehicleFrenzyLeftAloneWrecksTheCar()
        ' The player enters 2.5 seconds after M, then 61.5 seconds pass, beyond the 60 second
        ' limit. The car must be wrecked at the first status and gone 2.5 seconds later.
        Dim output As String = Play("key RControlKey+M", "wait 2500", "enter", "wait 61500", "status", "wait 2500", "status")
        Dim wrecked As String = After(output, "status")
        Assert.Matches("vehicle#\d+ INFERNUS .* not-needed health 0 doors LockedExternally", wrecked)
        Assert.DoesNotContain(" in vehicle#", wrecked)
        Assert.Contains("switching True", wrecked)
        Assert.DoesNotContain("INFERNUS", After(output, "status", 2))
    End Sub
End Class
