Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Module Module1
    Public Function PlayAnimation(ByVal ped As Ped, ByVal libary As String, ByVal name As String, Optional ByVal speed As Single = 4.0F) As Boolean
        If ped = Nothing Then Return False

        ' True only means ped was not Nothing, not that the animation played.
        [Function].Call("TASK_PLAY_ANIM_SECONDARY_IN_CAR", ped, libary, name, speed)

        Return True
    End Function
    Public Function GetRandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        Dim objPtr As New Pointer(GetType(Integer))
        ' The native writes its result through the pointer, which converts to Integer on return.
        [Function].Call("GENERATE_RANDOM_INT_IN_RANGE", min, max, objPtr)


        Return objPtr
    End Function

    Public Function GetTime() As Time
        Dim Time As New Time
        Dim objPtr As New Pointer(GetType(Integer))
        Dim objPtr1 As New Pointer(GetType(Integer))
        ' Only hour and minutes are filled; Seconds stays 0.
        [Function].Call("GET_TIME_OF_DAY", objPtr, objPtr1)
        Time.Hour = objPtr
        Time.Minutes = objPtr1

        Return Time
    End Function
    Public Function GetDate() As Date_
        Dim Date_ As New Date_
        Dim objPtr As New Pointer(GetType(Integer))
        Dim objPtr1 As New Pointer(GetType(Integer))
        ' Only day and month are filled; Year stays 0.
        [Function].Call("GET_CURRENT_DATE", objPtr, objPtr1)
        Date_.Day = objPtr
        Date_.Month = objPtr1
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
