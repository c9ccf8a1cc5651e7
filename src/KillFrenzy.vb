' Runs a timed kill-frenzy mini-game in two variants: shooting pedestrians on foot, or running
' them down in a spawned car. A key press spawns the pickup or the car. On each script Tick,
' collecting that pickup or entering that car raises FrenzyCreated, and its handler starts the
' frenzy. From then on every tick raises FrenzyGoing, so CheckFrenzy compares a game-stat
' difference against 10 kills per level and the stopwatch against the time limit. Success or
' timeout clears the shared FrenzyStarted flag, and the next tick raises FrenzysStopped to clean
' up and show a summary, while per-frame drawing reads the same fields for banner, messages and
' countdown.
Imports GTA
Imports System.Windows.Forms
Imports System.Drawing


Public Class KillFrenzy
    Inherits Script

#Region "Variables"

    ''' <summary>
    ''' Drawn as the start banner by OnPerFrameDrawing while FrenzyMsg is empty.
    ''' </summary>
    Dim BannerSprite As Texture = Resources.GetTexture("killfrenzy.png")
    ''' <summary>
    ''' Set to 0 when a frenzy is created. CheckFrenzy raises it to the highest injured count seen,
    ''' and CleanupMissionChars adds one for each dead spawned ped before the stop summary shows it.
    ''' </summary>
    Dim PedsKilled As Integer = 0
    Dim Frenzies As Integer = 0
    ''' <summary>
    ''' Set at the end of StartFrenzy's start-up wait and cleared only by Handler_FrenzyStopped.
    ''' While True, each tick raises FrenzyGoing, iTimer may raise the stop event, and WatchVehicle
    ''' cannot start another vehicle frenzy.
    ''' </summary>
    Dim FTimerCreated As Boolean = False
    ''' <summary>
    ''' Peds made by CreateFrenzyCharacter are kept here so CleanupMissionChars can count and
    ''' destroy them when the frenzy stops.
    ''' </summary>
    Dim mission_chars As New System.Collections.ObjectModel.Collection(Of IntergalacticVariables.MissionCharactersCollection)
    Dim Initiated As Boolean = False
    ''' <summary>
    ''' Copied into FrenzyTimer at each start, so it sets the limit for both variants.
    ''' </summary>
    Dim FrenzySeconds As Integer = 60
    ''' <summary>
    ''' Lowered by 20 for each drawn frame; banner or message text is drawn only while it is above
    ''' zero.
    ''' </summary>
    Dim DisplayTimer As Integer = 2000
    Dim FTimerStarted As Boolean = False
    ''' <summary>
    ''' Limit in seconds; CheckFrenzy compares it times 1000 with the stopwatch, so 60 gives 60000
    ''' ms.
    ''' </summary>
    Dim FrenzyTimer As Single = 60
    Dim ShowCountdown As Boolean = False
    Dim Level1Kills As Integer = 10
    Dim Level2Kills As Integer = 15
    Dim Level3Kills As Integer = 30
    Dim Level4Kills As Integer = 40
    ''' <summary>
    ''' Reset and started by StartFrenzy. The T key restarts it, which gives a running frenzy its
    ''' full time again.
    ''' </summary>
    Dim FrenzyWatch As New Stopwatch
    ''' <summary>
    ''' Multiplied by the level: finishing level 2 pays 1000 * 2 = $2000. VehicleReward is scaled
    ''' the same way.
    ''' </summary>
    Dim PedReward As Integer = 1000
    Dim VehicleReward As Integer = 5000
    Dim BonusReward As Integer = 500
    Dim SmallReward As Integer = 250
    Dim MinReward As Integer = 100
    Dim RewardCount As Integer = 0
    Dim FrenzyPaused As Boolean = False
    Dim LastPickup As Pickup
    ''' <summary>
    ''' Stat 257 as read when the frenzy was created; the shooting variant measures progress as the
    ''' current value minus this.
    ''' </summary>
    Dim PedsHarmedAtStart As Integer = 0
    ''' <summary>
    ''' Stat 454 read at start; CheckFrenzy writes the stat only when a run's count is higher than
    ''' this.
    ''' </summary>
    Dim BestKills As Integer = 0
    ''' <summary>
    ''' Stat 262 at start; the vehicle variant measures progress as the difference from this.
    ''' </summary>
    Dim RunDownAtStart As Integer = 0
    ''' <summary>
    ''' Spawned by RightCtrl+M. Entering it starts the vehicle frenzy, and CheckFrenzy deletes it
    ''' and sets it to Nothing when that frenzy ends.
    ''' </summary>
    Dim FrenzyCar As Vehicle
    ''' <summary>
    ''' Passed as the level to every check. Both variants set it to the finished level plus one, so
    ''' each later frenzy needs 10 more kills.
    ''' </summary>
    Dim CompletedLevel As Integer = 1
    ''' <summary>
    ''' Chooses which variant the tick keeps checking: 0 after the pickup start, 1 after the car
    ''' start.
    ''' </summary>
    Dim VehicleKillFrenzy As Integer = 0
    Dim ShowTick As Boolean = False
    Dim FrenzyMsg As String = ""
    Dim FDraw As New GTA.Font(14.0F, FontScaling.FontSize)
    Dim FDraw1 As New GTA.Font(24.0F, FontScaling.FontSize)
    Dim MKillFrenzyBack As Boolean = False

    Public Enum KillFType As Integer
        PedShootout = 1
        VehicleBombing = 2
    End Enum

