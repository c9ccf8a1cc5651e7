' Stand-in for the game's world and game state: one player on flat ground (Z = 0), everything else in
' one list, an integer stat table, a clock (one game minute per two seconds) and the player's events.
Namespace GTA
    Public NotInheritable Class World
        Friend Shared ReadOnly Things As New List(Of Object)
        Friend Shared ReadOnly Stats As New SortedDictionary(Of Integer, Integer)
        Friend Shared ReadOnly Events As New Dictionary(Of String, Date)
        Friend Shared ReadOnly Sequences As New Dictionary(Of Integer, TaskSequence)
        Friend Shared ReadOnly Streams As New HashSet(Of String)
        Friend Shared ReadOnly Sounds As New HashSet(Of Integer)
        Friend Shared ReadOnly Random As New Random
        Friend Shared ReadOnly Started As Date = Date.Now
        Friend Shared OpenSequence As TaskSequence
        Private Shared LastHandle As Integer
        Friend Shared ReadOnly Player As New Player

        Friend Shared Function Add(ByVal thing As Object) As Integer
            Things.Add(thing)
            Return NewHandle()
        End Function

        Friend Shared Sub Remove(ByVal thing As Object)
            Things.Remove(thing)
        End Sub

        Friend Shared Function NewHandle() As Integer
            LastHandle += 1
            Return LastHandle
        End Function

        ''' <summary>Gives a ped an order, or records it into the open sequence.</summary>
        Friend Shared Sub Order(ByVal ped As Ped, ByVal order As String)
            If OpenSequence IsNot Nothing Then
                OpenSequence.Orders.Add(order)
            Else
                ped.Receive(order)
            End If
        End Sub

        Friend Shared Function Clock() As Date
            Return New Date(2026, 1, 1, 12, 0, 0).AddMinutes((Date.Now - Started).TotalSeconds / 2)
        End Function

        ''' <summary>Milliseconds since the player's event, or since the start where there was none.</summary>
        Friend Shared Function TimeSince(ByVal what As String) As Integer
            Dim at As Date
            If Not Events.TryGetValue(what, at) Then at = Started
            Return CInt((Date.Now - at).TotalMilliseconds)
        End Function

        Friend Shared Iterator Function All(Of T)() As IEnumerable(Of T)
            For Each thing As T In Things.OfType(Of T)().ToList()
                Yield thing
            Next
        End Function

        Friend Shared Function Closest(Of T As Entity)(ByVal position As Vector3, ByVal radius As Single, ByVal fits As Func(Of T, Boolean)) As T
            Return All(Of T)().Where(Function(e) e IsNot Player.Character AndAlso fits(e) AndAlso e.Position.DistanceTo(position) <= radius).
                OrderBy(Function(e) e.Position.DistanceTo(position)).FirstOrDefault()
        End Function

        Friend Shared Function ClosestLivingPed(ByVal position As Vector3) As Ped
            Return Closest(Of Ped)(position, Single.MaxValue, Function(p) p.isAlive)
        End Function

        ''' <summary>The player harms the nearest living ped, shot or run down: it dies.</summary>
        Friend Shared Function Harm(ByVal runDown As Boolean) As Ped
            Dim victim As Ped = ClosestLivingPed(Player.Character.Position)
            If victim Is Nothing Then Return Nothing
            victim.Dead = True
            Stats(257) = Stat(257) + 1
            If runDown Then Stats(262) = Stat(262) + 1
            Events("PLAYER_HIT_PED") = Date.Now
            Return victim
        End Function

        Friend Shared Function Stat(ByVal id As Integer) As Integer
            Dim value As Integer
            Stats.TryGetValue(id, value)
            Return value
        End Function

        Public Shared Function CreatePed(ByVal position As Vector3) As Ped
            Return New Ped("RANDOM_PED", position)
        End Function

        Public Shared Function CreatePed(ByVal model As Model, ByVal position As Vector3) As Ped
            Return New Ped(model, position)
        End Function

        Public Shared Function CreateVehicle(ByVal model As Model, ByVal position As Vector3) As Vehicle
            Return New Vehicle(model, position)
        End Function

        Public Shared Function CreateObject(ByVal model As Model, ByVal position As Vector3) As [Object]
            Return New [Object](model, position)
        End Function

        Public Shared Function GetGroundZ(ByVal position As Vector3) As Single
            Return GetGroundPosition(position).Z
        End Function

        Public Shared Function GetGroundPosition(ByVal position As Vector3) As Vector3
            ' Ground is at Z = 0 everywhere here, whereas the game reads the terrain height under
            ' the point.
            Return New Vector3(position.X, position.Y, 0)
        End Function

        Public Shared Function GetNextPositionOnStreet(ByVal position As Vector3) As Vector3
            ' Returns the point dropped to the ground, not the nearest street position that the
            ' game looks up.
            Return GetGroundPosition(position)
        End Function

        Public Shared Function GetClosestPed(ByVal position As Vector3, ByVal radius As Single) As Ped
            Return Closest(Of Ped)(position, radius, Function(p) True)
        End Function

        Public Shared Function GetClosestVehicle(ByVal position As Vector3, ByVal radius As Single) As Vehicle
            Return Closest(Of Vehicle)(position, radius, Function(v) True)
        End Function
    End Class

    Public NotInheritable Class Game
        ''' <summary>
        ''' A fixed 1280 by 720, where the script hook reports the game's actual screen resolution.
        ''' </summary>
        Public Shared ReadOnly Property Resolution As New System.Drawing.Size(1280, 720)

        Public Shared ReadOnly Property LocalPlayer As Player
            Get
                Return World.Player
            End Get
        End Property

        ''' <summary>
        ''' Prints to the console and ignores duration, where the script hook shows the text on
        ''' screen for that many milliseconds.
        ''' </summary>
        Public Shared Sub DisplayText(ByVal text As String, Optional ByVal duration As Integer = 2000)
            Console.WriteLine("TEXT: " & text)
        End Sub

        ''' <summary>Waits in the script whose thread calls; on any other thread (a test's) it sleeps.</summary>
        Public Shared Sub WaitInCurrentScript(ByVal ms As Integer)
            If Script.Running Is Nothing Then Threading.Thread.Sleep(ms) Else Script.Running.Wait(ms)
        End Sub
    End Class
End Namespace
