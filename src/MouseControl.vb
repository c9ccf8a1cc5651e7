Imports GTA
Imports GTA.Native
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Moves a helper ped toward a light marker placed ahead of it, and parks a scaled package prop
''' above the ped each tick.
''' </summary>
Public Class MouseControl
    Inherits Script
    Dim obj_ As Blip
    Dim ms_ As GTA.Object
    Dim dl_ As Light = New Light
    Dim dist_ As Single = 5
    Dim dist__ As Single = 0
    Dim ped As Ped

    Private Sub Script_Tick() Handles MyBase.Tick

        Dim pos_ As Vector3
        Dim rotation As Vector3

        ' Keeps the prop 3.7 units above the ground under it and frozen, so it trails the ped
        ' without falling.
        If Exists(ms_) And Exists(ped) Then
            pos_ = ped.Position
            pos_.Z = World.GetGroundZ(ms_.Position) + 3.7
            ms_.Position = pos_

            ' rotation is never assigned, so on foot the prop's rotation is reset to zero each
            ' tick.
            If Not ped.isInVehicle Then ms_.Rotation = rotation
            ms_.FreezePosition = True

            pos_ = New Vector3
            rotation = New Vector3
        End If


        ' Holding NumPad9, NumPad7 or left Ctrl pauses marker updates and orders for that tick.
        If (isKeyPressed(Keys.NumPad9)) Then

        ElseIf (isKeyPressed(Keys.NumPad7)) Then


        ElseIf (isKeyPressed(Keys.LControlKey)) Then

        Else

            If dl_.Enabled And ped <> Nothing Then
                Dim pos As Vector3

                ' The marker sits dist_ units along the ped's local Y axis; in a vehicle it is
                ' measured from the prop, 3 units lower.
                pos.Y = dist_

                ms_.Visible = False
                If Not ped.isInVehicle Then
                    dl_.Position = ped.GetOffsetPosition(pos)
                Else
                    pos.Z = -3
                    dl_.Position = ms_.GetOffsetPosition(pos)
                End If
                pos = Nothing
                ' Orders are reissued every tick while NumPad8 is held: right Shift runs instead
                ' of walking, right Ctrl drives at 100 instead of 10.
                If ped <> Nothing And isKeyPressed(Keys.NumPad8) Then
                    If Not ped.isInVehicle Then
                        If isKeyPressed(Keys.RShiftKey) Then
                            ped.Task.RunTo(dl_.Position, True)
                        ElseIf Not isKeyPressed(Keys.RShiftKey) Then
                            ped.Task.GoTo(dl_.Position, True)
                        End If
                    Else

                        If isKeyPressed(Keys.RControlKey) Then
                            ped.Task.DriveTo(dl_.Position, 100, False)
                        Else
                            ped.Task.DriveTo(dl_.Position, 10, False)
                        End If
                    End If
                End If
            End If

        End If




    End Sub
    Private Sub Script_KeyUp(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyUp

        Select Case e.Key

            Case Keys.D8
                If ped <> Nothing Then
                    ped.Delete()
                End If
                ' Only one helper ped exists at a time.
                ped = World.CreatePed(Player.Character.Position)
                If ped <> Nothing Then
                    ped.Task.GoTo(dl_.Position)
                End If
            Case Keys.D0
                If ped <> Nothing Then
                    ' Only a vehicle within 20 units of the ped is used.
                    Dim v As Vehicle = World.GetClosestVehicle(ped.Position, 20)

                    If v <> Nothing Then
                        ped.Task.EnterVehicle(v, VehicleSeat.Driver)

                    End If

                End If

            Case Keys.Back
                If ped <> Nothing Then
                    ped.Task.GoTo(dl_.Position, True)
                End If
            Case Keys.Left

                Dim handle As New Pointer(GetType(Blip))
                Dim tilt As New Vector3
                tilt.Y = 20
                tilt.Z = 0.4

                If ms_ <> Nothing Then
                    ms_.Delete()
                End If
                ms_ = World.CreateObject("cj_coke_pack", Player.Character.Position)

                If Exists(ms_) Then


                    Game.DisplayText("OBJECT CREATED")
                    [Function].Call("SET_OBJECT_SCALE", ms_, 30.0F)


                    dl_.Position = ms_.Position

                    dl_.Enabled = True
                    dl_.Color = Drawing.Color.Crimson
                End If

                handle = Nothing


            Case Keys.Right
                ' With the light disabled, Tick stops moving the marker and issuing orders.
                dl_.Disable()
                If ped <> Nothing Then
                    ped.Delete()
                    ped = Nothing
                End If
            Case Keys.Up
                ' dist_ has no bound; below zero the marker falls behind the ped.
                dist_ += 2
            Case Keys.Down
                dist_ -= 2

        End Select

    End Sub

End Class
