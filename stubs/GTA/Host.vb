' Stand-in for the host's part of the game's script hook: loads the scripts of one assembly into a
' small in-memory world and presses their keys as lines read from standard input say.
Public Module Host

    ''' <summary>Creates each class of the assembly at path that inherits Script, as the hook does.</summary>
    Public Function LoadScripts(path As String) As List(Of Script)
        Return (From type In Assembly.LoadFrom(path).GetTypes()
                Where type.IsSubclassOf(GetType(Script)) AndAlso Not type.IsAbstract
                Select CType(Activator.CreateInstance(type), Script)).ToList()
    End Function

    ''' <summary>The player on foot at the origin; locked vehicles 5 and 20 units away.</summary>
    Public Sub NewWorld()
        World.Player = New Player
        World.Vehicles.Clear()
        World.Vehicles.Add(New Vehicle With {.Position = New Vector3(5, 0, 0), .DoorLock = 4})
        World.Vehicles.Add(New Vehicle With {.Position = New Vector3(20, 0, 0), .DoorLock = 4})
    End Sub

    Public Sub Main(args As String())
        NewWorld()
        Dim scripts = LoadScripts(args(0))
        Dim character = World.Player.Character
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Dim words = line.Split(" "c)
            Select Case words(0)
                Case "enter"
                    character.CurrentVehicle = World.GetClosestVehicle(character.Position, Single.MaxValue)
                Case "exit"
                    character.Position = character.CurrentVehicle.Position
                    character.CurrentVehicle = Nothing
                Case "walk"
                    character.Position = New Vector3(CSng(words(1)), CSng(words(2)), CSng(words(3)))
                Case Else
                    scripts.ForEach(Sub(script) script.Press(CType([Enum].Parse(GetType(Keys), words(0)), Keys)))
            End Select
            ShowWorld()
            line = Console.ReadLine()
        Loop
        scripts.ForEach(Sub(script) script.Finish())
        ShowWorld()
    End Sub

    Private Sub ShowWorld()
        Dim character = World.Player.Character
        For Each vehicle In World.Vehicles
            Console.WriteLine("vehicle {0} at ({1} {2} {3}) lock {4} speed {5} proofs {6} dirt {7} health {8} visible {9} player in {10} seat belt {11}",
                              World.Vehicles.IndexOf(vehicle) + 1, vehicle.Position.X, vehicle.Position.Y, vehicle.Position.Z,
                              vehicle.DoorLock, vehicle.Speed, String.Join(",", vehicle.Proofs), vehicle.Dirtyness, vehicle.Health,
                              vehicle.Visible, vehicle Is character.CurrentVehicle, Not character.WillFlyThroughWindscreen)
        Next
    End Sub
End Module
