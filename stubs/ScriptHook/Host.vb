' Stand-in for the script hook's host: loads a script assembly, creates its scripts and runs frames in
' real time (about 30 a second), taking one command a line on standard input.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Keys = System.Windows.Forms.Keys

Namespace GTA
    Public NotInheritable Class Host
        Friend Shared ReadOnly Held As New HashSet(Of Keys)
        Private Const FrameMs As Integer = 33
        Private ReadOnly Scripts As New List(Of Script)
        Private ReadOnly Commands As New BlockingCollection(Of String)
        Private LastFrame As New List(Of String)
        Private WaitUntil As Date
        Private Quitting As Boolean

        Public Shared Sub Main(ByVal args As String())
            If args.Length <> 1 Then
                Console.WriteLine("usage: mono ScriptHook.exe path/to/Scripts.dll")
                Environment.Exit(2)
            End If
            Dim host As New Host
            host.Load(Assembly.LoadFrom(args(0)))
            Dim reader As New Thread(
                Sub()
                    Dim line As String = Console.ReadLine()
                    While line IsNot Nothing
                        host.Commands.Add(line)
                        line = Console.ReadLine()
                    End While
                    host.Commands.Add("quit")
                End Sub) With {.IsBackground = True}
            reader.Start()
            host.Run()
        End Sub

        ''' <summary>Hands a media player to the assembly's WMPLib fields, as Windows would answer its
        ''' class ID, then creates every public Script class.</summary>
        Public Sub Load(ByVal scripts As Assembly)
            For Each type As Type In scripts.GetTypes()
                For Each field As FieldInfo In type.GetFields(BindingFlags.Public Or BindingFlags.Static)
                    If field.FieldType Is GetType(WMPLib.WindowsMediaPlayer) Then field.SetValue(Nothing, New WMPLib.WindowsMediaPlayer)
                Next
            Next
            For Each type As Type In scripts.GetTypes()
                If type.IsPublic AndAlso Not type.IsAbstract AndAlso type.IsSubclassOf(GetType(Script)) Then
                    Me.Scripts.Add(DirectCast(Activator.CreateInstance(type), Script))
                    Console.WriteLine("LOADED: " & type.Name)
                End If
            Next
        End Sub

        Private Sub Run()
            While Not Quitting
                Dim started As Date = Date.Now
                Frame()
                Dim rest As Integer = FrameMs - CInt((Date.Now - started).TotalMilliseconds)
                If rest > 0 Then Thread.Sleep(rest)
            End While
            For Each script As Script In Scripts
                script.Dispose()
            Next
        End Sub

        ''' <summary>Typed commands (unless a wait is on), the world, ticks that are due, drawing.</summary>
        Private Sub Frame()
            Dim line As String = Nothing
            While Not Quitting AndAlso Date.Now >= WaitUntil AndAlso Commands.TryTake(line)
                Execute(line)
            End While
            Dim player As Ped = World.Player.Character
            For Each pickup As Pickup In World.All(Of Pickup)()
                If pickup.Position.DistanceTo(player.Position) <= 1.5 AndAlso (Not player.isInVehicle() OrElse pickup.CollectableByCar) Then
                    pickup.Collected = True
                    pickup.Delete()
                End If
            Next
            Dim graphics As New Graphics
            For Each script As Script In Scripts
                script.Frame(graphics)
            Next
            LastFrame = graphics.Drawn
        End Sub

        Public Sub Execute(ByVal line As String)
            Console.WriteLine("> " & line)
            Dim words As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim player As Ped = World.Player.Character
            Try
                Select Case If(words.Length = 0, "", words(0))
                    Case ""
                    Case "key"
                        Dim keys As Keys() = words(1).Split("+"c).Select(AddressOf ParseKey).ToArray()
                        Held.UnionWith(keys.Take(keys.Length - 1))
                        For Each script As Script In Scripts
                            script.PostKeyUp(keys.Last())
                        Next
                        Held.ExceptWith(keys)
                    Case "hold"
                        Held.Add(ParseKey(words(1)))
                    Case "release"
                        Held.Remove(ParseKey(words(1)))
                    Case "wait"
                        WaitUntil = Date.Now.AddMilliseconds(CInt(words(1)))
                    Case "goto"
                        If words(1) = "pickup" Then
                            Dim pickup As Pickup = World.Closest(Of Pickup)(player.Position, Single.MaxValue, Function(p) True)
                            If pickup Is Nothing Then Throw New InvalidOperationException("no pickup")
                            MovePlayer(pickup.Position)
                        Else
                            Dim n As Single() = words.Skip(1).Select(Function(w) Single.Parse(w, Globalization.CultureInfo.InvariantCulture)).ToArray()
                            MovePlayer(New Vector3(n(0), n(1), If(n.Length > 2, n(2), 0)))
                        End If
                    Case "spawn"
                        Dim at As Vector3 = player.Position.Around(3)
                        Dim thing As Entity
                        If words(1) = "car" Then
                            thing = World.CreateVehicle(If(words.Length > 2, words(2), "CAR"), at)
                        Else
                            thing = If(words.Length > 2, World.CreatePed(words(2), at), World.CreatePed(at))
                        End If
                        Console.WriteLine("SPAWNED: " & thing.Describe())
                    Case "enter"
                        Dim car As Vehicle = World.GetClosestVehicle(player.Position, Single.MaxValue)
                        If car Is Nothing Then Throw New InvalidOperationException("no car")
                        player.Seat(car)
                    Case "exit"
                        player.Seat(Nothing)
                    Case "aim"
                        World.Player.Target = World.ClosestLivingPed(player.Position)
                        Console.WriteLine("AIMING AT: " & If(World.Player.Target?.ToString(), "nobody"))
                    Case "shoot", "runover"
                        If words(0) = "runover" AndAlso Not player.isInVehicle() Then Throw New InvalidOperationException("not in a car")
                        Console.WriteLine("HIT: " & If(World.Harm(words(0) = "runover")?.ToString(), "nobody"))
                    Case "dial"
                        For Each script As Script In Scripts
                            script.PostPhoneNumber(words(1))
                        Next
                    Case "status"
                        Console.Write(Status())
                    Case "screen"
                        LastFrame.ForEach(Sub(d) Console.WriteLine("SCREEN: " & d))
                    Case "quit"
                        Quitting = True
                    Case Else
                        Console.WriteLine("unknown command; commands: key hold release wait goto spawn enter exit aim shoot runover dial status screen quit")
                End Select
            Catch ex As Exception When TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is FormatException OrElse
                                       TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
                Console.WriteLine("cannot: " & ex.Message)
            End Try
        End Sub

        Private Shared Function ParseKey(ByVal name As String) As Keys
            Return CType([Enum].Parse(GetType(Keys), name, True), Keys)
        End Function

        Private Shared Sub MovePlayer(ByVal position As Vector3)
            Dim player As Ped = World.Player.Character
            player.Position = position
            If player.isInVehicle() Then player.CurrentVehicle.Position = position
        End Sub

        ''' <summary>The player, the stats that are set, and every thing in the world.</summary>
        Public Shared Function Status() As String
            Dim text As New Text.StringBuilder
            text.AppendLine("STATUS: player " & World.Player.Character.Describe() & " wanted " & World.Player.WantedLevel &
                            " clock " & World.Clock().ToString("dd/MM HH:mm", Globalization.CultureInfo.InvariantCulture))
            text.AppendLine("STATUS: stats" & String.Join("", World.Stats.Select(Function(s) " " & s.Key & "=" & s.Value)) &
                            " sounds " & World.Sounds.Count & " sequences " & World.Sequences.Count)
            For Each thing As Object In World.Things
                If thing IsNot World.Player.Character Then
                    text.AppendLine("STATUS: " & If(TypeOf thing Is Entity, DirectCast(thing, Entity).Describe(), thing.ToString()))
                End If
            Next
            Return text.ToString()
        End Function
    End Class
End Namespace
