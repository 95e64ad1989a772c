' The example host, in the stand-in for the game and its script host: it starts the MyRide script as
' the host does and plays the game's side from typed commands, one a line.
Public Module ExampleHost

    Public Script As Script

    Sub Main()
        Start()
        Dim line = Console.ReadLine()
        While line IsNot Nothing AndAlso line.Trim() <> "quit"
            Execute(line)
            line = Console.ReadLine()
        End While
        Script.Dispose()
    End Sub

    ''' <summary>Loads MyRide.dll from the host's folder and creates its script.</summary>
    Public Sub Start()
        ' Only MyRide.dll from the program's own folder is loaded, whereas the script host loads
        ' every script assembly in the game's scripts folder.
        Script = Script.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MyRide.dll"))
    End Sub

    Private Function VehicleOf(ByVal plate As String) As Vehicle
        Dim found = World.GetAllVehicles().FirstOrDefault(Function(v) v.NumberPlate = plate)
        If found Is Nothing Then Throw New ArgumentException("no vehicle with plate " & plate)
        Return found
    End Function

    Private Function Number(ByVal text As String) As Single
        Return Single.Parse(text, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Turns a typed value into the property's type: a colour is typed as R,G,B.</summary>
    Private Function ValueOf(ByVal text As String, ByVal type As Type) As Object
        If type Is GetType(Color) Then
            Dim rgb = text.Split(","c).Select(Function(c) Integer.Parse(c)).ToArray()
            Return Color.FromArgb(rgb(0), rgb(1), rgb(2))
        End If
        Return Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub Execute(ByVal line As String)
        Dim words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        Dim ped = Game.Player.Character
        Try
            Select Case words(0)
                Case "player"
                    ped.Model = New Model(words(1))
                Case "spawn"
                    Dim spawned = World.CreateVehicle(New Model(words(1)), New Vector3(Number(words(3)), Number(words(4)), Number(words(5))), If(words.Length > 6, Number(words(6)), 0))
                    If spawned Is Nothing Then Throw New ArgumentException("unknown model " & words(1))
                    spawned.NumberPlate = words(2)
                Case "set"
                    Dim vehicle = VehicleOf(words(1))
                    Dim member = GetType(Vehicle).GetProperty(words(2))
                    member.SetValue(vehicle, ValueOf(String.Join(" ", words.Skip(3)), member.PropertyType))
                Case "mod"
                    Dim vehicle = VehicleOf(words(1))
                    Native.Function.Call(Hash.SET_VEHICLE_MOD_KIT, vehicle, 0)
                    If [Enum].IsDefined(GetType(VehicleToggleMod), CInt(words(2))) Then
                        vehicle.ToggleMod(CInt(words(2)), CInt(words(3)) <> 0)
                    Else
                        vehicle.SetMod(CInt(words(2)), CInt(words(3)), False)
                    End If
                Case "enter"
                    ped.CurrentVehicle = VehicleOf(words(1))
                    Game.Player.LastVehicle = ped.CurrentVehicle
                Case "leave"
                    Dim vehicle = ped.CurrentVehicle
                    ped.CurrentVehicle = Nothing
                    ped.Position = vehicle.Position + New Vector3(2, 0, 0)
                Case "goto"
                    ped.Position = New Vector3(Number(words(1)), Number(words(2)), Number(words(3)))
                Case "look"
                    Dim toVehicle = VehicleOf(words(1)).Position - GameplayCamera.Position
                    GameplayCamera.Direction = toVehicle * (1 / toVehicle.Length)
                Case "key"
                    Script.ReleaseKey([Enum].Parse(GetType(Keys), words(1), True))
                Case "context"
                    Game.PressedControls.Add(GTA.Control.Context)
                Case "tick"
                    For i = 1 To If(words.Length > 1, CInt(words(1)), 1)
                        ' Each frame moves the clock on by 100 ms and raises Tick once, and only
                        ' when tick is typed. In the game, time runs on its own and Tick fires
                        ' every rendered frame.
                        Game.Frame(Script)
                    Next
                Case "vehicles"
                    For Each vehicle In World.GetAllVehicles()
                        Console.WriteLine(vehicle.ToString())
                    Next
                Case "reload"
                    Script.Dispose()
                    Start()
                Case Else
                    Console.WriteLine("unknown command: " & words(0))
            End Select
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
    End Sub

End Module