#End Region

    Public Sub New()

        Frenzies = New Integer
        Me.PedsHarmedAtStart = 0

    End Sub 'New
#Region "Script Directory"

    Public Shared Event FrenzyCreated As FrenzyCreatedEventHandler
    Public Shared Event FrenzysStopped As FrenzysStoppedEventHandler
    Public Shared Event FrenzyGoing As FrenzyGoingEventHandler
    Public Shared Event FrenzyUnload As FrenzyUnloadEventHandler

    ''' <summary>
    ''' Runs on message "0" from the pickup or "1" from the car. Stat 257 is snapshotted and the
    ''' tally zeroed before StartFrenzy's wait, so kills during that wait count. Any other message
    ''' starts nothing.
    ''' </summary>
    Sub Handler_FrenzyLoaded(ByVal FrInfo As FrenzyArgs) Handles Me.FrenzyCreated

        Me.PedsHarmedAtStart = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 257)
        PedsKilled = 0

        Select Case FrInfo.Message
            Case "0"                                        'Signal each frenzy's start (level + killfrenzytype)
                IntergalacticVariables.FrenzyEnabled = True
                Game.DisplayText("Frenzy Enabled Event " & PedsHarmedAtStart)
                StartFrenzy(0)
            Case "1"
                IntergalacticVariables.FrenzyEnabled = True
                Game.DisplayText("Frenzy Enabled Event " & PedsHarmedAtStart)
                StartFrenzy(1)
        End Select

    End Sub

    ''' <summary>
    ''' Raised by iTimer after a frenzy has run and FrenzyStarted was cleared. Clearing
    ''' FTimerCreated stops further FrenzyGoing raises and lets a new vehicle frenzy start.
    ''' Disabling frenzies also stops all drawing in OnPerFrameDrawing.
    ''' </summary>
    Sub Handler_FrenzyStopped(ByVal FrInfo As FrenzyArgs) Handles Me.FrenzysStopped
        IntergalacticVariables.FrenzyEnabled = False
        FTimerStarted = False
        DisplayTimer = 0
        Dim AttemptedFrenzies As Integer = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 459)
        Dim MaxKills As Integer = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 454)

        ' Runs before the summary so that dead spawned peds are already added to PedsKilled.
        CleanupMissionChars()
        FTimerCreated = False

        Game.DisplayText("KILLED PEDS:" & PedsKilled & "  ATTEMPED FRENZIES: " & AttemptedFrenzies & "  MAX KILLS: " & MaxKills, 6000)

        DisplayTimer = 2000
        FTimerStarted = False
        ShowCountdown = False
    End Sub

    ''' <summary>
    ''' Message is a String compared against Integer cases, so VB converts it and "1" reaches the
    ''' vehicle check. The level passed is the current CompletedLevel.
    ''' </summary>
    Sub Handler_FrenzyGoing(ByVal FrInfo As FrenzyArgs) Handles Me.FrenzyGoing

        Select Case FrInfo.Message
            Case 1
                CheckFrenzy(1, CompletedLevel)
            Case 0
                CheckFrenzy(0, CompletedLevel)
        End Select
    End Sub

    Sub Handler_FrenzyUnload(ByVal FrInfo As FrenzyArgs) Handles Me.FrenzyUnload

    End Sub

