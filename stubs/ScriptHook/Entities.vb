' Stand-in for the game's peds, vehicles, objects, pickups, blips, lights and cameras: plain records in
' the stand-in world's list (World.Things). Tasks and animations are recorded on the ped, not played.
Imports System.Dynamic

Namespace GTA
    Public Enum BlipIcon
        Misc_Club = 1
        Fire_Fire
        Standard_Green_Question_Mark
        Terrorism_Howitzer_Cannon
    End Enum

    Public Enum BlipColor
        Red = 1
        White
    End Enum

    Public Enum DoorLock
        Unlocked = 0
        LockedForPlayer
        LockedExternally
    End Enum

    Public Enum VehicleSeat
        Driver = -1
    End Enum

    Public Enum PickupType
        Pickup = 1
    End Enum

    Public Enum RelationshipGroup
        NoRelationship = 0
    End Enum

    Public Enum Bone
        LeftHand = 1
    End Enum

    <Flags>
    Public Enum AnimationFlags
        None = 0
    End Enum

    ''' <summary>A bag per entity that takes any member name; an unset member reads Nothing.</summary>
    Friend Class MetadataBag
        Inherits DynamicObject
        Private ReadOnly Values As New SortedDictionary(Of String, Object)

        Public Overrides Function TryGetMember(ByVal binder As GetMemberBinder, ByRef result As Object) As Boolean
            Values.TryGetValue(binder.Name, result)
            Return True
        End Function

        Public Overrides Function TrySetMember(ByVal binder As SetMemberBinder, ByVal value As Object) As Boolean
            Values(binder.Name) = value
            Return True
        End Function

        Public Overrides Function ToString() As String
            Return String.Join("", Values.Select(Function(v) " " & v.Key & "=" & Convert.ToString(v.Value)))
        End Function
    End Class

    Public MustInherit Class Entity
        Private ReadOnly Handle As Integer
        Private ReadOnly Kind As String
        Friend ReadOnly Model As Model
        Friend Needed As Boolean = True
        Public Property Position As Vector3
        Public ReadOnly Property Metadata As Object = New MetadataBag

        Friend Sub New(ByVal kind As String, ByVal model As Model, ByVal position As Vector3)
            Me.Kind = kind
            Me.Model = model
            Me.Position = position
            Handle = World.Add(Me)
        End Sub

        Public Overridable Sub Delete()
            World.Remove(Me)
            World.Things.RemoveAll(Function(t) TypeOf t Is Blip AndAlso DirectCast(t, Blip).Owner Is Me)
        End Sub

        Public Sub NoLongerNeeded()
            Needed = False
        End Sub

        Public Function AttachBlip() As Blip
            Return New Blip(Me)
        End Function

        ''' <summary>The position plus the offset: nothing in this world turns, so every heading is 0 (along +Y).</summary>
        Public Function GetOffsetPosition(ByVal offset As Vector3) As Vector3
            Return New Vector3(Position.X + offset.X, Position.Y + offset.Y, Position.Z + offset.Z)
        End Function

        Public Shared Operator =(ByVal a As Entity, ByVal b As Entity) As Boolean
            Return a Is b
        End Operator

        Public Shared Operator <>(ByVal a As Entity, ByVal b As Entity) As Boolean
            Return a IsNot b
        End Operator

        Public Overrides Function ToString() As String
            Return Kind & "#" & Handle
        End Function

        ''' <summary>The status line: name, model, position, what it holds.</summary>
        Friend Overridable Function Describe() As String
            Return Me.ToString() & " " & Model.ToString() & " at " & Position.ToString() & If(Needed, "", " not-needed") & Metadata.ToString()
        End Function
    End Class

    Public Class Ped
        Inherits Entity
        Friend Dead As Boolean
        Friend IsMission As Boolean
        Friend Orders As Integer
        Friend LastOrder As String = ""
        Friend SpeechUntil As Date
        Friend PeekingBlocked As Boolean
        Friend CurrentWeapon As Weapon
        Public Property Money As Integer
        Public Property WantedByPolice As Boolean
        Public Property CanSwitchWeapons As Boolean = True
        Public Property WillFlyThroughWindscreen As Boolean = True
        Public Property Voice As String = ""
        Public Property CurrentRoom As Integer
        Public Property RelationshipGroup As RelationshipGroup
        Public ReadOnly Property Weapons As WeaponCollection
        Public ReadOnly Property Task As PedTasks
        Public ReadOnly Property Animation As PedAnimation
        Public ReadOnly Property Skin As PedSkin
        Public Property CurrentVehicle As Vehicle

        Friend Sub New(ByVal model As Model, ByVal position As Vector3)
            MyBase.New("ped", model, position)
            Weapons = New WeaponCollection(Me)
            CurrentWeapon = Weapons.Unarmed
            Task = New PedTasks(Me)
            Animation = New PedAnimation(Me)
            Skin = New PedSkin(Me)
        End Sub

        Public ReadOnly Property isAlive As Boolean
            Get
                Return Not Dead
            End Get
        End Property

        Public Function isInVehicle() As Boolean
            Return CurrentVehicle IsNot Nothing
        End Function

        Public Sub BecomeMissionCharacter()
            IsMission = True
        End Sub

        ''' <summary>A line said plays for a second.</summary>
        Public Sub SayAmbientSpeech(ByVal phrase As String)
            SpeechUntil = Date.Now.AddSeconds(1)
            Receive("Say " & phrase)
        End Sub

        Friend Sub Receive(ByVal order As String)
            Orders += 1
            LastOrder = order
        End Sub

        Friend Sub Seat(ByVal vehicle As Vehicle)
            If CurrentVehicle IsNot Nothing Then CurrentVehicle.Driver = Nothing
            CurrentVehicle = vehicle
            If vehicle Is Nothing Then
                Position = New Vector3(Position.X + 2, Position.Y, Position.Z)
            Else
                vehicle.Driver = Me
                Position = vehicle.Position
            End If
        End Sub

        Public Overrides Sub Delete()
            Seat(Nothing)
            MyBase.Delete()
        End Sub

        Friend Overrides Function Describe() As String
            Return MyBase.Describe() & If(Dead, " dead", " alive") & If(IsMission, " mission", "") &
                If(CurrentVehicle Is Nothing, "", " in " & CurrentVehicle.ToString()) &
                " money " & Money & " weapon " & CurrentWeapon.ToString() & " switching " & CanSwitchWeapons &
                " windscreen " & WillFlyThroughWindscreen & If(Voice = "", "", " voice " & Voice) &
                If(PeekingBlocked, " no-peeking", "") & " orders " & Orders & ": " & LastOrder
        End Function
    End Class

    Public Class PedSkin
        Private ReadOnly Owner As Ped

        Friend Sub New(ByVal owner As Ped)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Model As Model
            Get
                Return Owner.Model
            End Get
        End Property
    End Class

    Public Class Weapon
        Private ReadOnly Owner As Ped
        Private ReadOnly Name As String
        Public Property Ammo As Integer

        Friend Sub New(ByVal owner As Ped, ByVal name As String)
            Me.Owner = owner
            Me.Name = name
        End Sub

        Public Sub [Select]()
            Owner.CurrentWeapon = Me
        End Sub

        Public Overrides Function ToString() As String
            Return Name & " ammo " & Ammo
        End Function
    End Class

    Public Class WeaponCollection
        Public ReadOnly Property Unarmed As Weapon
        Public ReadOnly Property AssaultRifle_AK47 As Weapon

        Friend Sub New(ByVal owner As Ped)
            Unarmed = New Weapon(owner, "Unarmed")
            AssaultRifle_AK47 = New Weapon(owner, "AssaultRifle_AK47")
        End Sub
    End Class

    ''' <summary>Orders given to a ped: recorded as its last order (or into an open sequence).</summary>
    Public Class PedTasks
        Private ReadOnly Owner As Ped

        Friend Sub New(ByVal owner As Ped)
            Me.Owner = owner
        End Sub

        Public Sub [GoTo](ByVal position As Vector3, Optional ByVal ignorePaths As Boolean = False)
            World.Order(Owner, "GoTo " & position.ToString())
        End Sub

        Public Sub RunTo(ByVal position As Vector3, Optional ByVal ignorePaths As Boolean = False)
            World.Order(Owner, "RunTo " & position.ToString())
        End Sub

        Public Sub DriveTo(ByVal position As Vector3, ByVal speed As Single, ByVal obeyTrafficLaws As Boolean)
            World.Order(Owner, "DriveTo " & position.ToString() & " speed " & speed)
        End Sub

        ''' <summary>
        ''' The ped is seated at once and made the driver, whatever seat is passed. In the game the
        ''' ped walks to the car and takes the seat asked for over time.
        ''' </summary>
        Public Sub EnterVehicle(ByVal vehicle As Vehicle, ByVal seat As VehicleSeat)
            World.Order(Owner, "EnterVehicle " & vehicle.ToString() & " " & seat.ToString())
            Owner.Seat(vehicle)
        End Sub

        ''' <summary>
        ''' The ped leaves at once and is put 2 units along +X from where it stood. The closeDoor
        ''' argument is ignored.
        ''' </summary>
        Public Sub LeaveVehicle(ByVal vehicle As Vehicle, ByVal closeDoor As Boolean)
            World.Order(Owner, "LeaveVehicle " & vehicle.ToString())
            If Owner.CurrentVehicle Is vehicle Then Owner.Seat(Nothing)
        End Sub

        Public Sub ClearAll()
            World.Order(Owner, "ClearAll")
        End Sub

        Public Sub ShootAt(ByVal target As Ped, Optional ByVal mode As Integer = 0)
            World.Order(Owner, "ShootAt " & target.ToString() & " " & mode)
        End Sub

        Public Sub PlayAnimation(ByVal animations As AnimationSet, ByVal name As String, ByVal speed As Single)
            World.Order(Owner, "PlayAnimation " & animations.Name & "/" & name & " " & speed)
        End Sub
    End Class

    ''' <summary>Animations are recorded on the ped and have no length.</summary>
    Public Class PedAnimation
        Private ReadOnly Owner As Ped
        Private Playing As String

        Friend Sub New(ByVal owner As Ped)
            Me.Owner = owner
        End Sub

        Public Sub Play(ByVal animations As AnimationSet, ByVal name As String, ByVal speed As Single, ByVal flags As AnimationFlags)
            Playing = animations.Name & "/" & name
            Owner.Receive("Animation " & Playing & " " & speed & " flags " & CInt(flags))
        End Sub

        ''' <summary>Returns at once: True when the animation was played on this ped.</summary>
        Public Function WaitUntilFinished(ByVal animations As AnimationSet, ByVal name As String) As Boolean
            Return Playing = animations.Name & "/" & name
        End Function
    End Class

    Public Class AnimationSet
        Friend ReadOnly Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>Orders recorded between OPEN_SEQUENCE_TASK and CLOSE_SEQUENCE_TASK.</summary>
    Public Class TaskSequence
        Friend ReadOnly Orders As New List(Of String)
    End Class

    Public Class Vehicle
        Inherits Entity
        Friend Driver As Ped
        Friend Convoy As Boolean
        Public Property Health As Integer = 1000
        Public Property DoorLock As DoorLock

        Friend Sub New(ByVal model As Model, ByVal position As Vector3)
            MyBase.New("vehicle", model, position)
        End Sub

        Public Overrides Sub Delete()
            If Driver IsNot Nothing Then Driver.Seat(Nothing)
            MyBase.Delete()
        End Sub

        Friend Overrides Function Describe() As String
            Return MyBase.Describe() & " health " & Health & " doors " & DoorLock.ToString() &
                If(Driver Is Nothing, "", " driver " & Driver.ToString()) & If(Convoy, " convoy", "")
        End Function
    End Class

    Public Class [Object]
        Inherits Entity
        Friend Scale As Single = 1
        Friend AttachedTo As String = ""
        Friend Stream As String = ""
        Public Property Rotation As Vector3
        Public Property FreezePosition As Boolean
        Public Property Visible As Boolean = True

        Friend Sub New(ByVal model As Model, ByVal position As Vector3)
            MyBase.New("object", model, position)
        End Sub

        ''' <summary>
        ''' The position is copied once, when the object is attached. Afterwards the object does not
        ''' follow the ped, unlike an attached object in the game, which moves with the bone. The
        ''' bone and rotation are only recorded in the status text.
        ''' </summary>
        Public Sub AttachToPed(ByVal ped As Ped, ByVal bone As Bone, ByVal offset As Vector3, ByVal rotation As Vector3)
            AttachedTo = ped.ToString() & " " & bone.ToString() & " " & offset.ToString()
            Position = ped.GetOffsetPosition(offset)
        End Sub

        Public Sub Detach()
            AttachedTo = ""
        End Sub

        Friend Overrides Function Describe() As String
            Return MyBase.Describe() & " scale " & Scale & If(FreezePosition, " frozen", "") & If(Visible, "", " hidden") &
                If(AttachedTo = "", "", " attached to " & AttachedTo) & If(Stream = "", "", " playing " & Stream)
        End Function
    End Class

    Public Class Pickup
        Inherits Entity
        Friend Collected As Boolean
        Public Property CollectableByCar As Boolean

        Private Sub New(ByVal model As Model, ByVal position As Vector3)
            MyBase.New("pickup", model, position)
        End Sub

        ''' <summary>
        ''' The pickup type is ignored here, so every pickup acts alike: it is collected only when
        ''' the host finds the player close enough.
        ''' </summary>
        Public Shared Function CreatePickup(ByVal position As Vector3, ByVal model As Model, ByVal type As PickupType) As Pickup
            Return New Pickup(model, position)
        End Function

        Friend Overrides Function Describe() As String
            Return MyBase.Describe() & If(CollectableByCar, " collectable-by-car", "")
        End Function
    End Class

    Public Class Blip
        Friend ReadOnly Owner As Entity
        Private Shade As String = ""
        Private _color As BlipColor
        Public Property Icon As BlipIcon

        Friend Sub New(ByVal owner As Entity)
            Me.Owner = owner
            World.Add(Me)
        End Sub

        Public Property Color As BlipColor
            Get
                Return _color
            End Get
            Set(ByVal value As BlipColor)
                _color = value
                Shade = value.ToString()
            End Set
        End Property

        Public Sub SetColorRGB(ByVal color As System.Drawing.Color)
            Shade = color.Name
        End Sub

        Public Overrides Function ToString() As String
            Return "blip on " & Owner.ToString() & " icon " & Icon.ToString() & " color " & Shade
        End Function
    End Class

    Public Class Light
        Public Property Enabled As Boolean
        Public Property Position As Vector3
        Public Property Color As System.Drawing.Color = System.Drawing.Color.White
        Public Property Range As Single

        Public Sub New()
            World.Add(Me)
        End Sub

        Public Sub Disable()
            Enabled = False
        End Sub

        Public Overrides Function ToString() As String
            Return "light at " & Position.ToString() & " color " & Color.Name & " range " & Range & If(Enabled, " on", " off")
        End Function
    End Class

    Public Class Camera
        Public Sub New()
            World.Add(Me)
        End Sub

        Public Overrides Function ToString() As String
            Return "camera"
        End Function
    End Class

    Public Class Player
        Friend Target As Ped
        Public ReadOnly Property Character As New Ped("PLAYER", New Vector3(0, 0, 0))
        Public ReadOnly Property Index As Integer = 0
        Public Property WantedLevel As Integer

        ''' <summary>
        ''' Here the target is only what the host's aim command set. In the game it is whatever the
        ''' player is aiming at.
        ''' </summary>
        Public Function isTargetting(ByVal ped As Ped) As Boolean
            Return Target IsNot Nothing AndAlso Target Is ped
        End Function
    End Class
End Namespace
