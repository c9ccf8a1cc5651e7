' Stand-in for the script hook's native calls: each name that the scripts call, worked out on the
' stand-in world; an unknown name throws. TASK_* orders are recorded on the ped, not carried out.
Namespace GTA.Native
    Public NotInheritable Class Pointer
        Friend Value As Object

        Public Sub New(ByVal type As Type)
            Value = If(type.IsValueType, Activator.CreateInstance(type), Nothing)
        End Sub

        Public Shared Widening Operator CType(ByVal pointer As Pointer) As Integer
            Return Convert.ToInt32(pointer.Value)
        End Operator
    End Class

    Public NotInheritable Class [Function]
        Public Shared Sub [Call](ByVal name As String, ByVal ParamArray args As Object())
            Run(name, args)
        End Sub

        Public Shared Function [Call](Of T)(ByVal name As String, ByVal ParamArray args As Object()) As T
            Return CType(Convert.ChangeType(Run(name, args), GetType(T)), T)
        End Function

        ''' <summary>A float argument: the game reads an Integer's bits as they stand.</summary>
        Private Shared Function Num(ByVal value As Object) As Single
            If TypeOf value Is Integer Then Return BitConverter.ToSingle(BitConverter.GetBytes(CInt(value)), 0)
            Return Convert.ToSingle(value)
        End Function

        Private Shared Function Run(ByVal name As String, ByVal args As Object()) As Object
            Select Case name
                Case "GET_INT_STAT"
                    Return World.Stat(CInt(args(0)))
                Case "SET_INT_STAT"
                    World.Stats(CInt(args(0))) = CInt(args(1))
                Case "GENERATE_RANDOM_INT_IN_RANGE"
                    DirectCast(args(2), Pointer).Value = World.Random.Next(CInt(args(0)), CInt(args(1)))
                Case "GET_TIME_OF_DAY"
                    DirectCast(args(0), Pointer).Value = World.Clock().Hour
                    DirectCast(args(1), Pointer).Value = World.Clock().Minute
                Case "GET_CURRENT_DATE"
                    DirectCast(args(0), Pointer).Value = World.Clock().Day
                    DirectCast(args(1), Pointer).Value = World.Clock().Month
                Case "GET_TIME_SINCE_LAST_ARREST", "GET_TIME_SINCE_PLAYER_DROVE_ON_PAVEMENT", "GET_TIME_SINCE_PLAYER_HIT_PED",
                     "GET_TIME_SINCE_PLAYER_DROVE_AGAINST_TRAFFIC", "GET_TIME_SINCE_PLAYER_RAN_LIGHT", "GET_TIME_SINCE_PLAYER_HIT_OBJECT",
                     "GET_TIME_SINCE_PLAYER_HIT_BUILDING", "GET_TIME_SINCE_PLAYER_HIT_CAR"
                    Return World.TimeSince(name.Substring("GET_TIME_SINCE_".Length))
                Case "GET_NUMBER_OF_INJURED_PEDS_IN_RANGE"
                    Dim centre As New Vector3(Num(args(0)), Num(args(1)), Num(args(2)))
                    Return World.All(Of Ped)().Count(Function(p) Not p.isAlive AndAlso p.Position.DistanceTo(centre) <= Num(args(3)))
                Case "HAS_PICKUP_BEEN_COLLECTED"
                    Return DirectCast(args(0), Pickup).Collected
                Case "BLOCK_PED_WEAPON_SWITCHING"
                    DirectCast(args(0), Ped).CanSwitchWeapons = False
                Case "SET_OBJECT_SCALE"
                    DirectCast(args(0), [Object]).Scale = Num(args(1))
                Case "BLOCK_PEEKING_IN_COVER"
                    DirectCast(args(0), Ped).PeekingBlocked = CBool(args(1))
                Case "MARK_CAR_AS_CONVOY_CAR"
                    DirectCast(args(0), Vehicle).Convoy = CBool(args(1))
                Case "CLEAR_AREA_OF_CARS"
                    Dim centre As New Vector3(Num(args(0)), Num(args(1)), Num(args(2)))
                    For Each car As Vehicle In World.All(Of Vehicle)()
                        If car.Driver Is Nothing AndAlso car.Position.DistanceTo(centre) <= Num(args(3)) Then car.Delete()
                    Next
                Case "IS_AMBIENT_SPEECH_PLAYING"
                    Return DirectCast(args(0), Ped).SpeechUntil > Date.Now
                Case "IS_CHAR_TOUCHING_OBJECT"
                    ' Touching is taken as the two centres being within 1 unit of each other, with
                    ' no sizes or collision tested as the game would.
                    Return DirectCast(args(0), Ped).Position.DistanceTo(DirectCast(args(1), [Object]).Position) <= 1
                Case "IS_CHAR_SHOOTING_IN_AREA"
                    ' Shooting: the ped's last order is to fire; the area: within 20 m of the point given.
                    Dim ped As Ped = DirectCast(args(0), Ped)
                    Dim shooting As Boolean = ped.LastOrder.StartsWith("ShootAt") OrElse ped.LastOrder.StartsWith("FIRE_PED_WEAPON")
                    Return shooting AndAlso ped.Position.DistanceTo(New Vector3(Num(args(1)), Num(args(2)), Num(args(3)))) <= 20
                Case "IS_CAR_STOPPED_AT_TRAFFIC_LIGHTS"
                    ' A car stands when nobody drives it or its driver has no order to drive.
                    Dim driver As Ped = DirectCast(args(0), Vehicle).Driver
                    Dim driving As Boolean = driver IsNot Nothing AndAlso (driver.LastOrder.StartsWith("DriveTo") OrElse driver.LastOrder.StartsWith("TASK_CAR"))
                    Return If(driving, 0, 1)
                Case "PRELOAD_STREAM"
                    ' The first call starts loading the stream; it is loaded from the next call on. A
                    ' stream with no name never loads.
                    If CStr(args(0)) = "" Then Return 0
                    Return If(World.Streams.Add(CStr(args(0))), 0, 1)
                Case "PLAY_STREAM_FROM_OBJECT"
                    Dim thing As [Object] = DirectCast(args(0), [Object])
                    If Not Script.Exists(thing) OrElse World.Streams.Count = 0 Then Return False
                    thing.Stream = World.Streams.Last()
                    Return True
                Case "GET_SOUND_ID"
                    Dim id As Integer = World.NewHandle()
                    World.Sounds.Add(id)
                    Return id
                Case "RELEASE_SOUND_ID"
                    World.Sounds.Remove(CInt(args(0)))
                Case "OPEN_SEQUENCE_TASK"
                    Dim id As Integer = World.NewHandle()
                    World.OpenSequence = New TaskSequence
                    World.Sequences(id) = World.OpenSequence
                    DirectCast(args(0), Pointer).Value = id
                Case "CLOSE_SEQUENCE_TASK"
                    World.OpenSequence = Nothing
                Case "TASK_PERFORM_SEQUENCE"
                    ' The recorded orders are passed to World.Order at once, in the order they
                    ' were recorded. The game instead carries a sequence out one task after
                    ' another over time.
                    For Each order As String In World.Sequences(CType(args(1), Pointer)).Orders
                        World.Order(DirectCast(args(0), Ped), order)
                    Next
                Case "CLEAR_SEQUENCE_TASK"
                    World.Sequences.Remove(CType(args(0), Pointer))
                Case "TASK_PLAY_ANIM_SECONDARY_IN_CAR", "TASK_ACHIEVE_HEADING", "TASK_SIT_DOWN_ON_NEAREST_OBJECT", "TASK_CHAR_SLIDE_TO_COORD",
                     "TASK_SEEK_COVER_FROM_PED", "FIRE_PED_WEAPON", "TASK_FOLLOW_NAV_MESH_TO_COORD", "TASK_PUT_CHAR_DIRECTLY_INTO_COVER",
                     "TASK_CAR_MISSION", "TASK_CAR_TEMP_ACTION", "TASK_CAR_DRIVE_TO_COORD", "TASK_DRIVE_BY"
                    World.Order(DirectCast(args(0), Ped), name & " " & String.Join(" ", args.Skip(1)))
                Case Else
                    Throw New ArgumentException("Unknown native '" & name & "'")
            End Select
            Return Nothing
        End Function
    End Class
End Namespace