#End Region

    ''' <summary>
    ''' Shows the dialed number as on-screen text.
    ''' </summary>
    Private Sub OnPhoneNumberDialed(ByVal sender As Object, ByVal e As PhoneDialEventArgs) Handles Me.PhoneNumberDialed



        Game.DisplayText(e.PhoneNumber)

    End Sub
    ''' <summary>
    ''' Gives the ped list, stopwatch and shared lock object fresh instances, sets the tick to 1000
    ''' ms and marks frenzies disabled.
    ''' </summary>
    Private Sub InitVariables()
        mission_chars = New System.Collections.ObjectModel.Collection(Of IntergalacticVariables.MissionCharactersCollection)
        Me.Interval = 1000
        Dim FrInfo As New FrenzyArgs("MAIN INIT", 0)
        IntergalacticVariables.WriteObjectLock = Nothing
        IntergalacticVariables.WriteObjectLock = New Object()
        IntergalacticVariables.FrenzyEnabled = False
        FrenzyWatch = New Stopwatch

    End Sub
    Public Sub Load()
        Me.Interval = 1000
    End Sub
    Dim WithEvents fTimer As GTA.Timer
    Dim WithEvents XPED As Ped

    ''' <summary>
    ''' With RightControl held, M toggles the frenzy car. The first press spawns it within 5 units
    ''' and, after a 2000 ms Wait, sets FrenzyStarted if it exists; the next press clears the flag
    ''' and deletes the car. Plain M drops the start pickup, and T restarts the stopwatch.
    ''' </summary>
    Private Sub OnKeyUp(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles Me.KeyUp

        If isKeyPressed(Keys.RControlKey) Then
            Select Case e.Key
                Case Keys.M 'Start a frenzy
                    If Not IntergalacticVariables.FrenzyStarted Then
                        FrenzyCar = World.CreateVehicle("INFERNUS", Player.Character.Position.Around(5))
                        Wait(2000)
                        If FrenzyCar <> Nothing Then

                            IntergalacticVariables.FrenzyStarted = True
                        End If
                    Else
                        IntergalacticVariables.FrenzyStarted = False
                        If FrenzyCar <> Nothing Then FrenzyCar.Delete()

                    End If
            End Select
        Else
            Select Case e.Key
                Case Keys.M


                    ' Placed on the ground within 10 units and collectable from a car; CheckPickup
                    ' notices the collection on the next tick.
                    FrenzyPickup = Pickup.CreatePickup(World.GetGroundPosition(Player.Character.Position.Around(10)), "cscakebox", PickupType.Pickup)
                    If Exists(FrenzyPickup) Then
                        FrenzyPickup.CollectableByCar = True
                        Dim PickupBlip As Blip = FrenzyPickup.AttachBlip()
                        PickupBlip.SetColorRGB(Color.DarkOrchid)
                        PickupBlip.Icon = BlipIcon.Fire_Fire
                        PickupBlip = Nothing
                    End If
                Case Keys.T
                    FrenzyWatch.Stop()
                    FrenzyWatch.Reset()
                    FrenzyWatch.Start()

            End Select
        End If

    End Sub
    Dim FrenzyPickup As Pickup
    Public Sub fTimer_Handle() Handles fTimer.Tick

    End Sub

#Region "Kill Frenzies"

    ''' <summary>
    ''' Shared start-up for both variants. It reads the starting stats, adds one to stat 459, arms
    ''' the countdown and stopwatch, and fixes the player's weapon. Then it plays the music, waits
    ''' 2.5 s, sets FTimerCreated and raises a first FrenzyGoing. If frenzies are disabled it sets
    ''' only MKillFrenzyBack; types other than 0 and 1 do nothing.
    ''' </summary>
    Private Sub StartFrenzy(Optional ByVal FrenzyType As Integer = 0)

#Region "Pedestrians KillFrenzy"

        Select Case FrenzyType
            Case 0 'Pedestrians
                MKillFrenzyBack = True
                If IntergalacticVariables.FrenzyEnabled = False Then Exit Sub
                Dim AttemptedFrenzies As Integer = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 459)
                BestKills = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 454)
                RunDownAtStart = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 262)

                GTA.Native.Function.Call("SET_INT_STAT", 459, AttemptedFrenzies + 1)
                'Allow 1 minute 
                Dim Waits As Integer
                Waits = 0
                FTimerStarted = True
                ' At 20 per frame, 20000 keeps the banner up for 1000 frames.
                DisplayTimer = 20000
                FrenzyTimer = FrenzySeconds
                ShowCountdown = True
                ' The stopwatch starts before the 2.5 s wait below, so that wait counts against
                ' the 60 s limit.
                FrenzyWatch.Reset()

                FrenzyWatch.Start()
                ' Large ammo plus blocked switching keeps the player on the rifle. CheckFrenzy
                ' sets CanSwitchWeapons back to True when the frenzy ends.
                Player.Character.Weapons.AssaultRifle_AK47.Ammo = 100000
                Player.Character.Weapons.AssaultRifle_AK47.Select()
                GTA.Native.Function.Call("BLOCK_PED_WEAPON_SWITCHING", Player.Character)
                Try
                    ' If playback throws, only a 1000 ms message appears and the frenzy goes on.
                    IntergalacticVariables.PlayMp3(Environment.CurrentDirectory & "\kill_Frenzy.mp3")
                Catch ex As Exception
                    Game.DisplayText("ERROR LOADING KILL FRENZY WAV SOURCE", 1000)
                End Try

                Waits = 0
                ' Waits is incremented before the test, so the body runs five times: 5 x 500 ms =
                ' 2500 ms.
                Do
                    Wait(500)
                    Waits += 1
                Loop While Waits <= 4
                Waits = 0
                FTimerCreated = True
                Dim FrInfo As New FrenzyArgs("0", 0)
                RaiseEvent FrenzyGoing(FrInfo)

                ' One mission ped is spawned on the nearest street point to a spot within 30
                ' units. It is counted and destroyed later by CleanupMissionChars.
                CreateFrenzyCharacter(World.GetNextPositionOnStreet(Player.Character.Position.Around(30)))
