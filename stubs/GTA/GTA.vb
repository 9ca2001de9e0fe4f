' Stand-in for the game's .NET script hook: only the members that the script calls, on an in-memory
' world. On the game the script is built against the hook's own assembly.
Public Delegate Sub KeyPressDelegate()

''' <summary>A script, run on its own thread; the host presses the keys it binds.</summary>
Public MustInherit Class Script
    Private ReadOnly Bindings As New Dictionary(Of Keys, KeyPressDelegate)
    Private ReadOnly Presses As New BlockingCollection(Of Tuple(Of KeyPressDelegate, ManualResetEvent))
    Private ReadOnly Worker As New Thread(AddressOf Run) With {.IsBackground = True}
    Private Yielded As ManualResetEvent

    Public Sub New()
        Worker.Start()
    End Sub

    Protected Sub BindKey(key As Keys, method As KeyPressDelegate)
        Bindings(key) = method
    End Sub

    ''' <summary>Hands control back to the host and pauses only the script's thread.</summary>
    Protected Sub Wait(milliseconds As Integer)
        Yielded.Set()
        Thread.Sleep(milliseconds)
    End Sub

    Protected ReadOnly Property Player As Player
        Get
            Return World.Player
        End Get
    End Property

    Protected Shared Function Exists(vehicle As Vehicle) As Boolean
        Return World.Vehicles.Contains(vehicle)
    End Function

    ''' <summary>Runs the method bound to key after the earlier presses, until it returns or waits.</summary>
    Public Sub Press(key As Keys)
        If Not Bindings.ContainsKey(key) Then Return
        Dim pressed = Tuple.Create(Bindings(key), New ManualResetEvent(False))
        Presses.Add(pressed)
        pressed.Item2.WaitOne()
    End Sub

    ''' <summary>Waits for the presses still running; the script takes no more.</summary>
    Public Sub Finish()
        Presses.CompleteAdding()
        Worker.Join()
    End Sub

    Private Sub Run()
        For Each pressed In Presses.GetConsumingEnumerable()
            Yielded = pressed.Item2
            pressed.Item1.Invoke()
            Yielded.Set()
        Next
    End Sub
End Class

Public Class Player
    Public Property Character As New Ped
End Class

Public Class Ped
    Public Property CurrentVehicle As Vehicle
    Public Property WillFlyThroughWindscreen As Boolean = True
    Public Property Position As Vector3

    Public ReadOnly Property isInVehicle As Boolean
        Get
            Return CurrentVehicle IsNot Nothing
        End Get
    End Property
End Class

Public Class Vehicle
    Public Property Position As Vector3
    Public Property DoorLock As Integer
    Public Property Speed As Single
    Public Property Dirtyness As Single
    Public Property Health As Integer = 1000
    Public Property Visible As Boolean = True
    ''' <summary>Bullets, fire, explosions, collisions and melee, as MakeProofTo sets them.</summary>
    Public Property Proofs As Boolean() = New Boolean(4) {}

    Public Sub MakeProofTo(bullets As Boolean, fire As Boolean, explosions As Boolean, collisions As Boolean, melee As Boolean)
        Proofs = {bullets, fire, explosions, collisions, melee}
    End Sub

    Public Sub Wash()
        Dirtyness = 0
    End Sub

    Public Sub Repair()
        Health = 1000
    End Sub

    ''' <summary>Wrecks the vehicle; the wreck stays in the world.</summary>
    Public Sub Explode()
        Health = 0
    End Sub
End Class

Public Structure Vector3
    Public X, Y, Z As Single

    Public Sub New(x As Single, y As Single, z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub
End Structure

Public NotInheritable Class Game
    Public Shared Sub DisplayText(text As String)
        Console.WriteLine(text)
    End Sub
End Class

Public NotInheritable Class World
    Public Shared Property Player As New Player
    Public Shared ReadOnly Vehicles As New List(Of Vehicle)

    Public Shared Function GetClosestVehicle(position As Vector3, radius As Single) As Vehicle
        Dim distance = Function(v As Vehicle) Math.Sqrt((v.Position.X - position.X) ^ 2 + (v.Position.Y - position.Y) ^ 2 + (v.Position.Z - position.Z) ^ 2)
        Return Vehicles.Where(Function(v) distance(v) <= radius).OrderBy(distance).FirstOrDefault()
    End Function
End Class
