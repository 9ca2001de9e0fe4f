' Binds keyboard keys to actions on the player's vehicle in a game script: locking doors, toggling
' windscreen ejection, setting speed, damage proofing, washing, dirtying, repairing, hiding, a
' timed explosion, and unlocking a nearby vehicle. The constructor registers every handler with
' BindKey, and the handlers run only on their key presses. All handlers except the nearest-vehicle
' unlock check isInVehicle once to act on CurrentVehicle and again to show a confirmation, so they
' do nothing on foot. Two fields carry vehicles between steps: one holds the vehicle the countdown
' will destroy, the other the last vehicle found near the player.
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native

Public Class TotalVehicleControl
    Inherits Script

    Dim Yes As Boolean = True
    ''' <summary>
    ''' Last vehicle found near the player while on foot; it persists across key presses and is
    ''' replaced only by a new search.
    ''' </summary>
    Dim ClosestVehic As Vehicle
    ''' <summary>
    ''' Vehicle captured when the countdown starts, so the explosion still targets it after the
    ''' player has left it.
    ''' </summary>
    Dim InVehic As Vehicle

    ''' <summary>
    ''' Keys come in pairs that set and undo one setting: I/O doors, J/K windscreen flag,
    ''' NumPad0/NumPad1 speed, N/M proofing, NumPad2/NumPad3 cleanliness, NumPad7/NumPad8
    ''' visibility.
    ''' </summary>
    Public Sub New()

    BindKey(Keys.I, New KeyPressDelegate(AddressOf DoorLockedX))
    BindKey(Keys.O, New KeyPressDelegate(AddressOf DoorUnlockedX))
    BindKey(Keys.J, New KeyPressDelegate(AddressOf SeatBeltXOn))
    BindKey(Keys.K, New KeyPressDelegate(AddressOf SeatBeltXOff))
    BindKey(Keys.NumPad0, New KeyPressDelegate(AddressOf BoostX))
    BindKey(Keys.NumPad1, New KeyPressDelegate(AddressOf StopX))
    BindKey(Keys.N, New KeyPressDelegate(AddressOf UnbreakableX))
    BindKey(Keys.M, New KeyPressDelegate(AddressOf BreakableX))
    BindKey(Keys.NumPad2, New KeyPressDelegate(AddressOf WashedX))
    BindKey(Keys.NumPad3, New KeyPressDelegate(AddressOf DirtyX))
    BindKey(Keys.L, New KeyPressDelegate(AddressOf RepairX))
    BindKey(Keys.NumPad7, New KeyPressDelegate(AddressOf InvisibleX))
    BindKey(Keys.NumPad8, New KeyPressDelegate(AddressOf VisibleX))
    BindKey(Keys.NumPad9, New KeyPressDelegate(AddressOf TimedBombX))
    BindKey(Keys.NumPad6, New KeyPressDelegate(AddressOf UnlockedNearestVehicleX))

    End Sub

    Private Sub DoorLockedX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.DoorLock = 4
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Doors Locked")
        End If
    End Sub

    Private Sub DoorUnlockedX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.DoorLock = 0
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Doors Unlocked")
        End If
    End Sub

    Private Sub SeatBeltXOn()
        If Player.Character.isInVehicle Then
            ' The flag belongs to the character, not the vehicle, so it is written on
            ' Player.Character.
            Player.Character.WillFlyThroughWindscreen = False
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Seat Belt On")
        End If
    End Sub

    Private Sub SeatBeltXOff()
        If Player.Character.isInVehicle Then
            Player.Character.WillFlyThroughWindscreen = True
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Seat Belt Off")
        End If
    End Sub

    Private Sub BoostX()
        If Player.Character.isInVehicle Then
            ' Speed is assigned rather than added, so repeated presses give the same 200, just as
            ' StopX always sets 0.
            Player.Character.CurrentVehicle.Speed = 200
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Speed Boost")
        End If
    End Sub

    Private Sub StopX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.Speed = 0
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Brake")
        End If
    End Sub

    Private Sub UnbreakableX()
        If Player.Character.isInVehicle Then
            ' All five proof flags are set together, and BreakableX clears the same five, so these
            ' keys never leave a mix of true and false flags.
            Player.Character.CurrentVehicle.MakeProofTo(True, True, True, True, True)
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Unbreakable Vehicle")
        End If
    End Sub

    Private Sub BreakableX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.MakeProofTo(False, False, False, False, False)
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Breakable Vehicle")
        End If
    End Sub

    Private Sub WashedX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.Wash()
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Vehicle Washed")
        End If
    End Sub

    Private Sub DirtyX()
        If Player.Character.isInVehicle Then
            ' A fixed level is written rather than added, so repeated presses do not make the
            ' vehicle dirtier.
            Player.Character.CurrentVehicle.Dirtyness = 50
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Dirty Vehicle")
        End If
    End Sub

    Private Sub RepairX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.Repair()
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Vehicle Repaired")
        End If
    End Sub

    Private Sub InvisibleX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.Visible = False
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Invisible Vehicle")
        End If
    End Sub

    Private Sub VisibleX()
        If Player.Character.isInVehicle Then
            Player.Character.CurrentVehicle.Visible = True
        End If
        If Player.Character.isInVehicle Then
            Game.DisplayText("Visible Vehicle")
        End If
    End Sub

    Private Sub TimedBombX()
        If Player.Character.isInVehicle Then
            ' Captured before the countdown because CurrentVehicle would be Nothing once the
            ' player gets out.
            InVehic = Player.Character.CurrentVehicle
        End If
        If Player.Character.isInVehicle Then
            ' The explosion comes 700 ms after the key press plus six 1000 ms waits, which is 6700
            ' ms in all and 6000 ms after the six-second warning; the last two ticks play a
            ' different sound.
            Wait(700)
            Game.DisplayText("Explosion in 6 seconds!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound2.wav")
            Wait(1000)
            Game.DisplayText("Explosion in 5 seconds!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound2.wav")
            Wait(1000)
            Game.DisplayText("Explosion in 4 seconds!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound2.wav")
            Wait(1000)
            Game.DisplayText("Explosion in 3 seconds!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound2.wav")
            Wait(1000)
            Game.DisplayText("Explosion in 2 seconds!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound3.wav")
            Wait(1000)
            Game.DisplayText("Explosion in 1 second!")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound3.wav")
            Wait(1000)
            ' Uses the captured vehicle rather than CurrentVehicle, so it goes off even if the
            ' player got out or switched vehicles during the countdown.
            InVehic.Explode()
        End If
        ' Clears the field once the vehicle no longer exists, so the field does not keep a vehicle
        ' that is gone.
        If Exists(InVehic) = False Then
            InVehic = Nothing
        End If
    End Sub

    Private Sub UnlockedNearestVehicleX()
        ' The search runs only on foot, with a radius of 2.5 around the player; in a vehicle, any
        ' vehicle kept from an earlier press is unlocked again if it still exists.
        If Player.Character.isInVehicle = False Then
            ClosestVehic = World.GetClosestVehicle(Player.Character.Position, 2.5)
        End If
        ' Exists covers both a search that found nothing and a field that was never filled.
        If Exists(ClosestVehic) Then
            ClosestVehic.DoorLock = 0
            Game.DisplayText("Closest Vehicle Unlocked")
            My.Computer.Audio.Play("C:\Total_Vehicle_Control_Sounds\Sound1.wav")
        End If
    End Sub

End Class
