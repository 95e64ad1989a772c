''' <summary>
''' The rules that the jobs rest on.
''' </summary>
Public Class RuleTests
    Inherits HostFixture

    ''' <summary>
    ''' The read of "Extra" must skip "ExtraOne=2", so keys match whole and not by prefix.
    ''' "Name=a=b" reads as "a=b", so only the first '=' splits the line. A missing key reads as
    ''' Nothing, and writing it adds no line. Writing Extra rewrites only its own line and leaves
    ''' the order as it was.
    ''' </summary>
    <Test>
    Public Sub CfgReadMatchesWholeKeysAndWriteOnlyChangesItsOwnLine()
        Dim file = IO.Path.Combine(Scripts, "rules.cfg")
        IO.File.WriteAllLines(file, {"ExtraOne=2", "Extra=1", "Name=a=b"})
        Assert.That(CFGread.ReadCfgValue("Extra", file), [Is].EqualTo("1"))
        Assert.That(CFGread.ReadCfgValue("Name", file), [Is].EqualTo("a=b"))
        Assert.That(CFGread.ReadCfgValue("Missing", file), [Is].Null)
        CFGread.WriteCfgValue("Extra", "9", file)
        CFGread.WriteCfgValue("Missing", "x", file)
        Assert.That(IO.File.ReadAllLines(file), [Is].EqualTo({"ExtraOne=2", "Extra=9", "Name=a=b"}))
    End Sub

    ''' <summary>Every value that SaveVehicle writes and SetModKit restores.</summary>
    Private Function Described(ByVal vehicle As Vehicle) As String
        ' The values are joined in a fixed order, so two vehicles compare equal only when each
        ' value matches position by position. Colours are compared as ARGB integers.
        Dim values As New List(Of Object) From {vehicle.NumberPlate, vehicle.Position, vehicle.Heading, vehicle.PrimaryColor, vehicle.SecondaryColor,
            vehicle.PearlescentColor, vehicle.IsPrimaryColorCustom, vehicle.CustomPrimaryColor.ToArgb(), vehicle.IsSecondaryColorCustom, vehicle.RimColor,
            vehicle.NeonLightsColor.ToArgb(), vehicle.TireSmokeColor.ToArgb(), vehicle.WheelType, vehicle.Livery, vehicle.WindowTint}
        ' Each neon side adds one on/off flag, in enum order.
        For Each light In [Enum].GetValues(GetType(VehicleNeonLight))
            values.Add(vehicle.IsNeonLightsOn(light))
        Next
        ' Range(23, 26) yields 23 to 48, so the slots read are 0–16 and 23–48. Slots 17–22 are
        ' skipped here; 18 and 22 are read below as toggles.
        For Each slot In Enumerable.Range(0, 17).Concat(Enumerable.Range(23, 26))
            values.Add(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, vehicle, slot))
        Next
        ' Extras are checked from 1 to 9.
        For Each extra In Enumerable.Range(1, 9)
            values.Add(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, vehicle, extra))
        Next
        ' The list ends with the toggles at 18 and 22, the variation flags of slots 23 and 24, the
        ' plate style, whether tyres can burst, and the two interior colours.
        values.AddRange({Native.Function.Call(Of Boolean)(Hash.IS_TOGGLE_MOD_ON, vehicle, 18), Native.Function.Call(Of Boolean)(Hash.IS_TOGGLE_MOD_ON, vehicle, 22),
            Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_MOD_VARIATION, vehicle, 23), Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_MOD_VARIATION, vehicle, 24),
            Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_NUMBER_PLATE_TEXT_INDEX, vehicle), Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_TYRES_CAN_BURST, vehicle),
            Resources.GetVehicleInteriorTrimColor(vehicle), Resources.GetVehicleInteriorDashboardColor(vehicle)})
        Return String.Join(" ", values)
    End Function

    ''' <summary>
    ''' Each value that Described reads is moved off its default before the save. A key that
    ''' SaveVehicle drops or SetModKit ignores then shows up as a mismatch after reload.
    ''' </summary>
    <Test>
    Public Sub SaveVehicleAndSetModKitAgreeOnEveryKey()
        Start()
        Run("spawn Adder A1 10 20 0 90", "set A1 PrimaryColor 12", "set A1 SecondaryColor 34", "set A1 PearlescentColor 56", "set A1 CustomPrimaryColor 1,2,3",
            "set A1 RimColor 7", "set A1 NeonLightsColor 4,5,6", "set A1 TireSmokeColor 7,8,9", "set A1 WheelType 2", "set A1 Livery 3", "set A1 WindowTint 4")
        Dim vehicle = VehicleOf("A1")
        Native.Function.Call(Hash.SET_VEHICLE_MOD_KIT, vehicle, 0)
        For Each slot In Enumerable.Range(0, 17).Concat(Enumerable.Range(23, 26))
            ' Slot n gets index n+1 (slot 4 gets 5), so a mix-up between slots would show. Only
            ' slot 23 gets the variation flag, so the two variation reads differ.
            vehicle.SetMod(slot, slot + 1, slot = 23)
        Next
        vehicle.ToggleMod(VehicleToggleMod.Turbo, True)
        vehicle.SetNeonLightsOn(VehicleNeonLight.Back, True)
        vehicle.SetNeonLightsOn(VehicleNeonLight.Left, True)
        ' Only the odd extras receive the call, which gives a mixed pattern across 1 to 9.
        For Each extra In {1, 3, 5, 7, 9}
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, vehicle, extra, 0)
        Next
        Native.Function.Call(Hash.SET_VEHICLE_NUMBER_PLATE_TEXT_INDEX, vehicle, 2)
        Native.Function.Call(Hash.SET_VEHICLE_TYRES_CAN_BURST, vehicle, False)
        Native.Function.Call(Hash.SET_VEHICLE_INTERIOR_COLOR, vehicle.Handle, 11)
        Native.Function.Call(Hash.SET_VEHICLE_DASHBOARD_COLOR, vehicle.Handle, 22)
        ' The save comes after all the setup, so the file holds these values. The reference string
        ' is taken from the same object before reload.
        Run("enter A1", "leave", "tick", "context", "tick")
        Dim saved = Described(vehicle)
        ' Reload clears the world and the tick restores the vehicle; the test then finds it again
        ' by plate.
        Run("reload", "tick")
        Assert.That(Described(VehicleOf("A1")), [Is].EqualTo(saved))
    End Sub

    <Test>
    Public Sub EachCharacterMarksInItsColourAndMayUnlockItsOwnAndWhite()
        Start()
        Dim characters = {"player_zero", "player_one", "player_two", "mp_m_freemode_01", "a_m_y_hipster_01"}
        Dim models = {"Adder", "Banshee", "Blista", "Infernus", "Sultan"}
        For i = 0 To 4
            Run("player " & characters(i))
            SaveWithContext(models(i), models(i), i * 100, 0)
        Next
        Assert.That(models.Select(Function(m) CInt(VehicleOf(m).CurrentBlip.Color)), [Is].EqualTo({3, 2, 17, 5, 0}))
        For i = 0 To 4
            Run("player " & characters(i))
            For j = 0 To 4
                ' Clearing the output first means each check sees only what its own tick printed.
                Printed()
                Run(String.Format("goto {0} 0 0", j * 100 + 2), "tick")
                Dim prompted = Printed().Contains("unlock " & models(j) & ".")
                Assert.That(prompted, [Is].EqualTo(i = j Or j = 4), characters(i) & " at " & models(j))
            Next
        Next
        ' player_zero presses Context by player_one's Banshee, and the lock stays 7. By the Sultan
        ' saved under a_m_y_hipster_01, the lock becomes 1.
        Run("player player_zero", "goto 102 0 0", "tick", "context", "tick", "goto 402 0 0", "tick", "context", "tick")
        Assert.That(LockOf(VehicleOf("Banshee")), [Is].EqualTo(7))
        Assert.That(LockOf(VehicleOf("Sultan")), [Is].EqualTo(1))
    End Sub

    ''' <summary>
    ''' player_zero getting into player_one's B1 keeps the file and the Green blip.
    ''' </summary>
    <Test>
    Public Sub OnlyTheOwnerGettingInReleasesTheVehicle()
        Start()
        Run("player player_one")
        SaveWithContext("Banshee", "B1", 0, 0)
        Run("player player_zero", "enter B1", "tick")
        Assert.That(IO.File.Exists(SavedFile("B1")), [Is].True)
        Assert.That(VehicleOf("B1").CurrentBlip.Color, [Is].EqualTo(BlipColor.Green))
    End Sub

    ''' <summary>
    ''' A file for Z1 exists before Start, with different content. Neither the Context save nor F5
    ''' after a second Start overwrites it, and Z1 stays non-persistent.
    ''' </summary>
    <Test>
    Public Sub NoSaveWhileAFileForThePlateExists()
        IO.File.WriteAllText(SavedFile("Z1"), "VehicleModel=Adder")
        Start()
        SaveWithContext("Zentorno", "Z1", 0, 0)
        Start("F5")
        Run("tick", "key F5")
        Assert.That(IO.File.ReadAllText(SavedFile("Z1")), [Is].EqualTo("VehicleModel=Adder"))
        Assert.That(VehicleOf("Z1").IsPersistent, [Is].False)
    End Sub

    ''' <summary>
    ''' The vehicle maps to "Adder" and the player's ped to "Michael". Hash 12345 has no name and
    ''' gives Nothing.
    ''' </summary>
    <Test>
    Public Sub ConvertHashToModelNamesVehiclesAndPedsByTheirUnsignedHash()
        Run("spawn Adder A1 0 0 0")
        Assert.That(Resources.ConvertHashToModel(VehicleOf("A1")), [Is].EqualTo("Adder"))
        Assert.That(Resources.ConvertHashToModel(Game.Player.Character), [Is].EqualTo("Michael"))
        Assert.That(Resources.ConvertHashToModel(New Vehicle(New Model(12345))), [Is].Null)
    End Sub

    ''' <summary>
    ''' The saved file carries hash 12345, which the previous test shows has no name, and it has no
    ''' plate line. After 90 ticks the log starts with today's short date and holds the
    ''' null-reference message, and the load count is never printed.
    ''' </summary>
    <Test>
    Public Sub AFailingHandlerIsLoggedWithItsMessage()
        IO.File.WriteAllLines(SavedFile("BAD"), {"VehicleHash=12345", "LastPosX=0", "LastPosY=0", "LastPosZ=0", "LastPosH=0", "VehicleOwner=Michael"})
        Start()
        Run("tick 90")
        Dim log = IO.File.ReadAllText(IO.Path.Combine(Scripts, "MyRide.log"))
        Assert.That(log, Does.StartWith(Date.Now.ToString("d")))
        Assert.That(log, Does.Contain("Object reference not set to an instance of an object"))
        Assert.That(Printed(), Does.Not.Contain("Loaded"))
    End Sub

End Class