#End Region
#Region "Vehicles KillFrenzy"

            Case 1 'Vehicles
                MKillFrenzyBack = True
                If IntergalacticVariables.FrenzyEnabled = False Then Exit Sub

                Dim AttemptedFrenzies As Integer = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 459)
                BestKills = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 454)
                RunDownAtStart = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 262)

                GTA.Native.Function.Call("SET_INT_STAT", 459, AttemptedFrenzies + 1)
                'Allow 1 minute 
                Dim Waits As Integer
                Waits = 0
                FTimerStarted = True
                DisplayTimer = 20000
                FrenzyTimer = FrenzySeconds
                ShowCountdown = True
                FrenzyWatch.Reset()

                FrenzyWatch.Start()
                ' Being unarmed with switching blocked leaves driving as the only way to score.
                ' WillFlyThroughWindscreen False keeps the player in the car on impacts.
                Player.Character.Weapons.Unarmed.Select()
                GTA.Native.Function.Call("BLOCK_PED_WEAPON_SWITCHING", Player.Character)
                Player.Character.WillFlyThroughWindscreen = False
                Try
                    IntergalacticVariables.PlayMp3(Environment.CurrentDirectory & "\kill_Frenzy.mp3")
                Catch ex As Exception
                    Game.DisplayText("ERROR LOADING KILL FRENZY WAV SOURCE", 1000)
                End Try

                Waits = 0
                Do
                    Wait(500)
                    Waits += 1
                Loop While Waits <= 4
                Waits = 0
                FTimerCreated = True
                Dim FrInfo As New FrenzyArgs("1", 0)
                RaiseEvent FrenzyGoing(FrInfo)
