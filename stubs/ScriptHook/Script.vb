' Stand-in for the script hook's Script base class and what it hands to scripts: events, keys, Wait,
' drawing (recorded, not rendered), fonts and textures from the script assembly's embedded resources.
Imports System.Drawing
Imports System.Threading
Imports Keys = System.Windows.Forms.Keys

Namespace GTA
    Public Enum FontScaling
        FontSize = 1
    End Enum

    Public Enum FontEffect
        Edge = 1
        Shadow
    End Enum

    <Flags>
    Public Enum TextAlignment
        Center = 1
        Right = 2
        VerticalCenter = 4
    End Enum

    Public Class Font
        Public Property Effect As FontEffect
        Public Property EffectSize As Integer
        Public Property Color As Color = Color.White
        Private ReadOnly Size As Single

        ''' <summary>
        ''' The scaling argument is ignored here and only the size is kept. In the script hook,
        ''' FontScaling decides what unit the size is given in.
        ''' </summary>
        Public Sub New(ByVal size As Single, ByVal scaling As FontScaling)
            Me.Size = size
        End Sub

        Public Overrides Function ToString() As String
            Return Size & " " & Effect.ToString() & " " & Color.Name
        End Function
    End Class

    Public Class Texture
        Friend ReadOnly Name As String
        Friend ReadOnly Data As Byte()

        Friend Sub New(ByVal name As String, ByVal data As Byte())
            Me.Name = name
            Me.Data = data
        End Sub
    End Class

    Public Class ScriptResources
        Private ReadOnly Owner As Script

        Friend Sub New(ByVal owner As Script)
            Me.Owner = owner
        End Sub

        ''' <summary>Loads the named file from the script assembly's embedded resources.</summary>
        Public Function GetTexture(ByVal name As String) As Texture
            Using stream As IO.Stream = Owner.GetType().Assembly.GetManifestResourceStream(name)
                If stream Is Nothing Then Throw New IO.FileNotFoundException("No embedded resource " & name, name)
                Using copy As New IO.MemoryStream
                    stream.CopyTo(copy)
                    Return New Texture(name, copy.ToArray())
                End Using
            End Using
        End Function
    End Class

    ''' <summary>Records every sprite and text drawn in one frame.</summary>
    Public Class Graphics
        Friend ReadOnly Drawn As New List(Of String)
        Public Property Scaling As FontScaling

        Public Sub DrawSprite(ByVal texture As Texture, ByVal rect As RectangleF, ByVal color As Color)
            Drawn.Add("sprite " & texture.Name & " at " & rect.ToString() & " " & color.Name)
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal rect As RectangleF, ByVal alignment As TextAlignment, ByVal font As Font)
            Drawn.Add("text """ & text & """ at " & rect.ToString() & " " & alignment.ToString() & " font " & font.ToString())
        End Sub
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics

        Friend Sub New(ByVal graphics As Graphics)
            Me.Graphics = graphics
        End Sub
    End Class

    Public Class KeyEventArgs
        Inherits EventArgs
        Public ReadOnly Property Key As Keys

        Friend Sub New(ByVal key As Keys)
            Me.Key = key
        End Sub
    End Class

    Public Class PhoneDialEventArgs
        Inherits EventArgs
        Public ReadOnly Property PhoneNumber As String

        Friend Sub New(ByVal number As String)
            PhoneNumber = number
        End Sub
    End Class

    Public Class Timer
        Public Event Tick As EventHandler
    End Class

    ''' <summary>
    ''' A script runs on a thread of its own that takes turns with the host: the host hands it one event at
    ''' a time, and Wait hands the turn back until its time is up, so frames go on meanwhile.
    ''' </summary>
    Public Class Script
        Implements IDisposable

        Public Event Tick As EventHandler
        Public Event KeyUp As EventHandler(Of KeyEventArgs)
        Public Event PerFrameDrawing As EventHandler(Of GraphicsEventArgs)
        Public Event PhoneNumberDialed As EventHandler(Of PhoneDialEventArgs)
        Public Property Interval As Integer
        Public ReadOnly Property Resources As ScriptResources

        Private ReadOnly Pending As New Queue(Of Action)
        Private ReadOnly ToScript As New SemaphoreSlim(0)
        Private ReadOnly ToHost As New SemaphoreSlim(0)
        Private Fiber As Thread
        Private Work As Action
        Private Busy As Boolean
        Private Disposed As Boolean
        Private ResumeAt As Date
        Private NextTick As Date
        Private LastError As String
        <ThreadStatic> Friend Shared Running As Script

        Public Sub New()
            Resources = New ScriptResources(Me)
        End Sub

        Public ReadOnly Property Player As Player
            Get
                Return World.Player
            End Get
        End Property

        Public Shared Function Exists(ByVal thing As Object) As Boolean
            Return thing IsNot Nothing AndAlso World.Things.Contains(thing)
        End Function

        ''' <summary>
        ''' Reads the keys listed in Host.Held, not the keyboard state that the script hook reads.
        ''' </summary>
        Public Function isKeyPressed(ByVal key As Keys) As Boolean
            Return Host.Held.Contains(key)
        End Function

        Public Sub Wait(ByVal ms As Integer)
            If Thread.CurrentThread IsNot Fiber Then
                Thread.Sleep(ms)
                Return
            End If
            ResumeAt = Date.Now.AddMilliseconds(ms)
            ToHost.Release()
            ToScript.Wait()
        End Sub

        Friend Sub PostKeyUp(ByVal key As Keys)
            Post(Sub() RaiseEvent KeyUp(Me, New KeyEventArgs(key)))
        End Sub

        Friend Sub PostPhoneNumber(ByVal number As String)
            Post(Sub() RaiseEvent PhoneNumberDialed(Me, New PhoneDialEventArgs(number)))
        End Sub

        ''' <summary>One frame: the tick when due, then the drawing (which goes on during a Wait).</summary>
        Friend Sub Frame(ByVal graphics As Graphics)
            If Not Busy AndAlso Pending.Count = 0 AndAlso Date.Now >= NextTick Then
                NextTick = Date.Now.AddMilliseconds(Interval)
                Post(Sub() RaiseEvent Tick(Me, EventArgs.Empty))
            Else
                Take()
            End If
            Try
                If Not Disposed Then RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs(graphics))
            Catch ex As Exception
                Report(ex)
            End Try
        End Sub

        Private Sub Post(ByVal handler As Action)
            Pending.Enqueue(handler)
            Take()
        End Sub

        ''' <summary>Host side: resumes a Wait that is over, or starts the next pending event.</summary>
        Private Sub Take()
            If Disposed Then Return
            If Busy Then
                If Date.Now < ResumeAt Then Return
            ElseIf Pending.Count > 0 Then
                Work = Pending.Dequeue()
                Busy = True
                ResumeAt = Date.MinValue
            Else
                Return
            End If
            If Fiber Is Nothing Then
                Fiber = New Thread(AddressOf RunFiber) With {.IsBackground = True}
                Fiber.Start()
            End If
            ToScript.Release()
            ToHost.Wait()
        End Sub

        Private Sub RunFiber()
            Running = Me
            Do
                ToScript.Wait()
                Try
                    Work()
                Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
                    Report(ex)
                End Try
                Busy = False
                ToHost.Release()
            Loop
        End Sub

        Private Sub Report(ByVal ex As Exception)
            If ex.Message = LastError Then Return
            LastError = ex.Message
            Console.WriteLine("ERROR in " & Me.GetType().Name & ": " & ex.ToString())
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
    End Class
End Namespace
