' Lets the player spawn a helper ped and a marker light, then send the ped to the marker from the
' keyboard. Key-up events create or delete the ped, the scaled prop and the marker, and change the
' marker distance. Each tick pins the prop above the ped, moves the marker ahead of the ped or
' prop, and while NumPad8 is held the ped walks, runs or drives there. The marker block uses the
' prop without checking it, relying on Left enabling the marker only after the prop exists.
Imports GTA
Imports GTA.Native
Imports System.Drawing
Imports System.Windows.Forms

Public Class MouseControl
    Inherits Script
    ''' <summary>
    ''' The scaled prop created by Left; the tick keeps it over the ped and hides it while the
    ''' marker runs.
    ''' </summary>
    Dim package As GTA.Object
    Dim marker As Light = New Light
    ''' <summary>
    ''' Up and Down change this by 2, so the starting 5 becomes 7 after one Up or 3 after one Down.
    ''' </summary>
    Dim distance As Single = 5
    Dim ped As Ped

    Private Sub Script_Tick() Handles MyBase.Tick

        Dim packagePosition As Vector3
        Dim rotation As Vector3

        If Exists(package) And Exists(ped) Then
            packagePosition = ped.Position
            ' Height comes from the ground under the prop, not the ped; with ground at Z 10 the
            ' prop sits at 13.7.
            packagePosition.Z = World.GetGroundZ(package.Position) + 3.7
            package.Position = packagePosition

            ' rotation is never assigned, so on foot the prop's rotation is reset to zero every
            ' tick.
            If Not ped.isInVehicle Then package.Rotation = rotation
            package.FreezePosition = True

            packagePosition = New Vector3
            rotation = New Vector3
        End If


        ' While NumPad9, NumPad7 or Left Control is held, the marker is neither moved nor acted
        ' on.
        If (isKeyPressed(Keys.NumPad9)) Then

        ElseIf (isKeyPressed(Keys.NumPad7)) Then


        ElseIf (isKeyPressed(Keys.LControlKey)) Then

        Else

            ' Marker.Enabled is set only by Left and cleared by Right.
            If marker.Enabled And ped <> Nothing Then
                Dim offset As Vector3

                ' The marker sits distance units along the ped's local Y axis; in a vehicle it is
                ' measured from the prop, 3 units lower.
                offset.Y = distance

                package.Visible = False
                If Not ped.isInVehicle Then
                    marker.Position = ped.GetOffsetPosition(offset)
                Else
                    offset.Z = -3
                    marker.Position = package.GetOffsetPosition(offset)
                End If
                offset = Nothing
                If ped <> Nothing And isKeyPressed(Keys.NumPad8) Then
                    If Not ped.isInVehicle Then
                        ' Right Shift makes the ped run instead of walk.
                        If isKeyPressed(Keys.RShiftKey) Then
                            ped.Task.RunTo(marker.Position, True)
                        ElseIf Not isKeyPressed(Keys.RShiftKey) Then
                            ped.Task.GoTo(marker.Position, True)
                        End If
                    Else

                        ' Right Control picks a drive speed of 100 instead of 10.
                        If isKeyPressed(Keys.RControlKey) Then
                            ped.Task.DriveTo(marker.Position, 100, False)
                        Else
                            ped.Task.DriveTo(marker.Position, 10, False)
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
                ' Deleting first keeps a single tracked ped; the new one spawns at the player and
                ' heads for the marker.
                ped = World.CreatePed(Player.Character.Position)
                If ped <> Nothing Then
                    ped.Task.GoTo(marker.Position)
                End If
            Case Keys.D0
                If ped <> Nothing Then
                    ' Searches within 20 units of the ped; with no vehicle found nothing happens.
                    Dim v As Vehicle = World.GetClosestVehicle(ped.Position, 20)

                    If v <> Nothing Then
                        ped.Task.EnterVehicle(v, VehicleSeat.Driver)

                    End If

                End If

            Case Keys.Back
                If ped <> Nothing Then
                    ped.Task.GoTo(marker.Position, True)
                End If
            Case Keys.Left

                If package <> Nothing Then
                    package.Delete()
                End If
                ' Any earlier prop is deleted first, so at most one exists; the marker then starts
                ' at its position in crimson.
                package = World.CreateObject("cj_coke_pack", Player.Character.Position)

                If Exists(package) Then


                    Game.DisplayText("OBJECT CREATED")
                    [Function].Call("SET_OBJECT_SCALE", package, 30.0F)


                    marker.Position = package.Position

                    marker.Enabled = True
                    marker.Color = Drawing.Color.Crimson
                End If


            Case Keys.Right
                ' Stops the marker block in the tick and removes the ped, while the prop is kept.
                marker.Disable()
                If ped <> Nothing Then
                    ped.Delete()
                    ' Clearing the field makes later Nothing checks skip the deleted ped.
                    ped = Nothing
                End If
            Case Keys.Up
                ' distance has no bound; below zero the marker falls behind the ped.
                distance += 2
            Case Keys.Down
                distance -= 2

        End Select

    End Sub

End Class
