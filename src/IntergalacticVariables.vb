' Holds the shared state and game helpers of a GTA IV script. Mission peds and vehicles live in
' two public collections, and every other routine names them by their position in those
' collections, checked first by I_IS_VALID_MISSION_CHARACTER or I_IS_VALID_MISSION_VEHICLE.
' I_CHARACTER_ACTIONS takes an integer action code plus up to five Single parameters, turns them
' into native task calls and hands back integer result codes rather than booleans.
' AddMissionCharacter is how a ped enters the registry, and the index it returns is the handle
' later calls expect. The module also keeps a text log by rereading and rewriting a whole file in
' My Documents, attaches and releases smoking props, plays streams and MP3s, and reads the
' player's time-since counters.
Imports System
Imports System.Collections.ObjectModel
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text


''' <summary>
''' As a Module, every Public member here is reachable from the rest of the program without
''' qualification, and each field is a single shared instance for the whole script.
''' </summary>
Public Module IntergalacticVariables
    Public FrenzyEnabled As Boolean = False
    Public enteredSkin As String = ""
    Public FrenzyStarted As Boolean = False

    Public DealarBying As Boolean = False
    Public StopAllDeals As Boolean = False


    ''' <summary>
    ''' Registry of mission characters, filled by AddMissionCharacter. A character's handle
    ''' everywhere else is its position here, so removing an entry would shift the handle of every
    ''' later one.
    ''' </summary>
    Public MISSION_PEDS_NEW As New Collection(Of MissionCharactersCollection)
    ''' <summary>
    ''' Vehicle counterpart of MISSION_PEDS_NEW, read through I_IS_VALID_MISSION_VEHICLE; the same
    ''' positional-handle rule applies.
    ''' </summary>
    Public MISSION_VEHICLES_NEW As New Collection(Of VehicleCollection)
    ''' <summary>
    ''' Named role slots holding indices into MISSION_PEDS_NEW; each slot starts at -1.
    ''' </summary>
    Public iMissionCharList As New MissionCharList
    ''' <summary>
    ''' Named role slots holding indices into MISSION_VEHICLES_NEW; each slot starts at -1.
    ''' </summary>
    Public iMissionVehicleList As New MissionCarList

    ''' <summary>
    ''' StartSmoking appends its props here, and a ped's Metadata.Spliff stores the position of its
    ''' prop. StopSmoking releases the object but keeps the entry, so stored positions stay valid.
    ''' </summary>
    Public GTA_Objects_Collection As New Collection(Of GTA_Objects)

    ''' <summary>
    ''' StartSmoking plays "create_spliff" from this set, and SET_PLAY_ANIM_STASH plays
    ''' "Stash_lookaround" from anims2.
    ''' </summary>
    Public anims As New AnimationSet("amb@smoking_spliff")
    Public anims2 As New AnimationSet("missjacob3")
    Public anims3 As New AnimationSet("amb@drugd_sell")


#Region "HINT TIMER"

    Public gHintTimer As Integer = 2000
    Public gDrawHint As Boolean = False
    Public gHintString As String = ""
#End Region

    ''' <summary>
    ''' Values run from 0 to 6 by implicit numbering; MissionCharacter.CurrentTask is typed with
    ''' this enum.
    ''' </summary>
    Enum TaskList As Integer
        Zero = 0
        EnteringVehicle
        Shooting
        Talking
        Moving
        Fighting
        MadDriving
    End Enum

    ''' <summary>
    ''' Action codes accepted by I_CHARACTER_ACTIONS, which matches on the numeric value.
    ''' SET_FRIENDLY_RESPONSE_TO_AIM and SET_RESPOND_TO_PLAYER_AIM are both 4055, so they reach the
    ''' same branch. Code 1011 has no member here and is matched by its literal.
    ''' </summary>
    Enum CharacterActions
        SET_FOLLOW_CAR = 4002
        SET_FOLLOW_PLAYER = 4001
        SET_SHOOT_AT_PED = 4033
        SET_DRIVE_BY_PED = 4022
        SET_FRIENDLY_RESPONSE_TO_AIM = 4055
        SET_HIDE_FROM_CHAR = 4078
        SET_RESPOND_TO_PLAYER_AIM = 4055
        SET_CLEAR_AREA_OF_CARS = 4099 'VECTOR
        SET_SLIDE_TO_COORD = 4077
        SET_PLAY_ANIM_STASH = 4063
        GET_ANY_COPS_IN_PLACE = 1001
        SET_FIRE_PED_WEAPON_TO_COORD = 4223 '3
        SET_PUT_CHAR_DIRECTLY_INTO_COVER_WITH_COORD = 4455 '3
        SET_PED_FOLLOW_NAV_MESH_TO_COORD = 4323 '7
        RESET_ANY_COPS_IN_PLACE = 1002
        GET_IS_CHAR_SHOOTING_IN_AREA = 1843
        GET_IS_CAR_STOPPED_ON_TRAFFIC_LIGHT = 1701
        SET_PED_SIT_ON_NEAREST_OBJECT = 4188
        SET_CHAR_ACHIEVE_HEADING = 4890
    End Enum

    ''' <summary>
    ''' Sentinel results for GET_IS_CHAR_SHOOTING_IN_AREA. The function's default return is 0, so a
    ''' caller can tell "checked and false" (18430000) apart from "not checked" (0, returned when a
    ''' coordinate parameter was zero).
    ''' </summary>
    Enum ReturnValues_CharacterActions
        SHOOTING_IN_AREA_TRUE = 18431000
        SHOOTING_IN_AREA_FALSE = 18430000
    End Enum

    ''' <summary>
    ''' PedBrainFollowin passes these numbers as the action argument of TASK_CAR_TEMP_ACTION,
    ''' casting each member with CInt.
    ''' </summary>
    Enum CarTempActions
        SlowDownSoftly = 1
        SlowDownHardlyUnusable = 2
        SlowdownSoftlyDriveBackwards = 3
        SlowdownHardlyAnTurnLeft = 4
        SlowdownHardlyAnTurnRight = 5
        SlowDownHardly = 6
        TurnsLeft = 7
        TUrnsRight = 8
        DriveTowards = 9
        SoftTurnRight = 10
        SoftTurnLeft = 11
    End Enum

    ''' <summary>
    ''' I_PED_TALK_SCENARIO picks members by its own scenario numbers, not by these implicit values,
    ''' so reordering the members does not change which line a scenario uses.
    ''' </summary>
    Enum VocabularyLines
        Arrested
        Bump
        Car_On_Fire
        Chased
        Crash_Car
        Crying
        Drink
        Dodge
        Duck
        Fight
        Followed
        Get_Out
        Hurry_Up
        Intimidate
        Late
        Mugging
        Need_A_Vehicle
        Generic_FuckOff
        Surprised
    End Enum

    Enum FollowMissionType
        Wait = 5
        Follow = 12 '13 = ignore all roads
        DriveToPlayer = 21
    End Enum

    ''' <summary>
    ''' TaskFollowVehicle defaults its iDrivingStyle parameter to StayInLane, which is 3.
    ''' </summary>
    Enum FollowDrivingStyle
        Normal = 0
        IgnoreRedLights = 1
        IgnoreStreet = 2
        StayInLane = 3
    End Enum

    ''' <summary>
    ''' Selectors for GetFrenzyInfo; each one maps to a single GET_TIME_SINCE_* native for the local
    ''' player.
    ''' </summary>
    Enum FrenzyInfo
        LastArrest = 0
        SinceDroveOnPavement = 1
        SinceHitPed = 2
        SinceDroveAgainstTraffic = 3
        SinceRanLight = 4
        SinceHitObject = 5
        SinceHitBuilding = 6
        SinceHitCar = 7
    End Enum

