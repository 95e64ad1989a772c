''' <summary>
''' One test a job: the MyRide script started and driven through the stand-in, as the example host
''' drives it.
''' </summary>
Public Class JobTests
    Inherits HostFixture

    ''' <summary>
    ''' Start writes SaveVehicle=F5 and UnlockVehicle=LookAt into MyRide.cfg. The settings object is
    ''' reached by reflection through the script's own assembly. The same key text is expected
    ''' twice: as a parsed Keys value in SaveVehicle and as raw text in SaveVehicle2.
    ''' HasLowriderUpdate is not among the lines Start writes, yet it is expected to be True.
    ''' </summary>
    <Test>
    Public Sub StartReadsTheSettingsFromMyRideCfg()
        Start("F5", "LookAt")
        Dim settings = ExampleHost.Script.GetType().Assembly.GetType("MyRide.My.MySettings").GetProperty("Default").GetValue(Nothing)
        Assert.That(CallByName(settings, "SaveVehicle", CallType.Get), [Is].EqualTo(Windows.Forms.Keys.F5))
        Assert.That(CallByName(settings, "SaveVehicle2", CallType.Get), [Is].EqualTo("F5"))
        Assert.That(CallByName(settings, "UnlockVehicle", CallType.Get), [Is].EqualTo("LookAt"))
        Assert.That(CallByName(settings, "HasLowriderUpdate", CallType.Get), [Is].True)
    End Sub

    ''' <summary>
    ''' Two vehicles are saved under two characters: MICHAEL under the starting character, and
    ''' FRANKLIN after switching to player_one. After reload no vehicle exists, and the next tick
    ''' brings both back. The blip colour follows the owner (Blue, then Green). Persistence, alarm,
    ''' lock state 7 and the Taxi sprite are the same for both.
    ''' </summary>
    <Test>
    Public Sub TheFirstTickRestoresEverySavedVehicleLockedAndMarked()
        Start()
        SaveWithContext("Zentorno", "MICHAEL", 0, 0)
        Run("player player_one")
        SaveWithContext("Banshee", "FRANKLIN", 50, 0)
        Run("reload")
        Assert.That(World.GetAllVehicles(), [Is].Empty)
        Run("tick")
        Dim michaels = VehicleOf("MICHAEL")
        Dim franklins = VehicleOf("FRANKLIN")
        Assert.That(michaels.CurrentBlip.Color, [Is].EqualTo(BlipColor.Blue))
        Assert.That(franklins.CurrentBlip.Color, [Is].EqualTo(BlipColor.Green))
        For Each restored In {michaels, franklins}
            Assert.That(restored.IsPersistent And restored.HasAlarm, [Is].True)
            Assert.That(LockOf(restored), [Is].EqualTo(7))
            Assert.That(restored.CurrentBlip.Sprite, [Is].EqualTo(BlipSprite.Taxi))
        Next
        ' Output is not cleared anywhere in this test, so the count is searched in everything
        ' printed since Start. The 2 matches the two saved plates.
        Run("tick 90")
        Assert.That(Printed(), Does.Contain("Loaded 2 vehicle(s)."))
    End Sub

    ''' <summary>
    ''' F6 is not the configured key, so it writes no file. F5 saves Z1, the vehicle last driven,
    ''' and marks it persistent, blue and at lock state 7. After A1 is spawned and a tick runs, a
    ''' second F5 changes Z1's lock state to 1, so the same key both saves and unlocks.
    ''' </summary>
    <Test>
    Public Sub TheSaveVehicleKeySavesTheLastVehicleThenUnlocksThePromptedOne()
        Start("F5")
        Run("spawn Zentorno Z1 0 0 0", "enter Z1", "leave", "tick", "key F6")
        Assert.That(IO.File.Exists(SavedFile("Z1")), [Is].False)
        Run("key F5")
        Assert.That(CFGread.ReadCfgValue("VehicleModel", SavedFile("Z1")), [Is].EqualTo("Zentorno"))
        Assert.That(VehicleOf("Z1").IsPersistent, [Is].True)
        Assert.That(VehicleOf("Z1").CurrentBlip.Color, [Is].EqualTo(BlipColor.Blue))
        Assert.That(LockOf(VehicleOf("Z1")), [Is].EqualTo(7))
        Run("spawn Adder A1 4 0 0", "tick", "key F5")
        Assert.That(LockOf(VehicleOf("Z1")), [Is].EqualTo(1))
    End Sub

    ''' <summary>
    ''' All three vehicles are saved with Context at z -99. TEN and SIX stand where the script
    ''' counts them as near a garage, while OUT is 27 units further along y from TEN. Only OUT.cfg
    ''' is written and only OUT is locked; the other two stay non-persistent.
    ''' </summary>
    <Test>
    Public Sub ContextSavesUnlessNearAGarage()
        Start()
        SaveWithContext("Zentorno", "TEN", 228.7F, -985, -99)
        SaveWithContext("Banshee", "SIX", 190, -1000, -99)
        SaveWithContext("Adder", "OUT", 228.7F, -958, -99)
        Assert.That(IO.Directory.GetFiles(MyRides).Select(Function(f) IO.Path.GetFileName(f)), [Is].EqualTo({"OUT.cfg"}))
        Assert.That(VehicleOf("TEN").IsPersistent Or VehicleOf("SIX").IsPersistent, [Is].False)
        Assert.That(LockOf(VehicleOf("OUT")), [Is].EqualTo(7))
    End Sub

    ''' <summary>
    ''' The first Context saves and locks Z1, and the prompt appears on that same tick because the
    ''' player is still beside it. The second Context sets lock state 1, flashes the blip and clears
    ''' the alarm.
    ''' </summary>
    <Test>
    Public Sub NearbyModePromptsThenUnlocks()
        Start()
        Run("spawn Zentorno Z1 0 0 0", "enter Z1", "leave", "tick")
        Assert.That(Printed(), Does.Not.Contain("help: Press"))
        Run("context", "tick")
        Assert.That(Printed(), Does.Contain("help: Press ~INPUT_CONTEXT~ to unlock Zentorno."))
        Assert.That(LockOf(VehicleOf("Z1")), [Is].EqualTo(7))
        Run("context", "tick")
        Assert.That(LockOf(VehicleOf("Z1")), [Is].EqualTo(1))
        Assert.That(VehicleOf("Z1").CurrentBlip.IsFlashing, [Is].True)
        Assert.That(VehicleOf("Z1").HasAlarm, [Is].False)
    End Sub

    ''' <summary>
    ''' Standing 6 units away is not enough in LookAt mode; the prompt waits until the player looks
    ''' at Z1. Printed discards the first tick after goto, so the absence check covers only the
    ''' second tick.
    ''' </summary>
    <Test>
    Public Sub LookAtModePromptsThenUnlocks()
        Start(unlockVehicle:="LookAt")
        SaveWithContext("Zentorno", "Z1", 0, 0)
        Run("goto 6 0 0", "tick")
        Printed()
        Run("tick")
        Assert.That(Printed(), Does.Not.Contain("help: Press"))
        Run("look Z1", "tick")
        Assert.That(Printed(), Does.Contain("help: Press ~INPUT_CONTEXT~ to unlock Zentorno."))
        Run("context", "tick")
        Assert.That(LockOf(VehicleOf("Z1")), [Is].EqualTo(1))
        Assert.That(VehicleOf("Z1").CurrentBlip.IsFlashing, [Is].True)
    End Sub

    ''' <summary>
    ''' When the owner gets in, the save file is deleted, the blip sprite drops to 0 and persistence
    ''' ends.
    ''' </summary>
    <Test>
    Public Sub TheOwnerGettingInReleasesTheVehicle()
        Start()
        SaveWithContext("Zentorno", "Z1", 0, 0)
        Run("enter Z1", "tick")
        Assert.That(IO.File.Exists(SavedFile("Z1")), [Is].False)
        Assert.That(CInt(VehicleOf("Z1").CurrentBlip.Sprite), [Is].EqualTo(0))
        Assert.That(VehicleOf("Z1").IsPersistent, [Is].False)
    End Sub

    ''' <summary>
    ''' Disposing the script removes the saved, persistent Z1 and keeps the unsaved A1.
    ''' </summary>
    <Test>
    Public Sub UnloadDeletesThePersistentVehicles()
        Start()
        SaveWithContext("Zentorno", "Z1", 0, 0)
        Run("spawn Adder A1 20 0 0")
        ExampleHost.Script.Dispose()
        Assert.That(World.GetAllVehicles().Select(Function(v) v.NumberPlate), [Is].EqualTo({"A1"}))
    End Sub

    ''' <summary>
    ''' The string is 250 letters cycling from a to z. It must come out as one "text:" line, so
    ''' whatever pieces DrawText uses must keep the order and drop nothing.
    ''' </summary>
    <Test>
    Public Sub DrawTextPushesLongTextInPieces()
        Dim text = String.Concat(Enumerable.Range(0, 250).Select(Function(i) ChrW(AscW("a"c) + i Mod 26)))
        Resources.DrawText(text, New Drawing.PointF(640, 360), 0.5F, Drawing.Color.White, Resources.GTAFont.UIDefault, Resources.GTAFontAlign.Left, Resources.GTAFontStyleOptions.None)
        Assert.That(Printed(), [Is].EqualTo("text: " & text & Environment.NewLine))
    End Sub

End Class