#End Region
        End Select


    End Sub

    ''' <summary>
    ''' Runs once per tick through FrenzyGoing and does nothing while frenzies are disabled. If
    ''' neither the time limit nor the target is reached, the frenzy keeps running. Either outcome
    ''' clears FrenzyStarted, which makes the next tick raise FrenzysStopped.
    ''' </summary>
    Private Sub CheckFrenzy(Optional ByVal KillType As Integer = 0, Optional ByVal iLevel As Integer = 1)

        If IntergalacticVariables.FrenzyEnabled = False Then Exit Sub
#Region "Shoot Kill Frenzy"


        Select Case KillType
            Case 0

                Dim InjuredPeds As Integer
                ' Keeps this frenzy's highest injured count seen within 500 units.
                ' Handler_FrenzyStopped shows it as the number of killed peds.
                InjuredPeds = GTA.Native.Function.Call(Of Integer)("GET_NUMBER_OF_INJURED_PEDS_IN_RANGE", Player.Character.Position.X, Player.Character.Position.Y, Player.Character.Position.Z, 500.0F, 1)
                If InjuredPeds > PedsKilled Then
                    PedsKilled = InjuredPeds
                End If
                Dim PedsShot As Integer
                ' Example: stat 257 at 40 when created and 52 now gives 12, enough for level 1
                ' (10) but not level 2 (20).
                PedsShot = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 257) - Me.PedsHarmedAtStart

                FrenzyMsg = "PEDS HARMED IN AREA: " & PedsShot
                DisplayTimer = 60000
                FTimerStarted = True

                ' The timeout is tested first, so once 60000 ms have elapsed the kill target is
                ' never checked again.
                If FrenzyWatch.ElapsedMilliseconds >= FrenzyTimer * 1000 Then 'Failed
                    'Frenzy Killer Game Over!
                    FTimerCreated = True
                    IntergalacticVariables.FrenzyStarted = False
                    Player.Character.CanSwitchWeapons = True
                Else
                    ' The target is 10 per level: 10 at level 1, 30 at level 3.
                    If PedsShot >= 10 * iLevel Then

                        ' BestKills was read from stat 454 at the start. The best score is only
                        ' written when this run beats it.
                        If PedsShot > BestKills Then
                            GTA.Native.Function.Call("SET_INT_STAT", 454, PedsShot)
                        End If
                        CompletedLevel = iLevel + 1
                        Player.Character.Money += PedReward * iLevel
                        Player.WantedLevel = 0

                        Player.Character.WantedByPolice = False
                        Player.Character.CanSwitchWeapons = True
                        FrenzyMsg = "YOU FINISHED FRENZY LEVEL " & iLevel & ". YOU EARNED $" & PedReward * iLevel & "!!!"
                        DisplayTimer = 60000
                        FTimerStarted = True

                        IntergalacticVariables.FrenzyStarted = False
                    End If
                End If
#End Region
            Case 1

#Region "Vehicle Frenzy"


                ' Progress is stat 262 now minus RunDownAtStart, shown in FrenzyMsg whether or not
                ' the target is met.
                Dim RunDownNow As Integer = GTA.Native.Function.Call(Of Integer)("GET_INT_STAT", 262)

                Dim PedsDead As Integer = RunDownNow - RunDownAtStart
                FrenzyMsg = "PEDS RUN DOWN IN AREA: " & PedsDead
                DisplayTimer = 60000
                FTimerStarted = True


                ' On timeout the car is set to 0 health and locked, and the player is told to
                ' leave. Three seconds later it is deleted and FrenzyStarted is cleared.
                If (FrenzyWatch.ElapsedMilliseconds >= FrenzyTimer * 1000) Then 'Failed
                    FrenzyCar.Health = 0
                    FrenzyCar.DoorLock = DoorLock.LockedExternally
                    Player.Character.Task.LeaveVehicle(FrenzyCar, False)
                    Player.Character.CanSwitchWeapons = True
                    FrenzyWatch.Stop()
                    FrenzyCar.NoLongerNeeded()

                    Wait(3000)
                    IntergalacticVariables.FrenzyStarted = False
                    FrenzyCar.Delete()

                    FrenzyCar = Nothing
                Else

                    ' Example: level 2 needs 20 run down and pays 5000 * 2 = $10000.
                    If (PedsDead >= 10 * iLevel) Then
                        Player.Character.Money += VehicleReward * iLevel
                        Player.WantedLevel = 0

                        Player.Character.WantedByPolice = False
                        Player.Character.CanSwitchWeapons = True


                        FrenzyCar.Health = 10
                        FrenzyCar.DoorLock = DoorLock.LockedExternally
                        FrenzyCar.NoLongerNeeded()

                        Player.Character.Task.LeaveVehicle(FrenzyCar, False)
                        FrenzyMsg = "YOU FINISHED VEHICLE FRENZY LEVEL " & iLevel & ". YOU EARNED $" & VehicleReward * iLevel & "!!!"

                        DisplayTimer = 60000

                        FTimerStarted = True
                        CompletedLevel = iLevel + 1


                        ' The 2000 ms pause gives the player time to leave before the car is
                        ' deleted.
                        Wait(2000)
                        FrenzyCar.Delete()

                        FrenzyCar = Nothing
                        IntergalacticVariables.FrenzyStarted = False
                    End If
                End If
#End Region
        End Select


    End Sub
    ''' <summary>
    ''' Runs each tick. A collected pickup selects the shooting variant, sets FrenzyStarted and
    ''' raises FrenzyCreated, and the field is cleared so this fires only once per pickup. While
    ''' FTimerCreated is set and VehicleKillFrenzy is 0, every tick then raises FrenzyGoing.
    ''' </summary>
    Private Sub CheckPickup()
        If FrenzyPickup IsNot Nothing Then
            If GTA.Native.Function.Call(Of Boolean)("HAS_PICKUP_BEEN_COLLECTED", FrenzyPickup) Then

                Dim FrInfo As New FrenzyArgs("0", Nothing)

                VehicleKillFrenzy = 0
                IntergalacticVariables.FrenzyStarted = True
                RaiseEvent FrenzyCreated(FrInfo)
                FrenzyPickup = Nothing
            End If
        End If
        'Create an event that frenzy has elasped

        If FTimerCreated And (VehicleKillFrenzy = 0) Then
            Dim FrInfo As New FrenzyArgs("0", Nothing)
            RaiseEvent FrenzyGoing(FrInfo)
        End If


    End Sub
    ''' <summary>
    ''' Runs each tick. While no frenzy timer exists, getting into FrenzyCar locks it for the player
    ''' and starts the vehicle variant. Once FTimerCreated is set the first test fails, so the
    ''' ElseIf raises FrenzyGoing on every tick for that variant.
    ''' </summary>
    Sub WatchVehicle()
        'Vehicle Frenzy
        If Player.Character.isInVehicle() And FTimerCreated = False Then
            If FrenzyCar = Player.Character.CurrentVehicle Then
                FrenzyCar.DoorLock = DoorLock.LockedForPlayer
                Dim FrInfo As New FrenzyArgs("1", Nothing)

                VehicleKillFrenzy = 1
                IntergalacticVariables.FrenzyStarted = True
                RaiseEvent FrenzyCreated(FrInfo)
            End If
        ElseIf FTimerCreated And (VehicleKillFrenzy = 1) Then
            Dim FrInfo As New FrenzyArgs("1", Nothing)

            RaiseEvent FrenzyGoing(FrInfo)
        End If
    End Sub
    ''' <summary>
    ''' The stop check runs first. Once its handler clears FTimerCreated, CheckPickup and
    ''' WatchVehicle raise no FrenzyGoing in the same tick.
    ''' </summary>
    Sub iTimer() Handles Me.Tick

        If FTimerCreated And IntergalacticVariables.FrenzyStarted = False Then
            Dim FrInfo As New FrenzyArgs("Unloading frenzy scripts", 0)
            RaiseEvent FrenzysStopped(FrInfo)
        End If
        CheckPickup()
        WatchVehicle()

    End Sub

#End Region

#Region "Draw Text"

    ''' <summary>
    ''' The banner is drawn only while FrenzyMsg is empty; after CheckFrenzy sets a message, the
    ''' text replaces it. Both paths lower DisplayTimer by 20 per frame.
    ''' </summary>
    Private Sub OnPerFrameDrawing(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles Me.PerFrameDrawing
        If IntergalacticVariables.FrenzyEnabled = False Then Exit Sub
        Dim TextPos As RectangleF
        If FTimerStarted And (DisplayTimer > 0) And (FrenzyMsg = "") Then
            e.Graphics.Scaling = FontScaling.FontSize
            ' Example: at 1280 wide the 295 x 38 banner starts at x = 640 - 144.5 = 495.5, so it
            ' sits close to the centre.
            e.Graphics.DrawSprite(BannerSprite, New RectangleF((Game.Resolution.Width / 2) - 144.5, Game.Resolution.Height / 2 - 44, 295, 38), Color.DarkOliveGreen)

            DisplayTimer = DisplayTimer - 20
        ElseIf FTimerStarted And (FrenzyMsg <> "") And (DisplayTimer > 0) Then

            TextPos = New RectangleF(Game.Resolution.Width / 2 - (420 / 2), Game.Resolution.Height - 90, 420, 50)
            ' Takes 20 off each frame. With DisplayTimer at 60000, the message stays up for 3000
            ' frames.
            DisplayTimer = DisplayTimer - 20

            FDraw.Effect = FontEffect.Edge

            e.Graphics.DrawText(FrenzyMsg, TextPos, TextAlignment.Center Or TextAlignment.VerticalCenter, FDraw)
            TextPos = Nothing
        End If

        If ShowCountdown Then

            Dim TextPos1 As RectangleF

            TextPos1 = New RectangleF((Game.Resolution.Width / 2) - (420 / 2), 30, 420, 50)
            FDraw1.Effect = FontEffect.Edge
            FDraw1.EffectSize = 2
            FDraw1.Color = Color.IndianRed

            ' Shows the remaining seconds: with a 60 s limit and 12.5 s elapsed it reads 47.50.
            e.Graphics.DrawText(FormatNumber(FrenzyTimer - FrenzyWatch.ElapsedMilliseconds / 1000, 2), TextPos1, TextAlignment.Center Or TextAlignment.VerticalCenter, FDraw1)
            TextPos1 = Nothing
        End If
        If MKillFrenzyBack Then
            Dim TextPos1 As RectangleF = New RectangleF(0, 30, 780, 50)
            FDraw1.Effect = FontEffect.Edge
            FDraw1.EffectSize = 2
            FDraw1.Color = Color.Black
            ' The same text is drawn twice in the same right-aligned box, first with a black edge
            ' and then with a red shadow, so the two effects stack.
            e.Graphics.DrawText("KILL FRENZY v0.77", TextPos1, TextAlignment.Right Or TextAlignment.VerticalCenter, FDraw1)
            TextPos1 = Nothing
            TextPos1 = New RectangleF(0, 30, 780, 50)
            FDraw1.Effect = FontEffect.Shadow
            FDraw1.EffectSize = 2
            FDraw1.Color = Color.IndianRed
            e.Graphics.DrawText("KILL FRENZY v0.77", TextPos1, TextAlignment.Right Or TextAlignment.VerticalCenter, FDraw1)

        End If
    End Sub
    Dim WithEvents SoundTicker As GTA.Timer
    Public Sub STickHandle() Handles SoundTicker.Tick


    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Forces a garbage collection and ignores any exception. It then shows a 10000 ms message and
    ''' lets the base class finish disposing.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            GC.Collect()
        Catch ex As Exception

        End Try

        Game.DisplayText("DISPOSING", 10000)

        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Frenzy Check"
    ''' <summary>
    ''' Maps 0 to 3 onto time-since queries for the player. Any other value, 4 included, returns 0,
    ''' because Nothing for an Integer is 0.
    ''' </summary>
    Function GetFrenzyInfo(ByVal iType As Integer) As Integer
        Dim iResult As Integer = Nothing
        Select Case iType
            Case 0
                iResult = GTA.Native.Function.Call(Of Integer)("GET_TIME_SINCE_LAST_ARREST", Player.Index)
            Case 1
                iResult = GTA.Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_CAR", Player.Index)
            Case 2
                iResult = GTA.Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_PED", Player.Index)

            Case 3
                iResult = GTA.Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_DROVE_AGAINST_TRAFFIC", Player.Index)

            Case 4
        End Select

        Return iResult
    End Function