#Region "INTEGER INTERGALACTIC"

    ''' <summary>
    ''' Dispatches one action for the mission character at iCharIndex. Returns -1 if the index fails
    ''' I_IS_VALID_MISSION_CHARACTER, otherwise 0 unless a branch sets a code. Param1 defaults to 0
    ''' while Param2 to Param5 default to -1, and several branches treat -1 as "the player" or "use
    ''' the default". Omitting Param1 therefore means index 0, not the player. Unmatched action
    ''' codes do nothing and return 0.
    ''' </summary>
    Public Function I_CHARACTER_ACTIONS(ByVal iCharIndex As Integer, ByVal iAction As Integer, Optional ByVal Param1 As Single = 0, Optional ByVal Param2 As Single = -1, Optional ByVal Param3 As Single = -1, Optional ByVal Param4 As Single = -1, Optional ByVal Param5 As Single = -1) As Integer

        I_CHARACTER_ACTIONS = 0
        ' Every branch below indexes MISSION_PEDS_NEW(iCharIndex) directly, which works only
        ' because this check has already passed.
        If Not (I_IS_VALID_MISSION_CHARACTER(iCharIndex)) Then Return -1

        Select Case iAction
            Case CharacterActions.SET_CHAR_ACHIEVE_HEADING
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Param1 is passed as the heading the ped should turn to.
                Native.Function.Call("TASK_ACHIEVE_HEADING", iChar, Param1)

            Case CharacterActions.SET_PED_SIT_ON_NEAREST_OBJECT
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Param1 to Param4 go straight into the native, after fixed leading arguments and
                ' before fixed trailing ones.
                Native.Function.Call("TASK_SIT_DOWN_ON_NEAREST_OBJECT", iChar, 2, 0, Param1, Param2, Param3, Param4, 0.0F, -2, 1)

            Case CharacterActions.SET_FOLLOW_PLAYER
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Acts only when the ped is more than 10 units away. A ped at 8 units keeps its
                ' current task and the function returns 0. A ped at 15 has its tasks cleared,
                ' walks to a point 4 units around the player, and the function returns 10011000.
                If iChar.Position.DistanceTo(Game.LocalPlayer.Character.Position) > 10 Then
                    iChar.Task.ClearAll()
                    iChar.Task.GoTo(Game.LocalPlayer.Character.Position.Around(4))
                    I_CHARACTER_ACTIONS = 10011000
                End If
                iChar = Nothing

            Case CharacterActions.SET_FOLLOW_CAR 'follow car get closest veicle
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler

                ' Param1 is the chaser's own vehicle index; without a valid one nothing happens. A
                ' Param2 of -1 means follow the player's current vehicle, and any other Param2 is
                ' a mission vehicle index. When Param3 and Param4 are both set, they replace
                ' TaskFollowVehicle's FollowType and Speed defaults.
                If I_IS_VALID_MISSION_VEHICLE(CInt(Param1)) Then
                    ' If Param2 is -1 but the player is on foot, the ElseIf then tests index -1,
                    ' which always fails, so no follow task is issued.
                    If Param2 = -1 And Game.LocalPlayer.Character.isInVehicle Then
                        If Param3 <> -1 And Param4 <> -1 Then
                            TaskFollowVehicle(iChar, MISSION_VEHICLES_NEW(CInt(Param1)).CarHandler, Game.LocalPlayer.Character.CurrentVehicle, Param3, Param4)
                        Else
                            TaskFollowVehicle(iChar, MISSION_VEHICLES_NEW(CInt(Param1)).CarHandler, Game.LocalPlayer.Character.CurrentVehicle)
                        End If
                    ElseIf I_IS_VALID_MISSION_VEHICLE(CInt(Param2)) Then
                        If Param3 <> -1 And Param4 <> -1 Then
                            TaskFollowVehicle(iChar, MISSION_VEHICLES_NEW(CInt(Param1)).CarHandler, MISSION_VEHICLES_NEW(CInt(Param2)).CarHandler, Param3, Param4)
                        Else
                            TaskFollowVehicle(iChar, MISSION_VEHICLES_NEW(CInt(Param1)).CarHandler, MISSION_VEHICLES_NEW(CInt(Param2)).CarHandler)
                        End If
                    End If
                End If
                iChar = Nothing
            Case CharacterActions.SET_SHOOT_AT_PED
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                Dim iTarget As Ped = Nothing

                ' Param1 is the target's mission index; with its default of 0 the target is
                ' mission character 0.
                If I_IS_VALID_MISSION_CHARACTER(CInt(Param1)) Then
                    iTarget = MISSION_PEDS_NEW(CInt(Param1)).PedHandler
                End If

                If iTarget <> Nothing Then
                    ' A Param2 of -1 uses ShootAt's one-argument form; any other value is
                    ' truncated by CInt and passed as the second argument.
                    If Param2 = -1 Then
                        iChar.Task.ShootAt(iTarget)
                    Else
                        iChar.Task.ShootAt(iTarget, CInt(Param2))
                    End If
                End If
                iTarget = Nothing
                iChar = Nothing
            Case CharacterActions.SET_SLIDE_TO_COORD
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Param1 to Param4 are handed to the slide native in order, followed by a fixed
                ' integer literal.
                Native.Function.Call("TASK_CHAR_SLIDE_TO_COORD", iChar, Param1, Param2, Param3, Param4, 1061158912)
                iChar = Nothing
            Case CharacterActions.SET_DRIVE_BY_PED 'drive by closest
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' A Param1 of -1 targets the player. Otherwise Param1 must be a valid mission
                ' character index, or no drive-by is issued.
                If Param1 = -1 Then
                    TaskDriveBy(iChar, Game.LocalPlayer.Character)
                ElseIf I_IS_VALID_MISSION_CHARACTER(CInt(Param1)) Then
                    TaskDriveBy(iChar, MISSION_PEDS_NEW(CInt(Param1)).PedHandler)
                End If

                iChar = Nothing

            Case CharacterActions.SET_PLAY_ANIM_STASH
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Plays "Stash_lookaround" from anims2, with 1000 as the third argument.
                iChar.Task.PlayAnimation(anims2, "Stash_lookaround", 1000)

            Case CharacterActions.SET_RESPOND_TO_PLAYER_AIM
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler

                ' Greets only while the player targets this ped and the ped is not already
                ' speaking, so polling this every tick does not restart the line mid-speech.
                If Game.LocalPlayer.isTargetting(iChar) AndAlso Not (MISSION_PEDS_NEW(iCharIndex).IsTalking) Then
                    iChar.SayAmbientSpeech("GENERIC_HI")
                End If
                iChar = Nothing
            Case CharacterActions.SET_HIDE_FROM_CHAR 'hide behind closest
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' A Param2 of 3 blocks peeking out of cover; any other value, including the
                ' default -1, allows it.
                If Param2 = 3 Then
                    Native.Function.Call("BLOCK_PEEKING_IN_COVER", iChar, True)
                Else
                    Native.Function.Call("BLOCK_PEEKING_IN_COVER", iChar, False)
                End If

                ' The index test comes before the -1 test because -1 is never a valid index. With
                ' Param1 left at 0, the ped hides from mission character 0 if that index is valid,
                ' and otherwise issues no cover task.
                If I_IS_VALID_MISSION_CHARACTER(CInt(Param1)) Then
                    Native.Function.Call("TASK_SEEK_COVER_FROM_PED", iChar, MISSION_PEDS_NEW(CInt(Param1)).PedHandler, 2000)
                ElseIf Param1 = -1 Then
                    Native.Function.Call("TASK_SEEK_COVER_FROM_PED", iChar, Game.LocalPlayer.Character, 2000)
                End If

            Case CharacterActions.SET_FIRE_PED_WEAPON_TO_COORD
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Param1 to Param3 are the coordinates passed to FIRE_PED_WEAPON.
                Native.Function.Call("FIRE_PED_WEAPON", iChar, Param1, Param2, Param3)
                iChar = Nothing
            Case CharacterActions.SET_PED_FOLLOW_NAV_MESH_TO_COORD
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Param1 to Param3 form the destination; the remaining arguments are fixed
                ' literals.
                Native.Function.Call("TASK_FOLLOW_NAV_MESH_TO_COORD", iChar, Param1, Param2, Param3, 2, 8000, 1.0F)
            Case CharacterActions.SET_PUT_CHAR_DIRECTLY_INTO_COVER_WITH_COORD 'TASK_PUT_CHAR_DIRECTLY_INTO_COVER (Char CharID, VECTOR Coords3D, integer time)
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                Native.Function.Call("TASK_PUT_CHAR_DIRECTLY_INTO_COVER", iChar, Param1, Param2, Param3, 5000)
                iChar = Nothing
            Case CharacterActions.RESET_ANY_COPS_IN_PLACE
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Takes the closest ped within 100 units of this character and checks only its
                ' model name. A match increments SeenCops in the character's metadata and returns
                ' SeenCops followed by "1011", parsed as an integer: SeenCops 2 gives 21011. Once
                ' SeenCops reaches 214749 the digits exceed Integer range and CInt throws.
                Dim cop As Ped = World.GetClosestPed(iChar.Position, 100)
                If cop <> Nothing Then
                    If cop.Skin.Model = "F_Y_Platin_03" Then
                        iChar.Metadata.SeenCops += 1 'lets ave some fun
                        I_CHARACTER_ACTIONS = CInt(iChar.Metadata.SeenCops & "101" & 1)
                    End If
                End If
                cop = Nothing
                iChar = Nothing
            ' Literal code with no CharacterActions member; it stores in SeenCops the result of
            ' comparing SeenCops with 0.
            Case 1011
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                iChar.Metadata.SeenCops = (iChar.Metadata.SeenCops = 0)
                iChar = Nothing

            Case CharacterActions.GET_IS_CHAR_SHOOTING_IN_AREA
                ' Runs only when Param1, Param2 and Param3 are all non-zero; otherwise neither
                ' sentinel is set and the result stays 0.
                If Param1 <> 0 And Param2 <> 0 And Param3 <> 0 Then
                    Dim iChar = MISSION_PEDS_NEW(iCharIndex).PedHandler
                    If Native.Function.Call(Of Boolean)("IS_CHAR_SHOOTING_IN_AREA", iChar, Param1, Param2, Param3) Then
                        I_CHARACTER_ACTIONS = ReturnValues_CharacterActions.SHOOTING_IN_AREA_TRUE
                    Else
                        I_CHARACTER_ACTIONS = ReturnValues_CharacterActions.SHOOTING_IN_AREA_FALSE
                    End If
                    iChar = Nothing
                End If

            Case CharacterActions.GET_IS_CAR_STOPPED_ON_TRAFFIC_LIGHT
                Dim iChar As Ped = MISSION_PEDS_NEW(iCharIndex).PedHandler
                ' Starts at -1, so an invalid Param1 vehicle index returns -1. Otherwise the
                ' native's integer result is returned directly, bypassing the default 0.
                Dim iMissionID As Integer = -1
                If I_IS_VALID_MISSION_VEHICLE(CInt(Param1)) Then
                    iMissionID = Native.Function.Call(Of Integer)("IS_CAR_STOPPED_AT_TRAFFIC_LIGHTS", MISSION_VEHICLES_NEW(CInt(Param1)).CarHandler)
                End If
                iChar = Nothing
                Return iMissionID

            Case CharacterActions.SET_CLEAR_AREA_OF_CARS
                ' Clears cars around the point Param1 to Param3 with Param4 as radius, in the same
                ' order as ClearAreaOfCars. The character is not used, though the index check at
                ' the top still applies.
                Native.Function.Call("CLEAR_AREA_OF_CARS", Param1, Param2, Param3, Param4)

        End Select

    End Function

#End Region


#Region "NEW METHODS"

    ''' <summary>
    ''' Tasks iChar to drive ivehicle1 after ivehicle2 through a one-task sequence, and does nothing
    ''' unless all three arguments are set. The defaults give FollowType 3, speed 59.9 and driving
    ''' style StayInLane (3).
    ''' </summary>
    Public Sub TaskFollowVehicle(ByVal iChar As Ped, ByVal ivehicle1 As Vehicle, ByVal ivehicle2 As Vehicle, Optional ByVal FollowType As Integer = 3, Optional ByVal Speed As Single = 59.9, Optional ByVal iDrivingStyle As Integer = FollowDrivingStyle.StayInLane)

        If ivehicle1 <> Nothing And ivehicle2 <> Nothing And iChar <> Nothing Then
            Game.DisplayText("FOLLOWING VEHICLE", 2000)

            ' Both cars are marked as convoy cars before the chase task is issued.
            Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", ivehicle1, 1)
            Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", ivehicle2, 1)


            Dim Seq As New TaskSequence
            ' Ptr receives the sequence handle from OPEN_SEQUENCE_TASK, and the call order
            ' matters. The car task issued between OPEN and CLOSE is recorded into the sequence
            ' instead of running on the ped. TASK_PERFORM_SEQUENCE then hands the sequence to the
            ' ped, and CLEAR_SEQUENCE_TASK releases the handle afterwards.
            Dim Ptr As New Native.Pointer(GetType(TaskSequence))

            Native.Function.Call("OPEN_SEQUENCE_TASK", Ptr)
            Native.Function.Call("TASK_CAR_MISSION", iChar, ivehicle1, ivehicle2, FollowType, Speed, iDrivingStyle, 10.0F, 12)
            Native.Function.Call("CLOSE_SEQUENCE_TASK", Ptr)
            Native.Function.Call("TASK_PERFORM_SEQUENCE", iChar, Ptr)
            Native.Function.Call("CLEAR_SEQUENCE_TASK", Ptr)
        End If

    End Sub

    ''' <summary>
    ''' Issues a one-off driving reaction for the driver at pIndex in vehicle vIndex as it nears a
    ''' target vehicle. A vIndextoFollow of -1 means the player's current vehicle; otherwise it is a
    ''' mission vehicle index, and iType picks the reaction. Meant to be polled: the chasing
    ''' vehicle's Metadata.Distance flag limits it to one reaction per entry into the distance
    ''' window.
    ''' </summary>
    Public Sub PedBrainFollowin(ByVal pIndex As Integer, _
                                ByVal vIndex As Integer, _
                                ByVal vIndextoFollow As Integer, _
                                Optional ByVal iDistanceToTrigger As Single = 30.0F, _
                                Optional ByVal iType As Integer = 0)

        If I_IS_VALID_MISSION_CHARACTER(pIndex) And I_IS_VALID_MISSION_VEHICLE(vIndex) Then

            Dim iVehicle As Vehicle = MISSION_VEHICLES_NEW(vIndex).CarHandler
            Dim iChar As Ped = MISSION_PEDS_NEW(pIndex).PedHandler
            Dim iVictimVehicle As Vehicle = Nothing

            ' If vIndextoFollow is -1 and the player is on foot, the ElseIf tests -1, which fails.
            ' iVictimVehicle then stays Nothing and the routine ends without touching the flag.
            If vIndextoFollow = -1 And Game.LocalPlayer.Character.isInVehicle Then
                iVictimVehicle = Game.LocalPlayer.Character.CurrentVehicle
            ElseIf I_IS_VALID_MISSION_VEHICLE(vIndextoFollow) Then
                iVictimVehicle = MISSION_VEHICLES_NEW(vIndextoFollow).CarHandler
            End If

            If iVehicle <> Nothing And iChar <> Nothing And iVictimVehicle <> Nothing Then

                Dim PointOne As Vector3 = iVehicle.Position
                Dim PointTwo As Vector3 = iVictimVehicle.Position

                ' This fires only inside a distance window. With the default of 30 it reacts at 25
                ' units, but not at 8 or 35. The chaser's Distance flag must also be 0.
                If PointOne.DistanceTo(PointTwo) < iDistanceToTrigger And PointOne.DistanceTo(PointTwo) > 10 And iVehicle.Metadata.Distance = 0 Then 'two seconds delay
                    Dim Destination As Vector3 = iVictimVehicle.Position
                    ' Computed on every firing, though only iType 21 uses it: a street position
                    ' found near a point 9 units around the target vehicle.
                    Dim iDestinationToUse As Vector3 = World.GetNextPositionOnStreet(Destination.Around(9))
                    ' Type 10 and types with no case here (8, 11 to 20, above 21) issue no task,
                    ' yet still set the flag below.
                    Select Case iType
                        Case 0
                            ' Each temporary action is given 1000 as its duration argument.
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SlowDownSoftly), 1000)
                        Case 1
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SlowDownHardly), 1000)
                        Case 2
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SlowdownHardlyAnTurnLeft), 1000)
                        Case 3
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SlowdownHardlyAnTurnRight), 1000)
                        Case 4
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SoftTurnLeft), 1000)
                        Case 5
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.SoftTurnLeft), 1000)
                        Case 6
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.DriveTowards), 1000)
                        Case 7
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.TurnsLeft), 1000)
                        Case 9
                            Native.Function.Call("TASK_CAR_TEMP_ACTION", iChar, iVehicle, CInt(CarTempActions.TUrnsRight), 1000)
                        Case 10
                        Case 21 'follow Vector
                            ' Drives to the street point at speed 5.0, with the remaining
                            ' arguments as fixed literals.
                            Native.Function.Call("TASK_CAR_DRIVE_TO_COORD", iChar, _
                            iVehicle, _
                            iDestinationToUse.X, _
                            iDestinationToUse.Y, _
                            iDestinationToUse.Z, _
                            5.0F, 0, 0, 3, 1.0F, -1)
                    End Select

                    ' Latch: while the flag is 1, further calls inside the window do nothing. With
                    ' the default of 30, distances of 25 then 22 react only at 25. Moving out to
                    ' 35 resets the flag, and coming back to 25 reacts again.
                    iVehicle.Metadata.Distance = 1
                Else
                    ' Any distance of 10 or less, or of at least iDistanceToTrigger, clears the
                    ' latch, so closing to within 10 units also re-arms the reaction for the next
                    ' pass through the window.
                    iVehicle.Metadata.Distance = 0
                End If
            End If
            iVehicle = Nothing
            iChar = Nothing
            iVictimVehicle = Nothing
        End If

    End Sub

#End Region

#Region "METHODS"
    ''' <summary>
    ''' Orders a drive-by at iTarget, skipped when either ped is Nothing; the numeric arguments are
    ''' fixed literals.
    ''' </summary>
    Public Sub TaskDriveBy(ByVal iChar As Ped, ByVal iTarget As Ped)

        If iChar <> Nothing And iTarget <> Nothing Then
            Native.Function.Call("TASK_DRIVE_BY", iChar, iTarget, 0, 0.0F, 2.0F, 0.0F, 200.0F, 4, 1, 50)
        End If
    End Sub
    ''' <summary>
    ''' Same native as the SET_CLEAR_AREA_OF_CARS action, but takes a vector and a radius instead of
    ''' four Singles.
    ''' </summary>
    Public Sub ClearAreaOfCars(ByVal iPos As Vector3, ByVal iRadius As Single)
        Native.Function.Call("CLEAR_AREA_OF_CARS", iPos.X, iPos.Y, iPos.Z, iRadius)
    End Sub

    ''' <summary>
    ''' The speech name is the VocabularyLines member name via ToString, e.g. "Arrested", so renaming
    ''' a member changes the line requested from the game.
    ''' </summary>
    Public Sub I_PED_TALK_SCENARIO(ByVal pIndex As Integer, ByVal iScenario As Integer)

        ' Only scenario 0 assigns a line; every other value leaves iToSay as initialised, and that
        ' still reaches the speech call.
        Dim iToSay As String = ""

        Select Case iScenario
            Case 0 'arrested
                iToSay = VocabularyLines.Arrested.ToString
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

            Case 6

            Case 7

            Case 8

        End Select

        ' AndAlso keeps MISSION_PEDS_NEW(pIndex) from being indexed when the index is invalid. The
        ' IsTalking test stops a new line from cutting off one already playing.
        If I_IS_VALID_MISSION_CHARACTER(pIndex) AndAlso Not (MISSION_PEDS_NEW(pIndex).IsTalking) Then
            MISSION_PEDS_NEW(pIndex).PedHandler.SayAmbientSpeech(iToSay)
        End If

    End Sub

#End Region


#Region "TEXT DEBUG"

    ''' <summary>
    ''' Counts calls to WriteData and WriteData_Safe, including calls whose write fails, and
    ''' supplies the number prefixed to timestamped lines.
    ''' </summary>
    Public SCRIPT_WROTE_LINES As Integer = 0
    Public SHOW_VM_STATS As Boolean = False

    ''' <summary>
    ''' Scratch buffer shared by both writers: it gathers the old file text plus the new line and is
    ''' cleared only after a successful write. If an exception is swallowed before Clear, the
    ''' buffered text stays and is written ahead of the next call's content.
    ''' </summary>
    Private WriteBuffer As New StringBuilder

    ''' <summary>
    ''' Follows the same read, append and rewrite steps as WriteData, on wFileName in the user's
    ''' Documents folder, and takes an extra first argument.
    ''' </summary>
    Public Sub WriteData_Safe(ByVal iObjLock As Object, ByVal wData As String, Optional ByVal ReplaceFile As Boolean = False, Optional ByVal wFileName As String = "AllTxtfiles.txt", Optional ByVal AddTime As Boolean = True)

        Dim Path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        SCRIPT_WROTE_LINES += 1

        Try

            For Each file As String In IO.Directory.EnumerateFiles(Path, wFileName) 'we grab the file and append a text to it. instead of overwriting
                Using objReader1 As New IO.StreamReader(file) 'file that has to be edited
                    ' With ReplaceFile True the old text is not read, so the rewrite below leaves
                    ' only this call's line in the file.
                    If ReplaceFile = True Then

                    Else
                        WriteBuffer.Append(objReader1.ReadToEnd)
                    End If

                End Using
            Next

            If AddTime = True Then
                ' The timestamped form is "<count> <text> @ <Date.Now>", e.g. "7 hello @ "
                ' followed by the current date and time in the machine's culture format.
                WriteBuffer.AppendLine(SCRIPT_WROTE_LINES & " " & wData & " @ " & Date.Now)
            Else
                WriteBuffer.AppendLine(wData)
            End If

            Using obJWriter1 As New IO.StreamWriter(Path & "\" & wFileName) 'we overwrite the orginal file
                obJWriter1.Write(WriteBuffer.ToString)
                WriteBuffer.Clear()

            End Using
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Appends one line to wFileName in the user's Documents folder by reading the whole file into
    ''' WriteBuffer, adding the line and rewriting the file. Each call therefore takes time in
    ''' proportion to the file's size, and without ReplaceFile the file keeps growing.
    ''' </summary>
    Public Sub WriteData(ByVal wData As String, Optional ByVal ReplaceFile As Boolean = False, Optional ByVal wFileName As String = "AllTxtfiles.txt", Optional ByVal AddTime As Boolean = True)
        Dim Path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        SCRIPT_WROTE_LINES += 1
        Try
            ' wFileName is used as a search pattern: the loop reads the existing file, or runs
            ' zero times when there is none, and the writer below then creates it.
            ' AddMissionCharacter passes "AllTxtFiles.txt", which differs from the default only in
            ' case and so names the same file on Windows.
            For Each file As String In IO.Directory.EnumerateFiles(Path, wFileName) 'we grab the file and append a text to it. instead of overwriting
                Using objReader As New IO.StreamReader(file) 'file that has to be edited
                    ' ReplaceFile True skips the read, so the file ends up holding only this
                    ' call's line.
                    If ReplaceFile = True Then
                    Else
                        WriteBuffer.Append(objReader.ReadToEnd)
                    End If

                End Using
            Next

            If AddTime = True Then
                WriteBuffer.AppendLine(SCRIPT_WROTE_LINES & " " & wData & " @ " & Date.Now)
            Else
                WriteBuffer.AppendLine(wData)
            End If

            Using obJWriter As New IO.StreamWriter(Path & "\" & wFileName) 'we overwrite the orginal file
                obJWriter.Write(WriteBuffer.ToString)
                WriteBuffer.Clear()
            End Using
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shared object that callers can hand to WriteData_Safe as its first argument.
    ''' </summary>
    Public WriteObjectLock As New Object


    ''' <summary>
    ''' Registers iPed as a new mission character and returns its index in MISSION_PEDS_NEW, the
    ''' handle that I_CHARACTER_ACTIONS and the other index-taking routines expect. A Nothing ped is
    ''' logged and gives -1. Each call writes log lines through WriteData.
    ''' </summary>
    Public Function AddMissionCharacter(ByVal iPed As Ped, ByVal iName As String, ByVal iLastName As String) As Integer
        WriteData("AddMissionCharacter(" & iName & ")")
        Dim iReturn As Integer = -1

        If iPed <> Nothing Then

            Dim newCharacter As New MissionCharactersCollection
            newCharacter.Agility = 100
            newCharacter.Awareness = 100
            newCharacter.PedHandler = iPed
            newCharacter.Loaded = True
            newCharacter.Name = iName
            newCharacter.LastName = iLastName
            ' The blip is attached before the character is added to the registry; AddBlip would
            ' return Nothing without a ped, but the ped has just been checked here.
            newCharacter.AddBlip(BlipIcon.Standard_Green_Question_Mark, BlipColor.White)
            MISSION_PEDS_NEW.Add(newCharacter)
            ' newCharacter is a fresh instance, so IndexOf finds the slot Add just filled, which is
            ' the last one.
            iReturn = MISSION_PEDS_NEW.IndexOf(newCharacter)
            WriteData("ADD CHARACTER: " & newCharacter.Name, False, "AllTxtFiles.txt")
            WriteData("CREATE MISSION : FINISHED", False, "AllTxtFiles.txt")
            ' Clearing these locals does not affect the stored entry, which keeps its own
            ' reference to the ped.
            newCharacter = Nothing
            iPed = Nothing
            Return iReturn
        Else
            WriteData("FATAL ERROR: ADDemissioncharacter(" & iName & ")", False, "AllTxtFiles.txt")
            Return -1
        End If
    End Function

    ''' <summary>
    ''' A valid index lies in 0 to Count-1 and points to an entry with Loaded set and a ped handle.
    ''' -1 is the "none" value used throughout, e.g. by MissionCharList. With 3 characters, index 3
    ''' or -1 gives False.
    ''' </summary>
    Public Function I_IS_VALID_MISSION_CHARACTER(ByVal iIndex As Integer) As Boolean

        ' The bounds test sits in the outer If, so the entry is indexed only once it is known to
        ' be in range.
        If iIndex <> -1 And iIndex < MISSION_PEDS_NEW.Count And iIndex >= 0 Then
            If MISSION_PEDS_NEW(iIndex).Loaded And MISSION_PEDS_NEW(iIndex).PedHandler <> Nothing Then
                I_IS_VALID_MISSION_CHARACTER = True
            Else
                I_IS_VALID_MISSION_CHARACTER = False
            End If
        Else
            I_IS_VALID_MISSION_CHARACTER = False
        End If

    End Function
    ''' <summary>
    ''' Vehicle counterpart of I_IS_VALID_MISSION_CHARACTER, with the same range and -1 rules,
    ''' requiring a car handle and Loaded. VehicleCollection starts with Loaded False, so an entry
    ''' counts only after something sets Loaded.
    ''' </summary>
    Public Function I_IS_VALID_MISSION_VEHICLE(ByVal iIndex As Integer) As Boolean

        If MISSION_VEHICLES_NEW.Count > iIndex And iIndex <> -1 And iIndex >= 0 Then
            If MISSION_VEHICLES_NEW(iIndex).CarHandler <> Nothing And MISSION_VEHICLES_NEW(iIndex).Loaded = True Then
                I_IS_VALID_MISSION_VEHICLE = True
            Else
                I_IS_VALID_MISSION_VEHICLE = False
            End If
        Else
            I_IS_VALID_MISSION_VEHICLE = False
        End If

    End Function
#Region "VEHICLE COLLECTION"

    ''' <summary>
    ''' One entry of MISSION_VEHICLES_NEW, wrapping a game vehicle with a name, a blip and an
    ''' integer owner; Loaded gates I_IS_VALID_MISSION_VEHICLE.
    ''' </summary>
    Public Class VehicleCollection
        Private _name As String
        Private _carHandler As Vehicle
        Private _blip As Blip
        Private _owner As Integer
        Private _loaded As Boolean
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property CarHandler() As Vehicle
            Get
                Return _carHandler
            End Get
            Set(ByVal value As Vehicle)
                _carHandler = value
            End Set
        End Property
        Public Property Blip() As Blip
            Get
                Return _blip
            End Get
            Set(ByVal value As Blip)
                _blip = value
            End Set
        End Property

        Public Property Owner() As Integer
            Get
                Return _owner
            End Get
            Set(ByVal value As Integer)
                _owner = value
            End Set
        End Property

        Public Property Loaded() As Boolean
            Get
                Return _loaded
            End Get
            Set(ByVal value As Boolean)
                _loaded = value
            End Set
        End Property

        Public Sub New()
            Loaded = False
        End Sub

        ''' <summary>
        ''' Releases the vehicle to the game, deletes it and clears Loaded so later validity checks
        ''' reject this entry; CarHandler keeps its reference. Always returns True, even when there
        ''' was no vehicle.
        ''' </summary>
        Public Function Destroy() As Boolean
            If CarHandler <> Nothing Then
                CarHandler.NoLongerNeeded()
                CarHandler.Delete()
                Loaded = False
            End If
            Return True
        End Function

    End Class
#End Region

#Region "Int Inventory"

    ''' <summary>
    ''' One held item with a name, an optional model name and a Single count, so fractional amounts
    ''' can be stored.
    ''' </summary>
    Public Class HoldingItem
        Private _name As String
        Private _count As Single
        Private _model As String
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property Count() As Single
            Get
                Return _count
            End Get
            Set(ByVal value As Single)
                _count = value
            End Set
        End Property

        Public Property Model() As String
            Get
                Return _model
            End Get
            Set(ByVal value As String)
                _model = value
            End Set
        End Property

        Public Sub New()
            Name = ""
            Count = 0.0F
            Model = ""
        End Sub

    End Class

#End Region


#Region "GENERIC PED CLASSES"

    ''' <summary>
    ''' Base record for a mission character: the ped handle plus names, task state, carried objects,
    ''' held items and a few numeric traits. Loaded, not the handle alone, decides validity in
    ''' I_IS_VALID_MISSION_CHARACTER.
    ''' </summary>
    Public Class MissionCharacter
        Private _name As String
        Private _lastName As String
        Private _taskID As Integer
        Private _target As Integer
        Private _blip As Blip
        Private _currentTask As TaskList
        Private _pedHandler As Ped
        Private _loaded As Boolean
        Private _inventory As Collection(Of GTA_Objects)
        Private _holding As Collection(Of HoldingItem)
        Private _phoneNumber As String
        ''' <summary>
        ''' Index into MISSION_VEHICLES_NEW, set to -1 by the constructor to mean no vehicle.
        ''' </summary>
        Private _missionVehicle As Integer
        Private _agility As Integer
        Private _awareness As Integer
        Private _missionCounter As Integer

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property LastName() As String
            Get
                Return _lastName
            End Get
            Set(ByVal value As String)
                _lastName = value
            End Set
        End Property

        Public Property TaskID() As Integer
            Get
                Return _taskID
            End Get
            Set(ByVal value As Integer)
                _taskID = value
            End Set
        End Property

        Public Property Target() As Integer
            Get
                Return _target
            End Get
            Set(ByVal value As Integer)
                _target = value
            End Set
        End Property

        Public Property Blip() As Blip
            Get
                Return _blip
            End Get
            Set(ByVal value As Blip)
                _blip = value
            End Set
        End Property

        Public Property CurrentTask() As TaskList
            Get
                Return _currentTask
            End Get
            Set(ByVal value As TaskList)
                _currentTask = value
            End Set
        End Property

        Public Property PedHandler() As Ped
            Get
                Return _pedHandler
            End Get
            Set(ByVal value As Ped)
                _pedHandler = value
            End Set
        End Property

        Public Property Loaded() As Boolean
            Get
                Return _loaded
            End Get
            Set(ByVal value As Boolean)
                _loaded = value
            End Set
        End Property

        ''' <summary>
        ''' Inventory
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Inventory() As Collection(Of GTA_Objects)
            Get
                Return _inventory
            End Get
            Set(ByVal value As Collection(Of GTA_Objects))
                _inventory = value
            End Set
        End Property

        Public Property Holding() As Collection(Of HoldingItem)
            Get
                Return _holding
            End Get
            Set(ByVal value As Collection(Of HoldingItem))
                _holding = value
            End Set
        End Property

        ''' <summary>
        ''' When Holding exists, overwrites the item at iIndex if iIndex is below Count and not -1,
        ''' and returns -1 whether or not a write happened. Only when Holding is Nothing does it
        ''' create the list with one new item and return 1. The constructor always creates Holding,
        ''' so that path needs Holding to have been set to Nothing afterwards.
        ''' </summary>
        Public Function SetHoldingItem(ByVal iIndex As Integer, ByVal iName As String, ByVal iCount As Single, Optional ByVal iModel As String = "") As Integer
            SetHoldingItem = -1
            If Holding IsNot Nothing Then
                If iIndex < Holding.Count And iIndex <> -1 Then
                    Holding(iIndex).Name = iName
                    Holding(iIndex).Count = iCount
                    Holding(iIndex).Model = iModel
                End If
            Else

                Dim newHoldingItem As New HoldingItem
                newHoldingItem.Count = iCount
                newHoldingItem.Name = iName
                ' Model is assigned only when iModel is non-empty; otherwise the value set by the
                ' HoldingItem constructor stays.
                If iModel <> "" Then
                    newHoldingItem.Model = iModel
                End If
                Holding = New Collection(Of HoldingItem)
                Holding.Add(newHoldingItem)
                SetHoldingItem = 1
                newHoldingItem = Nothing

            End If

        End Function

        ''' <summary>
        ''' Appends a new item and returns its index, which is Count-1 because the item is a fresh
        ''' instance; Holding is created first if it is Nothing.
        ''' </summary>
        Public Function AddHoldingItem(ByVal iName As String, ByVal iCount As Single, Optional ByVal iModel As String = "") As Integer
            AddHoldingItem = -1
            Dim newHoldingItem As New HoldingItem
            newHoldingItem.Count = iCount
            newHoldingItem.Name = iName
            If iModel <> "" Then
                newHoldingItem.Model = iModel
            End If
            If Holding IsNot Nothing Then
                Holding.Add(newHoldingItem)
                AddHoldingItem = Holding.IndexOf(newHoldingItem)
            Else
                Holding = New Collection(Of HoldingItem)
                Holding.Add(newHoldingItem)
                AddHoldingItem = Holding.IndexOf(newHoldingItem)
            End If

            newHoldingItem = Nothing

        End Function

        ''' <summary>
        ''' Default indexer, so an instance can be indexed directly: character(0) gives Holding(0).
        ''' An index at or past Count, or -1, gives Nothing instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property GetHoldingItem(ByVal iIndex As Integer) As HoldingItem
            Get
                If iIndex < Holding.Count And iIndex <> -1 Then
                    Return Holding(iIndex)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property PhoneNumber() As String
            Get
                Return _phoneNumber
            End Get
            Set(ByVal value As String)
                _phoneNumber = value
            End Set
        End Property

        Public Property MissionVehicle() As Integer
            Get
                Return _missionVehicle
            End Get
            Set(ByVal value As Integer)
                _missionVehicle = value
            End Set
        End Property
        Public Property Agility() As Integer
            Get
                Return _agility
            End Get
            Set(ByVal value As Integer)
                _agility = value
            End Set
        End Property
        Public Property Awareness() As Integer
            Get
                Return _awareness
            End Get
            Set(ByVal value As Integer)
                _awareness = value
            End Set
        End Property
        Public Property MissionCounter() As Integer
            Get
                Return _missionCounter
            End Get
            Set(ByVal value As Integer)
                _missionCounter = value
            End Set
        End Property

        ''' <summary>
        ''' Fresh characters start unloaded, with empty Inventory and Holding lists, no vehicle
        ''' (-1), Agility and Awareness of 100 and MissionCounter 0.
        ''' </summary>
        Sub New()
            Blip = Nothing
            Loaded = False
            Inventory = New Collection(Of GTA_Objects)
            Holding = New Collection(Of HoldingItem)
            PhoneNumber = ""
            MissionVehicle = -1
            Agility = 100
            Awareness = 100
            MissionCounter = 0
        End Sub


        ''' <summary>
        ''' Reports whether the ped's ambient speech is playing, or False when there is no ped;
        ''' callers use it to avoid talking over a line in progress.
        ''' </summary>
        Public Function IsTalking() As Boolean
            IsTalking = False

            If PedHandler <> Nothing Then
                Return Native.Function.Call(Of Boolean)("IS_AMBIENT_SPEECH_PLAYING", PedHandler)
            End If
        End Function

        ''' <summary>
        ''' Without an object or a ped the function ends with no Return and so yields False, the
        ''' Boolean default.
        ''' </summary>
        Public Function IsTouchingObject(ByVal dObject As GTA.Object) As Boolean

            If dObject <> Nothing And PedHandler <> Nothing Then
                Return (Native.Function.Call(Of Boolean)("IS_CHAR_TOUCHING_OBJECT", PedHandler, dObject))
            End If

        End Function

        ''' <summary>
        ''' Attaches a blip to the ped, stores it in Blip and returns it. Without a ped it returns
        ''' Nothing and leaves Blip unchanged.
        ''' </summary>
        Public Function AddBlip(Optional ByVal bIcon As BlipIcon = BlipIcon.Misc_Club, Optional ByVal bColor As BlipColor = BlipColor.Red, Optional ByVal bSize As Integer = 1) As Blip
            If PedHandler <> Nothing Then
                Blip = PedHandler.AttachBlip
                Blip.Icon = bIcon
                Blip.Color = bColor
                Return Blip
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Deletes the ped, clears Loaded and empties Holding, and always returns True.
        ''' </summary>
        Public Function Destroy(Optional ByVal RemoveSmooth As Boolean = False) As Boolean
            Destroy = True

            If PedHandler <> Nothing Then
                If RemoveSmooth = False Then
                    PedHandler.NoLongerNeeded()
                    PedHandler.Delete()
                ElseIf RemoveSmooth = True Then
                    PedHandler.NoLongerNeeded()
                    PedHandler.Delete()
                End If
                ' PedHandler still references the deleted ped afterwards; Loaded False is what
                ' makes I_IS_VALID_MISSION_CHARACTER reject the entry. The entry keeps its slot,
                ' so later indices do not shift.
                Loaded = False
                Holding.Clear()
            End If
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Element type of MISSION_PEDS_NEW: a MissionCharacter with one extra integer, Branches.
    ''' </summary>
    Public Class MissionCharactersCollection
        Inherits MissionCharacter
        Private _branches As Integer
        Public Property Branches() As Integer
            Get
                Return _branches
            End Get
            Set(ByVal value As Integer)
                _branches = value
            End Set
        End Property

        Sub New()
            MyBase.New()
        End Sub
    End Class

#End Region

#Region "ENTITIES"

#Region "VEHICLES"

    ''' <summary>
    ''' Include list of mission cars, which are neccessary
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MissionCarList
        ''' <summary>
        ''' Each slot stores an index into MISSION_VEHICLES_NEW. The constructor sets every slot to
        ''' -1, which the validity check rejects, so an unassigned role never resolves to a vehicle.
        ''' </summary>
        Private _convoyLead As Integer
        Private _convoy1 As Integer
        Private _convoy2 As Integer
        Private _convoy3 As Integer
        Private _convoy4 As Integer
        Private _convoy5 As Integer
        Private _convoy6 As Integer
        Private _convoy7 As Integer
        Private _copCar As Integer
        Public Property ConvoyLead() As Integer
            Get
                Return _convoyLead
            End Get
            Set(ByVal value As Integer)
                _convoyLead = value
            End Set
        End Property
        Public Property Convoy1() As Integer
            Get
                Return _convoy1
            End Get
            Set(ByVal value As Integer)
                _convoy1 = value
            End Set
        End Property
        Public Property Convoy2() As Integer
            Get
                Return _convoy2
            End Get
            Set(ByVal value As Integer)
                _convoy2 = value
            End Set
        End Property
        Public Property Convoy3() As Integer
            Get
                Return _convoy3
            End Get
            Set(ByVal value As Integer)
                _convoy3 = value
            End Set
        End Property
        Public Property Convoy4() As Integer
            Get
                Return _convoy4
            End Get
            Set(ByVal value As Integer)
                _convoy4 = value
            End Set
        End Property

        Public Property Convoy5() As Integer
            Get
                Return _convoy5
            End Get
            Set(ByVal value As Integer)
                _convoy5 = value
            End Set
        End Property

        Public Property Convoy6() As Integer
            Get
                Return _convoy6
            End Get
            Set(ByVal value As Integer)
                _convoy6 = value
            End Set
        End Property
        Public Property Convoy7() As Integer
            Get
                Return _convoy7
            End Get
            Set(ByVal value As Integer)
                _convoy7 = value
            End Set
        End Property

        Public Property CopCar() As Integer
            Get
                Return _copCar
            End Get
            Set(ByVal value As Integer)
                _copCar = value
            End Set
        End Property

        Public Sub New()
            ConvoyLead = -1
            Convoy1 = -1
            Convoy2 = -1
            Convoy3 = -1
            Convoy4 = -1
            Convoy5 = -1
            Convoy6 = -1
            Convoy7 = -1
            CopCar = -1
        End Sub

    End Class

#End Region

#Region "PEDS"
    ''' <summary>
    ''' Named roles holding indices into MISSION_PEDS_NEW. All twenty start at -1, which
    ''' I_IS_VALID_MISSION_CHARACTER rejects, so a role must be given an index from
    ''' AddMissionCharacter before use.
    ''' </summary>
    Public Class MissionCharList
        Private _bodyguard As Integer
        Private _femHater As Integer
        Private _copper As Integer
        Private _thug1 As Integer
        Private _thug2 As Integer
        Private _temp As Integer
        Private _convoy1 As Integer
        Private _convoy2 As Integer
        Private _convoy3 As Integer
        Private _convoy4 As Integer
        Private _convoy5 As Integer
        Private _convoy6 As Integer
        Private _convoy7 As Integer
        Private _dummy As Integer
        Private _carSalesman As Integer
        Private _shotta1 As Integer
        Private _shotta2 As Integer
        Private _shotta3 As Integer
        Private _shotta4 As Integer
        Private _boss As Integer

        Public Property Bodyguard() As Integer
            Get
                Return _bodyguard
            End Get
            Set(ByVal value As Integer)
                _bodyguard = value
            End Set
        End Property
        Public Property FemHater() As Integer
            Get
                Return _femHater
            End Get
            Set(ByVal value As Integer)
                _femHater = value
            End Set
        End Property
        Public Property Copper() As Integer
            Get
                Return _copper
            End Get
            Set(ByVal value As Integer)
                _copper = value
            End Set
        End Property

        Public Property Thug1() As Integer
            Get
                Return _thug1
            End Get
            Set(ByVal value As Integer)
                _thug1 = value
            End Set
        End Property
        Public Property Thug2() As Integer
            Get
                Return _thug2
            End Get
            Set(ByVal value As Integer)
                _thug2 = value
            End Set
        End Property
        Public Property Temp() As Integer
            Get
                Return _temp
            End Get
            Set(ByVal value As Integer)
                _temp = value
            End Set
        End Property
        Public Property Convoy1() As Integer
            Get
                Return _convoy1
            End Get
            Set(ByVal value As Integer)
                _convoy1 = value
            End Set
        End Property
        Public Property Convoy2() As Integer
            Get
                Return _convoy2
            End Get
            Set(ByVal value As Integer)
                _convoy2 = value
            End Set
        End Property

        Public Property Convoy3() As Integer
            Get
                Return _convoy3
            End Get
            Set(ByVal value As Integer)
                _convoy3 = value
            End Set
        End Property

        Public Property Convoy4() As Integer
            Get
                Return _convoy4
            End Get
            Set(ByVal value As Integer)
                _convoy4 = value
            End Set
        End Property

        Public Property Convoy5() As Integer
            Get
                Return _convoy5
            End Get
            Set(ByVal value As Integer)
                _convoy5 = value
            End Set
        End Property
        Public Property Convoy6() As Integer
            Get
                Return _convoy6
            End Get
            Set(ByVal value As Integer)
                _convoy6 = value
            End Set
        End Property
        Public Property Convoy7() As Integer
            Get
                Return _convoy7
            End Get
            Set(ByVal value As Integer)
                _convoy7 = value
            End Set
        End Property

        Public Property Dummy() As Integer
            Get
                Return _dummy
            End Get
            Set(ByVal value As Integer)
                _dummy = value
            End Set
        End Property
        Public Property CarSalesman() As Integer
            Get
                Return _carSalesman
            End Get
            Set(ByVal value As Integer)
                _carSalesman = value
            End Set
        End Property
        Public Property Shotta1() As Integer
            Get
                Return _shotta1
            End Get
            Set(ByVal value As Integer)
                _shotta1 = value
            End Set
        End Property
        Public Property Shotta2() As Integer
            Get
                Return _shotta2
            End Get
            Set(ByVal value As Integer)
                _shotta2 = value
            End Set
        End Property
        Public Property Shotta3() As Integer
            Get
                Return _shotta3
            End Get
            Set(ByVal value As Integer)
                _shotta3 = value
            End Set
        End Property
        Public Property Shotta4() As Integer
            Get
                Return _shotta4
            End Get
            Set(ByVal value As Integer)
                _shotta4 = value
            End Set
        End Property
        Public Property Boss() As Integer
            Get
                Return _boss
            End Get
            Set(ByVal value As Integer)
                _boss = value
            End Set
        End Property

        Public Sub New()
            Bodyguard = -1
            FemHater = -1
            Copper = -1
            Thug1 = -1
            Thug2 = -1
            Temp = -1
            Convoy1 = -1
            Convoy2 = -1
            Convoy3 = -1
            Convoy4 = -1
            Convoy5 = -1
            Convoy6 = -1
            Convoy7 = -1
            Dummy = -1
            CarSalesman = -1
            Shotta1 = -1
            Shotta2 = -1
            Shotta3 = -1
            Shotta4 = -1
            Boss = -1
        End Sub

    End Class
#End Region

#Region "OBJECTS"

    ''' <summary>
    ''' Wrapper for a spawned game object, with a name, loaded and in-mission flags and an optional
    ''' light; StartSmoking fills one per prop.
    ''' </summary>
    Public Class GTA_Objects
        Private _isLoaded As Boolean
        Private _objectHandler As GTA.Object
        Private _name As String
        Private _inMission As Boolean
        Private _light As GTA.Light
        Public Property isLoaded() As Boolean
            Get
                Return _isLoaded
            End Get
            Set(ByVal value As Boolean)
                _isLoaded = value
            End Set
        End Property
        Public Property ObjectHandler() As GTA.Object
            Get
                Return _objectHandler
            End Get
            Set(ByVal value As GTA.Object)
                _objectHandler = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property inMission() As Boolean
            Get
                Return _inMission
            End Get
            Set(ByVal value As Boolean)
                _inMission = value
            End Set
        End Property
        ''' <summary>
        ''' The setter is private, so AddLight is the only way Light gets set.
        ''' </summary>
        Public Property Light() As GTA.Light
            Get
                Return _light
            End Get
            Private Set(ByVal value As GTA.Light)
                _light = value
            End Set
        End Property
        ''' <summary>
        ''' Creates an enabled light at the object's current position and stores it in Light, or
        ''' returns False without an object. The colour defaults to Azure: iColor left as Nothing
        ''' equals the default Color and keeps Azure. An iRange of 0 leaves Range unset. For
        ''' example, AddLight(5) gives an Azure light of range 5.
        ''' </summary>
        Public Function AddLight(Optional ByVal iRange As Single = 0, Optional ByVal iColor As Drawing.Color = Nothing) As Boolean
            If ObjectHandler = Nothing Then Return False
            Dim newLight As New GTA.Light
            newLight.Color = Color.Azure
            If iColor <> Nothing Then
                newLight.Color = iColor
            End If
            If iRange <> 0 Then
                newLight.Range = iRange
            End If
            newLight.Position = ObjectHandler.Position
            newLight.Enabled = True
            Me.Light = newLight
            newLight = Nothing
            Return True
        End Function

        ''' <summary>
        ''' New wrappers start unloaded, out of mission and named "Default".
        ''' </summary>
        Public Sub New()
            isLoaded = False
            Name = "Default"
            inMission = False
        End Sub
    End Class

#End Region

#End Region

#Region "GAME API"

#Region "Sounds"
    ''' <summary>
    ''' Created on first use by PlayMp3 and then reused for every later file.
    ''' </summary>
    Public I_mp3Player As WMPLib.WindowsMediaPlayer

    ''' <summary>
    ''' Acts only when iPed is set, and iType picks the path. Type 0 preloads the named stream and
    ''' plays it from a newly spawned object, type 1 obtains a sound id and releases it, and type 2
    ''' has no statements.
    ''' </summary>
    Public Sub PlaySoundFromPed(ByVal iPed As Ped, Optional ByVal iSound As String = "RADIO_EXTRATRACKS_NOFRAID", Optional ByVal iType As Integer = 0)
        If iPed <> Nothing Then
            Select Case iType
                Case 0

                    ' Waits for the stream a little at a time, and gives up after five seconds.
                    Dim iWaited As Integer = 0
                    While Native.Function.Call(Of Integer)("PRELOAD_STREAM", iSound) <> 1
                        If iWaited >= 5000 Then Exit Sub
                        ' Yielding 10 ms per poll keeps the game running; after about 500 polls
                        ' the 5000 ms limit returns without playing anything.
                        Game.WaitInCurrentScript(10)
                        iWaited += 10
                    End While

                    ' The stream's source object spawns at the local player's position, not at
                    ' iPed's; iPed only gates the call.
                    Dim iPackage As GTA.Object = World.CreateObject("cj_coke_pack", Game.LocalPlayer.Character.Position)
                    If iPackage IsNot Nothing Then
                        ' The shown text is "stream LOADED" followed by the Boolean result of
                        ' PLAY_STREAM_FROM_OBJECT rendered as text.
                        Game.DisplayText("stream LOADED" & Native.Function.Call(Of Boolean)("PLAY_STREAM_FROM_OBJECT", iPackage, 1), 1900)

                    End If
                Case 1

                    Dim soundId As Integer = Native.Function.Call(Of Integer)("GET_SOUND_ID") 'You need to wait for this to be equal to a number 

                    ' The id is released straight after it is obtained.
                    Native.Function.Call("RELEASE_SOUND_ID", soundId)
                Case 2


            End Select

        End If
    End Sub
    ''' <summary>
    ''' Reuses one player across calls; assigning URL hands it the new file in place of whatever it
    ''' had before.
    ''' </summary>
    Public Sub PlayMp3(ByVal iFilename As String)
        If I_mp3Player IsNot Nothing Then
            I_mp3Player.URL = iFilename
        Else
            ' Creates the COM object from its CLSID at run time and stores it late-bound in
            ' I_mp3Player; this happens only on the first call.
            Dim WmpType As Type = Type.GetTypeFromCLSID(New Guid("6BF52A52-394A-11D3-B153-00C04F79FAA6"))
            I_mp3Player = Activator.CreateInstance(WmpType)

            I_mp3Player.URL = iFilename

        End If
    End Sub

#End Region
    ''' <summary>
    ''' Returns the selected time-since counter for the local player. Line is Static and persists
    ''' across calls, so an iType outside 0 to 7 leaves it unchanged and returns the previous
    ''' result. For example, a call with 2 returning 4000 followed by a call with 9 returns 4000
    ''' again; before any valid call the result is 0.
    ''' </summary>
    Public Function GetFrenzyInfo(ByVal iType As Integer) As Integer
        Static Line As Integer = 0
        Select Case iType
            Case FrenzyInfo.LastArrest
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_LAST_ARREST", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceDroveOnPavement
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_DROVE_ON_PAVEMENT", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceHitPed
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_PED", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceDroveAgainstTraffic
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_DROVE_AGAINST_TRAFFIC", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceRanLight
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_RAN_LIGHT", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceHitObject
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_OBJECT", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceHitBuilding
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_BUILDING", Game.LocalPlayer.Index)
            Case FrenzyInfo.SinceHitCar
                Line = Native.Function.Call(Of Integer)("GET_TIME_SINCE_PLAYER_HIT_CAR", Game.LocalPlayer.Index)
        End Select
        Return Line
    End Function

#Region "Smoking"
    ''' <summary>
    ''' Animation flags for create_spliff, built from a fixed integer.
    ''' </summary>
    Dim flags As GTA.AnimationFlags = 3328

    ''' <summary>
    ''' Unarms the ped, plays create_spliff, spawns a prop in the left hand and records it in
    ''' GTA_Objects_Collection. After the animation ends, it stores the prop's index in
    ''' Metadata.Spliff for StopSmoking. Does nothing for a Nothing ped.
    ''' </summary>
    Public Sub StartSmoking(ByVal iPed As GTA.Ped)

        If iPed <> Nothing Then
            iPed.Weapons.Unarmed.Select()

            iPed.Animation.Play(anims, "create_spliff", 8.0F, flags)
            Dim NewObject As New IntergalacticVariables.GTA_Objects

            ' The object model is given by a fixed number.
            Dim MyObject As GTA.Object = World.CreateObject(-785338897, iPed.Position)

            ' If the object fails to spawn, the animation keeps playing but no prop is recorded
            ' and Spliff is not set.
            If MyObject Is Nothing Then Exit Sub

            ' The offset and rotation relative to the left-hand bone are fixed values.
            MyObject.AttachToPed(iPed, GTA.Bone.LeftHand, New GTA.Vector3(0.14, 0.03, 0.04), New GTA.Vector3(2.21, -0.12, 0))

            NewObject.ObjectHandler = MyObject
            NewObject.isLoaded = True
            NewObject.Name = "ASDAS"

            GTA_Objects_Collection.Add(NewObject)


            ' Blocks this script until the animation finishes, and only then writes the index, so
            ' a StopSmoking call during the animation finds no new index.
            iPed.Animation.WaitUntilFinished(anims, "create_spliff")

            iPed.Metadata.Spliff = GTA_Objects_Collection.IndexOf(NewObject)
            NewObject = Nothing
            MyObject = Nothing

        End If

    End Sub
    ''' <summary>
    ''' Detaches the prop recorded in Metadata.Spliff and hands it back to the game, then sets
    ''' Spliff to -1 so a second call does nothing. The collection entry stays, keeping other stored
    ''' indices valid.
    ''' </summary>
    Public Sub StopSmoking(ByVal iPed As GTA.Ped)
        ' Spliff must hold a value before its range is tested, so a ped with no recorded prop is
        ' skipped.
        If iPed.Metadata.Spliff IsNot Nothing Then
            If iPed.Metadata.Spliff < GTA_Objects_Collection.Count And iPed.Metadata.Spliff <> -1 Then
                GTA_Objects_Collection(iPed.Metadata.Spliff).ObjectHandler.Detach()
                GTA_Objects_Collection(iPed.Metadata.Spliff).ObjectHandler.NoLongerNeeded()
                iPed.Metadata.Spliff = -1
            End If
        End If
    End Sub

#End Region

#End Region


End Module
