Imports System.Drawing
Imports GaltaLia.IntergalacticVariables

''' <summary>The module's calls as another script makes them, on the in-process stand-in world.</summary>
<Collection("world")>
Public Class ModuleTests
    ''' <summary>
    ''' A Vector3 left as Nothing is its default, (0, 0, 0). The function returns the index that
    ''' AddMissionCharacter gives.
    ''' </summary>
    Private Shared Function Character(Optional ByVal at As Vector3 = Nothing) As Integer
        Return AddMissionCharacter(World.CreatePed(at), "Tony", "Test")
    End Function

    ''' <summary>
    ''' Adds the car straight to MISSION_VEHICLES_NEW and returns its index, which is the last one.
    ''' </summary>
    Private Shared Function Car(ByVal at As Vector3) As Integer
        MISSION_VEHICLES_NEW.Add(New VehicleCollection With {.CarHandler = World.CreateVehicle("CAR", at), .Loaded = True})
        Return MISSION_VEHICLES_NEW.Count - 1
    End Function

    ''' <summary>
    ''' The line for the character's ped, which the tests search for the orders given to that ped.
    ''' </summary>
    Private Shared Function Orders(ByVal index As Integer) As String
        Return Line(MISSION_PEDS_NEW(index).PedHandler)
    End Function

    <Fact>
    Public Sub AddMissionCharacterIndexesAndValidates()
        ' A character's index is its place in MISSION_PEDS_NEW: Count − 1 right after adding, and
        ' one more for the next character. A Nothing ped gives −1.
        Dim first As Integer = Character()
        Assert.Equal(MISSION_PEDS_NEW.Count - 1, first)
        Assert.Equal(first + 1, Character())
        Assert.Equal(-1, AddMissionCharacter(Nothing, "Nobody", ""))
        Assert.Contains("blip on " & MISSION_PEDS_NEW(first).PedHandler.ToString() & " icon Standard_Green_Question_Mark color White", Host.Status())
        Assert.True(I_IS_VALID_MISSION_CHARACTER(first))
        Assert.True(MISSION_PEDS_NEW(first + 1).Destroy())
        ' A destroyed character is no longer valid, and neither are indexes −1 and Count, which
        ' fall outside the list.
        Assert.False(I_IS_VALID_MISSION_CHARACTER(first + 1))
        Assert.False(I_IS_VALID_MISSION_CHARACTER(-1))
        Assert.False(I_IS_VALID_MISSION_CHARACTER(MISSION_PEDS_NEW.Count))
        ' Clearing Loaded alone is enough to make the character invalid.
        MISSION_PEDS_NEW(first).Loaded = False
        Assert.False(I_IS_VALID_MISSION_CHARACTER(first))
        Dim index As Integer = Car(New Vector3)
        Dim handler As Vehicle = MISSION_VEHICLES_NEW(index).CarHandler
        Assert.True(I_IS_VALID_MISSION_VEHICLE(index))
        Assert.True(MISSION_VEHICLES_NEW(index).Destroy())
        ' Destroy takes the car out of the world, so Script.Exists turns false and the index is no
        ' longer valid.
        Assert.False(Script.Exists(handler))
        Assert.False(I_IS_VALID_MISSION_VEHICLE(index))
    End Sub

    <Fact>
    Public Sub MissionCharacterHoldsItemsTalksTouchesAndGoes()
        Dim who As New MissionCharacter With {.PedHandler = World.CreatePed(New Vector3)}
        ' With no items held, setting slot 0 gives −1.
        Assert.Equal(-1, who.SetHoldingItem(0, "nothing there", 1))
        Assert.Equal(0, who.AddHoldingItem("weed", 0.8F))
        Assert.Equal(1, who.AddHoldingItem("cash", 10, "cj_cash"))
        ' Replacing the item in slot 1 gives −1 and leaves an empty model, since none is passed.
        Assert.Equal(-1, who.SetHoldingItem(1, "coke", 2))
        Assert.Equal("coke", who(1).Name)
        Assert.Equal("", who(1).Model)
        Assert.Null(who(2))
        who.Holding = Nothing
        ' With Holding set to Nothing, setting slot 5 still stores the item, at index 0, and
        ' answers 1.
        Assert.Equal(1, who.SetHoldingItem(5, "new", 3, "m"))
        Assert.Equal("m", who(0).Model)
        Assert.False(who.IsTalking())
        who.PedHandler.SayAmbientSpeech("GENERIC_HI")
        Assert.True(who.IsTalking())
        ' An object 0.5 units away counts as touching, but one 5 units away does not.
        Assert.True(who.IsTouchingObject(World.CreateObject("cj_cash", New Vector3(0.5, 0, 0))))
        Assert.False(who.IsTouchingObject(World.CreateObject("cj_cash", New Vector3(5, 0, 0))))
        Assert.Contains("icon Misc_Club color Red", who.AddBlip().ToString())
        Assert.True(who.Destroy())
        Assert.False(Script.Exists(who.PedHandler))
        ' Destroy also empties the held items. A character with no ped gets no blip.
        Assert.Empty(who.Holding)
        Assert.Null(New MissionCharacter().AddBlip())
    End Sub

    <Fact>
    Public Sub CharacterActionsOrderTheCharacter()
        ' The characters stand 30 and 31 units out along X, and the cars 40 and 50 units out.
        Dim a As Integer = Character(New Vector3(30, 0, 0))
        Dim b As Integer = Character(New Vector3(31, 0, 0))
        Dim other As String = MISSION_PEDS_NEW(b).PedHandler.ToString()
        Dim c1 As Integer = Car(New Vector3(40, 0, 0))
        Dim c2 As Integer = Car(New Vector3(50, 0, 0))
        ' The character 30 units from the player is sent walking, and the answer is 10011000. The
        ' GoTo goal has |x| + |y| between 3.9 and 5.7. A point r from the origin gives r to r·√2,
        ' which is 4 to 5.66 for r = 4.
        Assert.Equal(10011000, I_CHARACTER_ACTIONS(a, CharacterActions.SET_FOLLOW_PLAYER))
        Dim goal As Vector3 = MISSION_PEDS_NEW(a).PedHandler.Position
        Dim walk As Match = Regex.Match(Orders(a), "GoTo \((-?[\d.]+), (-?[\d.]+), ")
        Assert.InRange(Math.Abs(CDbl(Val(walk.Groups(1).Value))) + Math.Abs(CDbl(Val(walk.Groups(2).Value))), 3.9, 5.7)
        MISSION_PEDS_NEW(a).PedHandler.Position = New Vector3(5, 0, 0)
        ' Within 5 units, following answers 0.
        Assert.Equal(0, I_CHARACTER_ACTIONS(a, CharacterActions.SET_FOLLOW_PLAYER))
        ' Each case holds an action number, its arguments, and the text the ped's line must
        ' contain afterwards.
        Dim cases As New List(Of Tuple(Of Integer, Single(), String)) From {
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_CHAR_ACHIEVE_HEADING), {90.0F}, "TASK_ACHIEVE_HEADING 90"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_PED_SIT_ON_NEAREST_OBJECT), {1.0F, 2, 3, 4}, "TASK_SIT_DOWN_ON_NEAREST_OBJECT 2 0 1 2 3 4"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_FOLLOW_CAR), {c1, c2}, "TASK_CAR_MISSION vehicle#"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_FOLLOW_CAR), {c1, c2, 12, 20}, " 12 20 3 10 12"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_SHOOT_AT_PED), {b}, "ShootAt " & other & " 0"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_SHOOT_AT_PED), {b, 5}, "ShootAt " & other & " 5"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_SLIDE_TO_COORD), {1.0F, 2, 3, 90}, "TASK_CHAR_SLIDE_TO_COORD 1 2 3 90"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_DRIVE_BY_PED), {-1.0F}, "TASK_DRIVE_BY " & Game.LocalPlayer.Character.ToString() & " "),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_DRIVE_BY_PED), {b}, "TASK_DRIVE_BY " & other & " "),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_PLAY_ANIM_STASH), {0.0F}, "PlayAnimation missjacob3/Stash_lookaround 1000"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_HIDE_FROM_CHAR), {b, 3}, "no-peeking orders"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_HIDE_FROM_CHAR), {b, 3}, "TASK_SEEK_COVER_FROM_PED " & other & " 2000"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_HIDE_FROM_CHAR), {-1.0F}, "TASK_SEEK_COVER_FROM_PED " & Game.LocalPlayer.Character.ToString() & " 2000"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_FIRE_PED_WEAPON_TO_COORD), {1.0F, 2, 3}, "FIRE_PED_WEAPON 1 2 3"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_PED_FOLLOW_NAV_MESH_TO_COORD), {1.0F, 2, 3}, "TASK_FOLLOW_NAV_MESH_TO_COORD 1 2 3 2 8000 1"),
            Tuple.Create(Of Integer, Single(), String)(CInt(CharacterActions.SET_PUT_CHAR_DIRECTLY_INTO_COVER_WITH_COORD), {1.0F, 2, 3}, "TASK_PUT_CHAR_DIRECTLY_INTO_COVER 1 2 3 5000"),
            Tuple.Create(Of Integer, Single(), String)(1011, {0.0F}, "SeenCops=True")}
        For Each c In cases
            ' Pads the arguments with −1 and uses the first five, so {90} becomes 90, −1, −1, −1,
            ' −1. In the drive-by and cover cases, a −1 first argument targets the player.
            Dim p As Single() = c.Item2.Concat({-1.0F, -1, -1, -1}).ToArray()
            Assert.Equal(0, I_CHARACTER_ACTIONS(a, c.Item1, p(0), p(1), p(2), p(3), p(4)))
            Assert.Contains(c.Item3, Orders(a))
        Next
        ' An index equal to Count is past the end and gives −1.
        Assert.Equal(-1, I_CHARACTER_ACTIONS(MISSION_PEDS_NEW.Count, CharacterActions.SET_FOLLOW_PLAYER))
    End Sub

    <Fact>
    Public Sub CharacterActionsAnswerQuestions()
        Dim a As Integer = Character(New Vector3(30, 0, 0))
        Dim c1 As Integer = Car(New Vector3(40, 0, 0))
        Dim empty As Vehicle = World.CreateVehicle("CAR", New Vector3(100, 100, 0))
        Dim who As Ped = MISSION_PEDS_NEW(a).PedHandler
        ' From arguments 30, 0, 0 the answer is 0. From 30, 1, 1 it is 18430000, and 1000 more
        ' once the character has been ordered to shoot.
        Assert.Equal(0, I_CHARACTER_ACTIONS(a, CharacterActions.GET_IS_CHAR_SHOOTING_IN_AREA, 30, 0, 0))
        Assert.Equal(18430000, I_CHARACTER_ACTIONS(a, CharacterActions.GET_IS_CHAR_SHOOTING_IN_AREA, 30, 1, 1))
        who.Task.ShootAt(Game.LocalPlayer.Character)
        Assert.Equal(18431000, I_CHARACTER_ACTIONS(a, CharacterActions.GET_IS_CHAR_SHOOTING_IN_AREA, 30, 1, 1))
        ' A valid car index answers 1, and −1 answers −1.
        Assert.Equal(1, I_CHARACTER_ACTIONS(a, CharacterActions.GET_IS_CAR_STOPPED_ON_TRAFFIC_LIGHT, c1))
        Assert.Equal(-1, I_CHARACTER_ACTIONS(a, CharacterActions.GET_IS_CAR_STOPPED_ON_TRAFFIC_LIGHT, -1))
        Dim said As String = Orders(a)
        ' Without any aiming, the call answers 0 and gives no new order.
        Assert.Equal(0, I_CHARACTER_ACTIONS(a, CharacterActions.SET_RESPOND_TO_PLAYER_AIM))
        Assert.Equal(said, Orders(a))
        ' The player aims from one unit away and is then moved back, after which the call makes
        ' the character greet.
        Game.LocalPlayer.Character.Position = New Vector3(29, 0, 0)
        Call New Host().Execute("aim")
        Game.LocalPlayer.Character.Position = New Vector3
        Assert.Equal(0, I_CHARACTER_ACTIONS(a, CharacterActions.SET_RESPOND_TO_PLAYER_AIM))
        Assert.EndsWith("Say GENERIC_HI", Orders(a))
        ' Clearing 5 units around (100, 100, 0) removes the empty car standing there.
        Assert.Equal(0, I_CHARACTER_ACTIONS(a, CharacterActions.SET_CLEAR_AREA_OF_CARS, 100, 100, 0, 5))
        Assert.False(Script.Exists(empty))
        Dim cop As Integer = AddMissionCharacter(World.CreatePed("F_Y_Platin_03", New Vector3(-300, 0, 0)), "Cop", "Test")
        Assert.Equal(11011, I_CHARACTER_ACTIONS(cop, CharacterActions.RESET_ANY_COPS_IN_PLACE))
    End Sub

    <Fact>
    Public Sub FollowingDrivingAndTalking()
        Dim a As Integer = Character(New Vector3(0, 0, 0))
        Dim chaser As Integer = Car(New Vector3(0, 0, 0))
        Dim target As Integer = Car(New Vector3(25, 0, 0))
        Dim driver As Ped = MISSION_PEDS_NEW(a).PedHandler
        ' The follow order ends with 3 59.9 3 10 12, and the target car gets a convoy order.
        TaskFollowVehicle(driver, MISSION_VEHICLES_NEW(chaser).CarHandler, MISSION_VEHICLES_NEW(target).CarHandler)
        Assert.Matches("TASK_CAR_MISSION vehicle#\d+ vehicle#\d+ 3 59.9 3 10 12$", Line(driver))
        Assert.EndsWith("convoy", Line(MISSION_VEHICLES_NEW(target).CarHandler))
        ' No task sequence is left open after the follow order.
        Assert.Contains(" sequences 0", Host.Status())
        ' These are the expected TASK_CAR_TEMP_ACTION endings for iType 0 to 9. Nothing marks
        ' iType 8, which leaves the driver's orders as they were.
        Dim expected As String() = {" 1 1000", " 6 1000", " 4 1000", " 5 1000", " 11 1000", " 11 1000", " 9 1000", " 7 1000", Nothing, " 8 1000"}
        For iType As Integer = 0 To 9
            Dim before As String = Line(driver)
            PedBrainFollowin(a, chaser, target, 30, iType)
            If expected(iType) Is Nothing Then
                Assert.Equal(before, Line(driver))
            Else
                Assert.EndsWith("TASK_CAR_TEMP_ACTION " & MISSION_VEHICLES_NEW(chaser).CarHandler.ToString() & expected(iType), Line(driver))
            End If
            ' The reaction comes on every other call inside the window.
            Dim reacted As String = Line(driver)
            PedBrainFollowin(a, chaser, target, 30, 21)
            Assert.Equal(reacted, Line(driver))
        Next
        ' After the loop, the next call with iType 21 sends the driver on to a coordinate.
        PedBrainFollowin(a, chaser, target, 30, 21)
        Assert.Contains("TASK_CAR_DRIVE_TO_COORD", Line(driver))
        ' With the target 8 or 35 units ahead, iType 0 gives no new order.
        For Each distance As Single In {8, 35}
            MISSION_VEHICLES_NEW(target).CarHandler.Position = New Vector3(distance, 0, 0)
            Dim before As String = Line(driver)
            PedBrainFollowin(a, chaser, target, 30, 0)
            Assert.Equal(before, Line(driver))
        Next
        ' Without a target, the drive-by falls back to driving to a coordinate. With the player as
        ' target, it orders a drive-by on the player.
        TaskDriveBy(driver, Nothing)
        Assert.Contains("TASK_CAR_DRIVE_TO_COORD", Line(driver))
        TaskDriveBy(driver, Game.LocalPlayer.Character)
        Assert.Contains("TASK_DRIVE_BY " & Game.LocalPlayer.Character.ToString(), Line(driver))
        Dim parked As Vehicle = World.CreateVehicle("CAR", New Vector3(200, 0, 0))
        ' Clearing 10 units around (200, 0, 0) removes the parked car, while the mission car stays
        ' in the world.
        ClearAreaOfCars(New Vector3(200, 0, 0), 10)
        Assert.False(Script.Exists(parked))
        Assert.True(Script.Exists(MISSION_VEHICLES_NEW(chaser).CarHandler))
        ' Both talk scenarios 0 and 1 end in the Arrested line.
        I_PED_TALK_SCENARIO(a, 0)
        Assert.EndsWith("Say Arrested", Line(driver))
        I_PED_TALK_SCENARIO(a, 1)
        Assert.EndsWith("Say Arrested", Line(driver))
    End Sub

    <Fact>
    Public Sub WriteDataWritesNumberedTimedOrReplacingLines()
        ' The file sits in My Documents and is deleted before the test and again in Finally, so a
        ' failed run leaves nothing behind.
        Dim file As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "GaltaLiaTests.txt")
        IO.File.Delete(file)
        Try
            WriteData("first", False, "GaltaLiaTests.txt")
            ' SCRIPT_WROTE_LINES is read after the first write, and the first line must start with
            ' that number, then " first @ ".
            Dim number As Integer = SCRIPT_WROTE_LINES
            ' With numbering off, the second line is written as given.
            WriteData_Safe(WriteObjectLock, "second", False, "GaltaLiaTests.txt", False)
            Dim lines As String() = IO.File.ReadAllLines(file)
            Assert.Equal(2, lines.Length)
            Assert.StartsWith(number & " first @ ", lines(0))
            Assert.Equal("second", lines(1))
            ' With True, the file's content is replaced, leaving only the new line.
            WriteData("only", True, "GaltaLiaTests.txt", False)
            Assert.Equal({"only"}, IO.File.ReadAllLines(file))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub AddLightKeepsItsColourAndDefaultsToAzure()
        ' The lamp at (3, 4, 0) gets a light of range 7 in Crimson, which is kept as given.
        Dim lamp As New GTA_Objects With {.ObjectHandler = World.CreateObject("lamp", New Vector3(3, 4, 0))}
        Assert.True(lamp.AddLight(7, Color.Crimson))
        Assert.Equal("light at (3.00, 4.00, 0.00) color Crimson range 7 on", lamp.Light.ToString())
        ' Without arguments, the light is Azure. An object holder with no object gets no light and
        ' answers False.
        Assert.True(lamp.AddLight())
        Assert.Equal(Color.Azure, lamp.Light.Color)
        Assert.False(New GTA_Objects().AddLight())
    End Sub

    <Fact>
    Public Sub SoundsPlayFromAPackageOrTakeAnId()
        ' Counts matching lines first, as other tests may already have left such sounds playing.
        Dim before As Integer = Host.Status().Split(ChrW(10)).Count(Function(l) l.Contains("playing RADIO_EXTRATRACKS_NOFRAID"))
        PlaySoundFromPed(World.CreatePed(New Vector3))
        Assert.Equal(before + 1, Host.Status().Split(ChrW(10)).Count(Function(l) l.Contains("cj_coke_pack at (0.00, 0.00, 0.00) scale 1 playing RADIO_EXTRATRACKS_NOFRAID")))
        ' Called from a task with a 10 second limit, the call must return in time.
        Assert.True(Threading.Tasks.Task.Run(Sub() PlaySoundFromPed(World.CreatePed(New Vector3), "")).Wait(10000))
        ' With sound id 1, the status must show sounds 0.
        PlaySoundFromPed(World.CreatePed(New Vector3), "", 1)
        Assert.Contains(" sounds 0 ", Host.Status())
        ' A fresh player is set first, so that its URL shows what PlayMp3 was given.
        I_mp3Player = New WMPLib.WindowsMediaPlayer
        PlayMp3("kill_Frenzy.mp3")
        Assert.Equal("kill_Frenzy.mp3", I_mp3Player.URL)
    End Sub

    <Fact>
    Public Sub GetFrenzyInfoGivesTheTimeSinceEachEvent()
        Dim game As New Host
        game.Execute("spawn ped")
        Threading.Thread.Sleep(10)
        game.Execute("shoot")
        ' LastArrest has no recorded event, so it gives the time since the world started. Every
        ' kind except SinceHitPed must be at least that, and SinceHitPed must be smaller.
        Dim sinceStart As Integer = GetFrenzyInfo(FrenzyInfo.LastArrest)
        For Each info As FrenzyInfo In [Enum].GetValues(GetType(FrenzyInfo))
            Assert.InRange(GetFrenzyInfo(info), If(info = FrenzyInfo.SinceHitPed, 0, sinceStart), Integer.MaxValue)
        Next
        Assert.InRange(GetFrenzyInfo(FrenzyInfo.SinceHitPed), 0, sinceStart - 1)
        ' The unknown value 99 answers the same as SinceHitPed.
        Assert.Equal(GetFrenzyInfo(FrenzyInfo.SinceHitPed), GetFrenzyInfo(99))
    End Sub

    <Fact>
    Public Sub SmokingAttachesAndStoppingDetachesTheSpliff()
        Dim smoker As Ped = World.CreatePed(New Vector3(7, 0, 0))
        StartSmoking(smoker)
        Assert.Contains("Animation amb@smoking_spliff/create_spliff 8 flags 3328", Line(smoker))
        ' The ped's Spliff metadata is an index into GTA_Objects_Collection.
        Dim spliff As GTA.Object = GTA_Objects_Collection(CInt(smoker.Metadata.Spliff)).ObjectHandler
        Assert.Contains("attached to " & smoker.ToString() & " LeftHand", Line(spliff))
        StopSmoking(smoker)
        ' Stopping resets the index to −1, detaches the spliff and marks it not needed. Stopping
        ' again, or stopping a ped that never smoked, must not throw.
        Assert.Equal(-1, CInt(smoker.Metadata.Spliff))
        Assert.DoesNotContain("attached", Line(spliff))
        Assert.Contains("not-needed", Line(spliff))
        StopSmoking(smoker)
        StopSmoking(World.CreatePed(New Vector3))
    End Sub

    <Fact>
    Public Sub Module1PlaysPicksAndTellsTheTime()
        ' A Nothing ped gives False, and a real one gets a secondary animation with 4 at the end.
        Assert.False(PlayAnimation(Nothing, "amb@drugd_sell", "idle"))
        Dim dancer As Ped = World.CreatePed(New Vector3)
        Assert.True(PlayAnimation(dancer, "amb@drugd_sell", "idle"))
        Assert.EndsWith("TASK_PLAY_ANIM_SECONDARY_IN_CAR amb@drugd_sell idle 4", Line(dancer))
        ' Over 200 picks, GetRandomNumber(3, 7) must give exactly 3 to 6, so 7 is not expected to
        ' be drawn.
        Dim picks As Integer() = Enumerable.Range(0, 200).Select(Function(i) GetRandomNumber(3, 7)).ToArray()
        Assert.Equal({3, 4, 5, 6}, picks.Distinct().OrderBy(Function(i) i))
        ' The clock in the status must match GetDate and GetTime, with the day before the month.
        Dim clock As String = Regex.Match(Host.Status(), "clock (\d\d)/(\d\d) (\d\d):(\d\d)").Value
        Assert.Equal(String.Format("clock {0:00}/{1:00} {2:00}:{3:00}", GetDate().Day, GetDate().Month, GetTime().Hour, GetTime().Minutes), clock)
        ' The tests expect seconds and year to read 0.
        Assert.Equal(0, GetTime().Seconds)
        Assert.Equal(0, GetDate().Year)
        Dim cameras As Integer = Regex.Matches(Host.Status(), "STATUS: camera").Count
        ' DoSomething adds one camera to the world.
        DoSomething()
        Assert.Equal(cameras + 1, Regex.Matches(Host.Status(), "STATUS: camera").Count)
    End Sub
End Class

''' <summary>
''' xUnit runs the classes of one collection one after another, so this class does not run alongside
''' ModuleTests, which uses the same static world.
''' </summary>
<Collection("world")>
Public Class KillFrenzyCallsTests
    <Fact>
    Public Sub CreateFrenzyCharacterAndGetFrenzyInfo()
        Dim frenzy As New KillFrenzy
        ' The first frenzy character answers 0, stands at (60, 0, 0) with the given voice and
        ' runs, and carries a cannon blip.
        Assert.Equal(0, frenzy.CreateFrenzyCharacter(New Vector3(60, 0, 0), "M_Y_THIEF", "VOICE_1", RelationshipGroup.NoRelationship))
        Dim ped As String = Regex.Match(Host.Status(), "STATUS: (ped#\d+) M_Y_THIEF at \(60.00, 0.00, 0.00\) alive mission .* voice VOICE_1 .*RunTo").Groups(1).Value
        Assert.Contains("blip on " & ped & " icon Terrorism_Howitzer_Cannon color White", Host.Status())
        Dim game As New Host
        game.Execute("spawn ped")
        Threading.Thread.Sleep(10)
        game.Execute("shoot")
        ' After the shot, kind 2 is below kind 0, and kinds 1 and 3 are at least kind 2. Kind 4
        ' answers 0.
        Assert.InRange(frenzy.GetFrenzyInfo(2), 0, frenzy.GetFrenzyInfo(0) - 1)
        Assert.InRange(frenzy.GetFrenzyInfo(1), frenzy.GetFrenzyInfo(2), Integer.MaxValue)
        Assert.InRange(frenzy.GetFrenzyInfo(3), frenzy.GetFrenzyInfo(2), Integer.MaxValue)
        Assert.Equal(0, frenzy.GetFrenzyInfo(4))
    End Sub
End Class
