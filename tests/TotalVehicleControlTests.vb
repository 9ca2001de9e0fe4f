''' <summary>
''' Loads the script as the host does, in the host's world, and presses its keys through the bindings
''' that its constructor made. The world is shared: these tests run one after another.
''' </summary>
Public Class TotalVehicleControlTests
    ''' <summary>
    ''' Collects everything written to the console, including the script's Game.DisplayText
    ''' messages, so each test can check the lines shown.
    ''' </summary>
    Private ReadOnly Shown As New StringWriter
    Private ReadOnly Scripts As List(Of Script)
    Private ReadOnly Character As Ped
    Private ReadOnly Parked As Vehicle

    Public Sub New()
        ' Resets the shared world before each test: the player on foot at the origin, and two
        ' vehicles at 5 and 20 units away, both with DoorLock 4.
        Host.NewWorld()
        Console.SetOut(Shown)
        ' Creating the script starts its worker thread, and its constructor binds the keys that
        ' the tests press.
        Scripts = Host.LoadScripts(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TotalVehicleControl.dll"))
        Character = World.Player.Character
        ' The vehicle at (5, 0, 0), nearest to the origin.
        Parked = World.Vehicles(0)
    End Sub

    ''' <summary>Presses the key in the vehicle (on foot where it is Nothing) and returns the lines shown.</summary>
    Private Function PressIn(vehicle As Vehicle, key As Keys) As String()
        ' The script reads the player's current vehicle when the key is handled, so this must be
        ' set before the press.
        Character.CurrentVehicle = vehicle
        ' Clearing the buffer keeps only this press's output in the result.
        Shown.GetStringBuilder().Clear()
        ' Press blocks until the bound method returns or calls Wait. A key with no binding returns
        ' at once.
        Scripts.Single().Press(key)
        Return ShownLines()
    End Function

    Private Function ShownLines() As String()
        ' RemoveEmptyEntries drops the empty piece after the final newline, so no output gives an
        ' empty array.
        Return Shown.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub LoadingFindsAndCreatesTheScript()
        Assert.IsType(Of Global.TotalVehicleControl.TotalVehicleControl)(Scripts.Single())
    End Sub

    <Fact>
    Public Sub DoorLocks()
        Assert.Equal({"Doors Unlocked"}, PressIn(Parked, Keys.O))
        Assert.Equal(0, Parked.DoorLock)
        Assert.Equal({"Doors Locked"}, PressIn(Parked, Keys.I))
        Assert.Equal(4, Parked.DoorLock)
    End Sub

    <Fact>
    Public Sub SeatBelt()
        Assert.Equal({"Seat Belt On"}, PressIn(Parked, Keys.J))
        Assert.False(Character.WillFlyThroughWindscreen)
        Assert.Equal({"Seat Belt Off"}, PressIn(Parked, Keys.K))
        Assert.True(Character.WillFlyThroughWindscreen)
    End Sub

    <Fact>
    Public Sub Speed()
        Assert.Equal({"Speed Boost"}, PressIn(Parked, Keys.NumPad0))
        Assert.Equal(200, Parked.Speed)
        Assert.Equal({"Brake"}, PressIn(Parked, Keys.NumPad1))
        Assert.Equal(0, Parked.Speed)
    End Sub

    <Fact>
    Public Sub Proofs()
        Assert.Equal({"Unbreakable Vehicle"}, PressIn(Parked, Keys.N))
        Assert.Equal({True, True, True, True, True}, Parked.Proofs)
        Assert.Equal({"Breakable Vehicle"}, PressIn(Parked, Keys.M))
        Assert.Equal(New Boolean(4) {}, Parked.Proofs)
    End Sub

    <Fact>
    Public Sub Dirt()
        Assert.Equal({"Dirty Vehicle"}, PressIn(Parked, Keys.NumPad3))
        Assert.Equal(50, Parked.Dirtyness)
        Assert.Equal({"Vehicle Washed"}, PressIn(Parked, Keys.NumPad2))
        Assert.Equal(0, Parked.Dirtyness)
    End Sub

    <Fact>
    Public Sub Repair()
        Parked.Health = 100
        Assert.Equal({"Vehicle Repaired"}, PressIn(Parked, Keys.L))
        Assert.Equal(1000, Parked.Health)
    End Sub

    <Fact>
    Public Sub Visibility()
        Assert.Equal({"Invisible Vehicle"}, PressIn(Parked, Keys.NumPad7))
        Assert.False(Parked.Visible)
        Assert.Equal({"Visible Vehicle"}, PressIn(Parked, Keys.NumPad8))
        Assert.True(Parked.Visible)
    End Sub

    <Fact>
    Public Sub TimedBombExplodesTheVehicleTakenAtThePressAfterTheCountdown()
        ' The press returns at the countdown's first Wait, before any line is shown.
        Assert.Empty(PressIn(Parked, Keys.NumPad9))
        ' Leaving the vehicle shows that the bomb keeps the vehicle taken at the press.
        Character.CurrentVehicle = Nothing
        Assert.Equal(1000, Parked.Health)
        ' Finish closes the queue and joins the worker, so the whole countdown and the explosion
        ' have run before the checks.
        Scripts.Single().Finish()
        Assert.Equal({"Explosion in 6 seconds!", "Explosion in 5 seconds!", "Explosion in 4 seconds!",
                      "Explosion in 3 seconds!", "Explosion in 2 seconds!", "Explosion in 1 second!"},
                     ShownLines())
        Assert.Equal(0, Parked.Health)
    End Sub

    <Fact>
    Public Sub UnlockNearestOnFootUnlocksTheVehicleInRange()
        ' Parked is 2.4 units away and the other vehicle 17.4. Together with the 2.6-unit case
        ' below, this means the search radius admits 2.4 but not 2.6.
        Character.Position = New Vector3(2.6, 0, 0)
        Assert.Equal({"Closest Vehicle Unlocked"}, PressIn(Nothing, Keys.NumPad6))
        Assert.Equal({0, 4}, World.Vehicles.Select(Function(vehicle) vehicle.DoorLock))
    End Sub

    <Fact>
    Public Sub OnFootTheInVehicleKeysChangeNothingAndShowNothing()
        For Each key In {Keys.I, Keys.O, Keys.J, Keys.K, Keys.NumPad0, Keys.NumPad1, Keys.N, Keys.M,
                         Keys.NumPad2, Keys.NumPad3, Keys.L, Keys.NumPad7, Keys.NumPad8, Keys.NumPad9}
            Assert.Empty(PressIn(Nothing, key))
        Next
        Assert.True(Character.WillFlyThroughWindscreen)
        ' Boxed values compare by type as well, so Speed and Dirtyness need Single zeros here.
        Assert.Equal(New Object() {4, 0F, 0F, 1000, True}, {Parked.DoorLock, Parked.Speed, Parked.Dirtyness, Parked.Health, Parked.Visible})
        Assert.Equal(New Boolean(4) {}, Parked.Proofs)
    End Sub

    <Fact>
    Public Sub UnlockNearestFindsNothingBeyondItsRadius()
        Character.Position = New Vector3(2.4, 0, 0)
        Assert.Empty(PressIn(Nothing, Keys.NumPad6))
        Assert.Equal({4, 4}, World.Vehicles.Select(Function(vehicle) vehicle.DoorLock))
    End Sub

    <Fact>
    Public Sub UnlockNearestInAVehicleUnlocksAgainTheVehicleFoundBefore()
        Character.Position = New Vector3(4, 0, 0)
        PressIn(Nothing, Keys.NumPad6)
        PressIn(Parked, Keys.I)
        Assert.Equal({"Closest Vehicle Unlocked"}, PressIn(World.Vehicles(1), Keys.NumPad6))
        Assert.Equal({0, 4}, World.Vehicles.Select(Function(vehicle) vehicle.DoorLock))
    End Sub
End Class
