' Stand-in for the game's Vector3 and Model: positions on the stand-in's flat world, and models named by
' text or hash.
Imports System.Globalization

Namespace GTA
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ''' <summary>A random point r away in the XY plane.</summary>
        Public Function Around(ByVal r As Single) As Vector3
            Dim angle As Double = World.Random.NextDouble() * 2 * Math.PI
            Return New Vector3(CSng(X + r * Math.Cos(angle)), CSng(Y + r * Math.Sin(angle)), Z)
        End Function

        Public Function DistanceTo(ByVal other As Vector3) As Single
            Return CSng(Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2))
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0:0.00}, {1:0.00}, {2:0.00})", X, Y, Z)
        End Function
    End Structure

    Public Structure Model
        Private ReadOnly Name As String
        Private ReadOnly Hash As Integer

        Private Sub New(ByVal name As String, ByVal hash As Integer)
            Me.Name = name
            Me.Hash = hash
        End Sub

        Public Shared Widening Operator CType(ByVal name As String) As Model
            ' A name becomes a model with hash 0 here, whereas the script hook turns the name into
            ' the game's hash of it.
            Return New Model(name, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal hash As Integer) As Model
            Return New Model(Nothing, hash)
        End Operator

        Public Shared Operator =(ByVal model As Model, ByVal name As String) As Boolean
            Return String.Equals(model.ToString(), name, StringComparison.OrdinalIgnoreCase)
        End Operator

        Public Shared Operator <>(ByVal model As Model, ByVal name As String) As Boolean
            Return Not model = name
        End Operator

        Public Overrides Function ToString() As String
            Return If(Name, Hash.ToString(CultureInfo.InvariantCulture))
        End Function
    End Structure
End Namespace
