''' <summary>
''' Starts the MyRide script through the example host on a fresh world, with the scripts folder
''' where the script looks for it: under Mono, beside the program that runs the tests.
''' </summary>
Public MustInherit Class HostFixture

    Protected Shared ReadOnly Scripts As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "scripts")
    Protected Shared ReadOnly MyRides As String = IO.Path.Combine(Scripts, "MyRides")
    Private Output As IO.StringWriter
    Private Original As IO.TextWriter

    <SetUp>
    Public Sub LayOut()
        If IO.Directory.Exists(Scripts) Then IO.Directory.Delete(Scripts, True)
        IO.Directory.CreateDirectory(MyRides)
        World.Reset()
        Original = Console.Out
        Output = New IO.StringWriter()
        Console.SetOut(Output)
    End Sub

    <TearDown>
    Public Sub PutBack()
        Console.SetOut(Original)
    End Sub

    ''' <summary>Writes MyRide.cfg and starts a freshly loaded script, as the host does.</summary>
    Protected Sub Start(Optional ByVal saveVehicle As String = "NoName", Optional ByVal unlockVehicle As String = "Nearby")
        IO.File.WriteAllLines(IO.Path.Combine(Scripts, "MyRide.cfg"), {"HideBlip=False", "BlipScale=0.8", "SaveVehicle=" & saveVehicle, "UnlockVehicle=" & unlockVehicle})
        ExampleHost.Start()
    End Sub

    Protected Sub Run(ParamArray commands As String())
        For Each line In commands
            ExampleHost.Execute(line)
        Next
    End Sub

    ''' <summary>Spawns a vehicle, drives it and gets out beside it, then presses Context.</summary>
    Protected Sub SaveWithContext(ByVal model As String, ByVal plate As String, ByVal x As Single, ByVal y As Single, Optional ByVal z As Single = 0)
        Run(String.Format(Globalization.CultureInfo.InvariantCulture, "spawn {0} {1} {2} {3} {4}", model, plate, x, y, z), "enter " & plate, "leave", "tick", "context", "tick")
    End Sub

    ''' <summary>What was printed since the last call.</summary>
    Protected Function Printed() As String
        Dim text = Output.ToString()
        Output.GetStringBuilder().Clear()
        Return text
    End Function

    Protected Function VehicleOf(ByVal plate As String) As Vehicle
        Return World.GetAllVehicles().SingleOrDefault(Function(v) v.NumberPlate = plate)
    End Function

    Protected Function SavedFile(ByVal plate As String) As String
        Return IO.Path.Combine(MyRides, plate & ".cfg")
    End Function

    Protected Function LockOf(ByVal vehicle As Vehicle) As Integer
        Return Native.Function.Call(Of Integer)(Hash._0x25BC98A59C4EE7FC, vehicle)
    End Function

End Class
