' Wraps game native calls in small helpers. Each helper creates a typed Pointer, passes it to
' [Function].Call so the native can write into it, and then reads the value back as an Integer.
' GetTime and GetDate copy those values into the Time and Date_ holders, where Seconds and Year
' stay at their zero defaults.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Module Module1
    Public Function PlayAnimation(ByVal ped As Ped, ByVal library As String, ByVal name As String, Optional ByVal speed As Single = 4.0F) As Boolean
        ' A null ped returns False; otherwise the result is True whatever the native does.
        If ped = Nothing Then Return False

        [Function].Call("TASK_PLAY_ANIM_SECONDARY_IN_CAR", ped, library, name, speed)

        Return True
    End Function
    Public Function GetRandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        ' The native fills this out-parameter, and the implicit conversion on return yields the
        ' Integer.
        Dim result As New Pointer(GetType(Integer))
        [Function].Call("GENERATE_RANDOM_INT_IN_RANGE", min, max, result)


        Return result
    End Function

    Public Function GetTime() As Time
        Dim Time As New Time
        Dim hour As New Pointer(GetType(Integer))
        Dim minutes As New Pointer(GetType(Integer))
        [Function].Call("GET_TIME_OF_DAY", hour, minutes)
        Time.Hour = hour
        Time.Minutes = minutes

        Return Time
    End Function
    Public Function GetDate() As Date_
        Dim Date_ As New Date_
        Dim day As New Pointer(GetType(Integer))
        Dim month As New Pointer(GetType(Integer))
        [Function].Call("GET_CURRENT_DATE", day, month)
        Date_.Day = day
        Date_.Month = month
        Return Date_
    End Function

    Public Sub DoSomething()

        Dim cam As New Camera


    End Sub
    Public Class Time
        Property Hour As Integer = 0
        Property Minutes As Integer = 0
        Property Seconds As Integer = 0
    End Class
    Public Class Date_
        Property Day As Integer = 0
        Property Month As Integer = 0
        Property Year As Integer = 0

    End Class

End Module