#End Region

    ''' <summary>
    ''' Creates a ped from the given model, or a random one when the model is empty. It sends the
    ''' ped running to a point within 100 units, then wraps it with a blip and stores it in
    ''' mission_chars. Returns 0 on success, since the function value was set to Nothing, and -1
    ''' when no ped was made.
    ''' </summary>
    Function CreateFrenzyCharacter(ByVal iPos As Vector3, Optional ByVal iModel As String = "", Optional ByVal iVoice As String = "", Optional ByVal iRelationshipGroup As RelationshipGroup = RelationshipGroup.NoRelationship, Optional ByVal iMoney As Integer = 0) As Integer
        CreateFrenzyCharacter = Nothing
        Dim iPed As Ped = Nothing
        If iModel <> "" Then
            iPed = World.CreatePed(iModel, iPos)
        Else
            iPed = World.CreatePed(iPos)
        End If

        If iPed <> Nothing And Exists(iPed) Then
            Dim missionChar As New IntergalacticVariables.MissionCharactersCollection

            If iVoice <> "" Then iPed.Voice = iVoice

            iPed.BecomeMissionCharacter()
            iPed.CurrentRoom = Player.Character.CurrentRoom

            iPed.Task.RunTo(iPed.Position.Around(100))

            If iRelationshipGroup <> RelationshipGroup.NoRelationship Then iPed.RelationshipGroup = iRelationshipGroup

            missionChar.PedHandler = iPed
            missionChar.Loaded = True


            missionChar.AddBlip(BlipIcon.Terrorism_Howitzer_Cannon, BlipColor.White, 1)
            mission_chars.Add(missionChar)

            missionChar = Nothing
            iPed = Nothing
            Return CreateFrenzyCharacter

        End If

        Return -1
    End Function

    ''' <summary>
    ''' Each loaded entry with a ped adds one to PedsKilled if that ped is dead, then is marked
    ''' unloaded and destroyed. The list is emptied afterwards, so a second call finds nothing.
    ''' </summary>
    Private Sub CleanupMissionChars()
        Initiated = True
        For Each MissionData As IntergalacticVariables.MissionCharactersCollection In mission_chars

            If MissionData.Loaded = True And MissionData.PedHandler <> Nothing Then
                If Not MissionData.PedHandler.isAlive Then PedsKilled = PedsKilled + 1
                MissionData.Loaded = False
                MissionData.Destroy(False)
            End If
        Next
        mission_chars.Clear()
    End Sub

#Region "Events"
    ''' <summary>
    ''' Carries the message code the handlers switch on ("0" for shooting, "1" for vehicle) and an
    ''' object.
    ''' </summary>
    Public Class FrenzyArgs
        Inherits EventArgs

        Public Message As String
        Public iObject As Object
        Public Character_Mission_Index As Integer
        Public Sub New(ByVal EventMessage As String, ByVal iObjLock As Object, Optional ByVal Param2 As Integer = Nothing, Optional ByVal Param3 As Integer = Nothing)
            iObject = iObjLock
            Message = EventMessage

        End Sub
    End Class
    Public Delegate Sub FrenzyCreatedEventHandler(ByVal fInfo As FrenzyArgs)
    Public Delegate Sub FrenzyGoingEventHandler(ByVal fInfo As FrenzyArgs)
    Public Delegate Sub FrenzyUnloadEventHandler(ByVal fInfo As FrenzyArgs)
    Public Delegate Sub FrenzysStoppedEventHandler(ByVal fInfo As FrenzyArgs)
#End Region

End Class
