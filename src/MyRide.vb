Imports GTA
Imports System.Math
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Shared fields carry state between the tick handler, the key handler and the shared routines, so
''' each routine sees what the previous tick computed rather than fresh values.
''' </summary>
Public Class MyRide
    Inherits Script

    ''' <summary>
    ''' Player, PlayerPed, PlayerHash and PlayerName are set in the constructor and set again at the
    ''' start of every OnTick, so the shared routines and OnKeyUp always read the character as of
    ''' the latest tick.
    ''' </summary>
    Public Shared Player As Player
    Public Shared PlayerPed As Ped
    ''' <summary>
    ''' Decimal text of the player model's hash code. The constructor and OnTick compare it with
    ''' five fixed strings to pick PlayerName.
    ''' </summary>
    Public Shared PlayerHash As String
    ''' <summary>
    ''' One of Michael, Franklin, Trevor, Player3 or Unknown. It decides which blip color a save
    ''' gives a vehicle and which colors this character may release or unlock.
    ''' </summary>
    Public Shared PlayerName As String
    ''' <summary>
    ''' Distance from the player to Player.LastVehicle, computed every tick in OnTick. Both the
    ''' Context save and the key save require it to be below 8.
    ''' </summary>
    Public Shared LastVehicleDistance As Single
    ''' <summary>
    ''' Set by the unlock routines together with TargetVehicle and read by OnKeyUp without
    ''' recomputing, so it describes the last tick and not the moment the key is released.
    ''' </summary>
    Public Shared TargetVehicleDistance As Single
    ''' <summary>
    ''' Only Init uses this field, holding each vehicle while it is spawned and given its flags and
    ''' blip.
    ''' </summary>
    Public Shared TempVehicle As Vehicle
    ''' <summary>
    ''' Candidate for unlocking, written by VehicleNearbyOntick or VehicleLookAtOntick depending on
    ''' UnlockVehicle. OnKeyUp acts on whatever it held at the end of the last tick.
    ''' </summary>
    Public Shared TargetVehicle As Vehicle
    ''' <summary>
    ''' False until the first OnTick has called Init, so the respawn of saved vehicles runs once per
    ''' script instance.
    ''' </summary>
    Dim _hasLoaded As Boolean
    ''' <summary>
    ''' Folder with one .cfg per saved vehicle, named plate &amp; ".cfg". The trailing backslash
    ''' lets every path be built by appending the plate and extension directly.
    ''' </summary>
    Public Shared MyRidesPath As String = Application.StartupPath & "\scripts\MyRides\"
    ''' <summary>
    ''' Listed once when the shared fields are initialized, so Init sees only files present at that
    ''' moment. The folder must exist by then, since Directory.GetFiles throws on a missing
    ''' directory.
    ''' </summary>
    Public Shared VehicleSavedFiles As String() = IO.Directory.GetFiles(MyRidesPath)
    ''' <summary>
    ''' Settings file read for HideBlip, BlipScale, SaveVehicle and UnlockVehicle.
    ''' </summary>
    Public Shared CfgFile As String = Application.StartupPath & "\scripts\MyRide.cfg"
    ''' <summary>
    ''' Kept as text and converted with CType(..., Boolean) at each use. That conversion accepts
    ''' True or False in any letter case, or a number where nonzero means True; other text throws.
    ''' </summary>
    Public Shared HideBlip As String = CFGread.ReadCfgValue("HideBlip", CfgFile)
    ''' <summary>
    ''' Convert.ToSingle parses with the current culture's number format, so the decimal separator
    ''' written in the file has to match it.
    ''' </summary>
    Public Shared BlipScale As Single = Convert.ToSingle(CFGread.ReadCfgValue("BlipScale", CfgFile))
    ''' <summary>
    ''' Recomputed every tick from the player position to TenCarGarage, together with
    ''' SixCarGarageDistance, for the Context save check.
    ''' </summary>
    Public Shared TenCarGarageDistance As Single
    Public Shared SixCarGarageDistance As Single
    ''' <summary>
    ''' Saving by the Context control is refused within 30 units of TenCarGarage and within 20 units
    ''' of SixCarGarage. See the Context save in OnTick.
    ''' </summary>
    Public Shared TenCarGarage As New Vector3(228.7026F, -989.8284F, -98.9999F)
    Public Shared SixCarGarage As New Vector3(197.9781F, -1000.8287F, -98.9999F)
    ''' <summary>
    ''' Number of vehicles Init finished setting up. It is shown in the load notification when
    ''' DispTimer's wait has passed.
    ''' </summary>
    Public Shared howMany As Integer = 0
    ''' <summary>
    ''' Started at the end of Init. OnTick compares Game.GameTime with its Waiter, and once that
    ''' time has passed it clears Enabled and shows the help text and load notification a single
    ''' time.
    ''' </summary>
    Public Shared DispTimer As Timer

    ''' <summary>
    ''' Reads settings and registers the handlers. Spawning saved vehicles is not done here but
    ''' deferred to the first tick, which waits before calling Init.
    ''' </summary>
    Sub New()
        Player = Game.Player
        PlayerPed = Game.Player.Character
        PlayerHash = Player.Character.Model.GetHashCode.ToString
        ' Two of the model strings both map to Player3. Any other model gives Unknown, whose saves
        ' get white blips that every character may unlock.
        Select Case PlayerHash
            Case "225514697"
                PlayerName = "Michael"
            Case "-1692214353"
                PlayerName = "Franklin"
            Case "-1686040670"
                PlayerName = "Trevor"
            Case "1885233650"
                PlayerName = "Player3"
            Case "-1667301416"
                PlayerName = "Player3"
            Case Else
                PlayerName = "Unknown"
        End Select

        ' Enum.Parse with ignoreCase False, so the SaveVehicle text must match a Keys member name
        ' exactly, for example F5. Other text throws, and the constructor has no Try around it.
        ' NoName is itself a Keys member and parses as well.
        My.Settings.SaveVehicle = [Enum].Parse(GetType(System.Windows.Forms.Keys), CFGread.ReadCfgValue("SaveVehicle", CfgFile), False)
        ' The raw text is kept alongside the parsed key. When it is "NoName", the Context control
        ' in OnTick and in both unlock routines takes over saving and unlocking.
        My.Settings.SaveVehicle2 = CFGread.ReadCfgValue("SaveVehicle", CfgFile)
        ' Selects the per-tick routine in OnTick: "LookAt" runs VehicleLookAtOntick and "Nearby"
        ' runs VehicleNearbyOntick. Any other text runs neither, and TargetVehicle is then never
        ' set.
        My.Settings.UnlockVehicle = CFGread.ReadCfgValue("UnlockVehicle", CfgFile)
        ' Game.Version converted to its integer enum value. Values below 13 store
        ' HasLowriderUpdate as False, and every other value stores True.
        Dim VersionNumber As Integer = CInt(Game.Version)

        Select Case VersionNumber
            Case < 13
                My.Settings.HasLowriderUpdate = False
            Case Else
                My.Settings.HasLowriderUpdate = True
        End Select
        ' Persists the values just read to the application's settings store, so My.Settings holds
        ' them for the rest of the session and beyond.
        My.Settings.Save()

        ' Tick drives the deferred Init, release on entry, the Context save and unlock prompts.
        ' KeyUp drives the key save and key unlock.
        AddHandler Tick, AddressOf OnTick 'Register the event
        AddHandler KeyUp, AddressOf OnKeyUp 'Register the event
        ' Created here but not started. Init starts it after spawning, so the count in the
        ' notification reflects the finished load.
        DispTimer = New Timer(8000)

    End Sub

    Shared Sub Init()
        ' Respawns every vehicle listed in VehicleSavedFiles from its file: model hash, position,
        ' heading and owner name. One Try wraps the whole loop, so an exception in any file ends
        ' the loop there. Later files are then not spawned, DispTimer is not started and the load
        ' notification never appears; the error is only logged.
        Try
            For Each Item In VehicleSavedFiles
                ' The config text is converted to Integer implicitly, so a non-numeric VehicleHash
                ' throws and ends the loop.
                Dim VehicleHash As Integer = CFGread.ReadCfgValue("VehicleHash", Item)
                Dim LastPosX As Single = Convert.ToSingle(CFGread.ReadCfgValue("LastPosX", Item))
                Dim LastPosY As Single = Convert.ToSingle(CFGread.ReadCfgValue("LastPosY", Item))
                Dim LastPosZ As Single = Convert.ToSingle(CFGread.ReadCfgValue("LastPosZ", Item))
                Dim LastPosH As Single = Convert.ToSingle(CFGread.ReadCfgValue("LastPosH", Item))
                ' Heading stays separate from the position vector and is passed to CreateVehicle
                ' as its own argument.
                Dim LastPos As New Vector3(LastPosX, LastPosY, LastPosZ)
                Dim VehicleOwner As String = CFGread.ReadCfgValue("VehicleOwner", Item)
                TempVehicle = Resources.CreateVehicle(VehicleHash, LastPos, LastPosH)
                ' Mods are applied from the same file after creation, when there is a vehicle to
                ' apply them to.
                Resources.SetModKit(TempVehicle, Item)
                ' Settles the vehicle onto the ground from its saved height.
                TempVehicle.PlaceOnGround()
                ' Mission entity plus IsPersistent keep the game from removing the vehicle.
                ' Mission entities are also the only kind VehicleLookAtOntick's raycast can hit,
                ' which is how that routine finds saved vehicles.
                Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, TempVehicle, True, False)
                TempVehicle.IsPersistent = True
                TempVehicle.HasAlarm = True
                ' Lock state 7 is the value every unlock check requires from
                ' Resources.IsDoorLocked; unlocking changes it to 1.
                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TempVehicle, 7)
                TempVehicle.AddBlip()
                ' The taxi sprite marks a vehicle as saved by this script. OnTick tests sprite and
                ' color together to recognise one when its owner gets in.
                TempVehicle.CurrentBlip.Sprite = BlipSprite.Taxi
                TempVehicle.CurrentBlip.Scale = BlipScale
                ' This owner-to-color mapping must agree with the one used on save and with the
                ' color tests in OnTick and the unlock paths. A file with owner Franklin gives
                ' green, which only Franklin may release or unlock. Any unlisted owner text gives
                ' white.
                If VehicleOwner = "Michael" Then
                    TempVehicle.CurrentBlip.Color = BlipColor.Blue
                ElseIf VehicleOwner = "Franklin" Then
                    TempVehicle.CurrentBlip.Color = BlipColor.Green
                ElseIf VehicleOwner = "Trevor" Then
                    TempVehicle.CurrentBlip.Color = CType(17, BlipColor)
                ElseIf VehicleOwner = "Player3" Then
                    TempVehicle.CurrentBlip.Color = BlipColor.Yellow
                Else
                    TempVehicle.CurrentBlip.Color = BlipColor.White
                End If
                ' Hiding sets Alpha to 0 but keeps the blip, because its sprite, color and
                ' flashing state still record ownership and unlock state for the other routines.
                If CType(HideBlip, Boolean) Then
                    TempVehicle.CurrentBlip.Alpha = 0
                End If
                TempVehicle.CurrentBlip.IsShortRange = True
                Resources.SetBlipName(TempVehicle.FriendlyName, TempVehicle.CurrentBlip)
                ' Counted only after every step for this file has succeeded.
                howMany += 1
            Next
            ' Reached only when every file loaded without an exception.
            DispTimer.Start()
        Catch ex As Exception
            logger.Log(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Sub OnTick(o As Object, e As EventArgs)
        ' All work is inside one Try. An exception at any step, including a distance computation,
        ' skips the rest of that tick and is logged, and the next tick starts over.
        Try
            ' Identity is refreshed every tick because the player may switch characters. The
            ' shared values are read later by the unlock routines and OnKeyUp.
            Player = Game.Player
            PlayerPed = Game.Player.Character
            PlayerHash = Player.Character.Model.GetHashCode.ToString
            Select Case PlayerHash
                Case "225514697"
                    PlayerName = "Michael"
                Case "-1692214353"
                    PlayerName = "Franklin"
                Case "-1686040670"
                    PlayerName = "Trevor"
                Case "1885233650"
                    PlayerName = "Player3"
                Case "-1667301416"
                    PlayerName = "Player3"
                Case Else
                    PlayerName = "Unknown"
            End Select
            ' Computed before the save check and kept in the shared field for OnKeyUp.
            LastVehicleDistance = World.GetDistance(PlayerPed.Position, Player.LastVehicle.Position)
            TenCarGarageDistance = World.GetDistance(PlayerPed.Position, TenCarGarage)
            SixCarGarageDistance = World.GetDistance(PlayerPed.Position, SixCarGarage)
            ' Once Init has started DispTimer, this test runs every tick until GameTime passes
            ' Waiter. Clearing Enabled first makes the help text and notification appear only
            ' once.
            If DispTimer.Enabled Then
                If Game.GameTime > DispTimer.Waiter Then
                    DispTimer.Enabled = False
                    Resources.DisplayHelpTextThisFrame("You can save any vehicle by pressing ~INPUT_CONTEXT~ when you leave the vehicle.", False, True, Resources.HelpShape.Shape2)
                    GTA.UI.Notify("~b~WELLAZO's Persistance Mod~n~~w~Loaded " & howMany & " vehicle(s).")
                End If
            End If
            ' On the first tick, Wait(5000) pauses this script for five seconds before Init spawns
            ' the saved vehicles. Init catches its own exceptions, so _hasLoaded is set even when
            ' a file fails and the respawn is never retried.
            If Not _hasLoaded Then
                Wait(5000)
                Init()
                _hasLoaded = True
            End If
            ' Release on entry happens when the player sits in a vehicle whose blip is the taxi
            ' sprite in this character's color. The blip is removed, the plate's file deleted and
            ' the mission and persistence flags cleared, so the vehicle is not respawned next
            ' load. For example, Franklin entering a vehicle with plate 12ABC345 and a green taxi
            ' blip deletes MyRides\12ABC345.cfg. The branches differ only in color, and a white
            ' blip is released only when PlayerName is Unknown.
            If PlayerName = "Michael" AndAlso PlayerPed.IsInVehicle() Then
                If PlayerPed.CurrentVehicle.CurrentBlip.Sprite = BlipSprite.Taxi _
                                AndAlso PlayerPed.CurrentVehicle.CurrentBlip.Color = BlipColor.Blue Then
                    ' Once the blip is gone, the sprite and color test no longer matches, so this
                    ' block runs once per entry rather than every tick.
                    PlayerPed.CurrentVehicle.CurrentBlip.Remove()
                    ' The file name comes from the plate as it reads now. If the plate differs
                    ' from when the vehicle was saved, no file is found and only the flags are
                    ' cleared.
                    If System.IO.File.Exists(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg") Then
                        System.IO.File.Delete(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg")
                    End If
                    ' False undoes the mission entity flag that Init or a save set.
                    Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, PlayerPed.CurrentVehicle, False, False)
                    PlayerPed.CurrentVehicle.IsPersistent = False
                End If
            ElseIf PlayerName = "Franklin" AndAlso PlayerPed.IsInVehicle() Then
                If PlayerPed.CurrentVehicle.CurrentBlip.Sprite = BlipSprite.Taxi _
                                AndAlso PlayerPed.CurrentVehicle.CurrentBlip.Color = BlipColor.Green Then
                    PlayerPed.CurrentVehicle.CurrentBlip.Remove()
                    If System.IO.File.Exists(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg") Then
                        System.IO.File.Delete(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg")
                    End If
                    Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, PlayerPed.CurrentVehicle, False, False)
                    PlayerPed.CurrentVehicle.IsPersistent = False
                End If
            ElseIf PlayerName = "Trevor" AndAlso PlayerPed.IsInVehicle() Then
                If PlayerPed.CurrentVehicle.CurrentBlip.Sprite = BlipSprite.Taxi _
                                AndAlso PlayerPed.CurrentVehicle.CurrentBlip.Color = CType(17, BlipColor) Then
                    PlayerPed.CurrentVehicle.CurrentBlip.Remove()
                    If System.IO.File.Exists(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg") Then
                        System.IO.File.Delete(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg")
                    End If
                    Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, PlayerPed.CurrentVehicle, False, False)
                    PlayerPed.CurrentVehicle.IsPersistent = False
                End If
            ElseIf PlayerName = "Player3" AndAlso PlayerPed.IsInVehicle() Then
                If PlayerPed.CurrentVehicle.CurrentBlip.Sprite = BlipSprite.Taxi _
                                AndAlso PlayerPed.CurrentVehicle.CurrentBlip.Color = BlipColor.Yellow Then
                    PlayerPed.CurrentVehicle.CurrentBlip.Remove()
                    If System.IO.File.Exists(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg") Then
                        System.IO.File.Delete(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg")
                    End If
                    Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, PlayerPed.CurrentVehicle, False, False)
                    PlayerPed.CurrentVehicle.IsPersistent = False
                End If
            ElseIf PlayerName = "Unknown" AndAlso PlayerPed.IsInVehicle Then
                If PlayerPed.CurrentVehicle.CurrentBlip.Sprite = BlipSprite.Taxi _
                                AndAlso PlayerPed.CurrentVehicle.CurrentBlip.Color = BlipColor.White Then
                    PlayerPed.CurrentVehicle.CurrentBlip.Remove()
                    If System.IO.File.Exists(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg") Then
                        System.IO.File.Delete(MyRidesPath & PlayerPed.CurrentVehicle.NumberPlate & ".cfg")
                    End If
                    Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, PlayerPed.CurrentVehicle, False, False)
                    PlayerPed.CurrentVehicle.IsPersistent = False
                End If
            End If
            ' The Context save runs only on foot and only when SaveVehicle2 is "NoName". Every
            ' nested test must pass, for example standing 5 units from the last vehicle, 45 from
            ' TenCarGarage and 25 from SixCarGarage saves it, while 25 from TenCarGarage refuses.
            ' The check uses LastVehicleDistance and the garage distances computed earlier in this
            ' tick.
            If Not PlayerPed.IsInVehicle Then
                If My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        ' A last vehicle whose blip sprite is 225 is never saved. The same sprite
                        ' value is also excluded by every unlock check.
                        If CInt(Player.LastVehicle.CurrentBlip.Sprite) <> 225 Then
                            If LastVehicleDistance < 8 Then
                                If TenCarGarageDistance >= 30 Then
                                    If SixCarGarageDistance >= 20 Then
                                        ' One file per plate. A vehicle whose plate already has a
                                        ' file is not saved again, and a second vehicle carrying
                                        ' the same plate cannot be saved until the first is
                                        ' released.
                                        If Not System.IO.File.Exists(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg") Then
                                            ' Engine, indicators and horn give one second of
                                            ' feedback. They are turned back off only after the
                                            ' Wait below.
                                            Resources.SetEngineOnOff(Player.LastVehicle, True)
                                            Player.LastVehicle.LeftIndicatorLightOn = True
                                            Player.LastVehicle.RightIndicatorLightOn = True
                                            Player.LastVehicle.SoundHorn(200)
                                            ' The template text from My.Resources.vehicle is
                                            ' written first, so the file exists before
                                            ' Resources.SaveVehicle is given its path and the
                                            ' vehicle.
                                            System.IO.File.WriteAllText(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg", My.Resources.vehicle)
                                            Resources.SaveVehicle(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg", Player.LastVehicle)
                                            ' These are the same flags and lock state Init applies
                                            ' after spawning, so a vehicle saved now behaves like
                                            ' a respawned one for the rest of the session.
                                            Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, Player.LastVehicle, True, False)
                                            Player.LastVehicle.IsPersistent = True
                                            Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, Player.LastVehicle, 7)
                                            Player.LastVehicle.AddBlip()
                                            Player.LastVehicle.CurrentBlip.Sprite = BlipSprite.Taxi
                                            ' Color comes from the current character and must
                                            ' match the mapping in Init, so that release and
                                            ' unlock recognise the owner after a reload.
                                            If PlayerName = "Michael" Then
                                                Player.LastVehicle.CurrentBlip.Color = BlipColor.Blue
                                            ElseIf PlayerName = "Franklin" Then
                                                Player.LastVehicle.CurrentBlip.Color = BlipColor.Green
                                            ElseIf PlayerName = "Trevor" Then
                                                Player.LastVehicle.CurrentBlip.Color = CType(17, BlipColor)
                                            ElseIf PlayerName = "Player3" Then
                                                Player.LastVehicle.CurrentBlip.Color = BlipColor.Yellow
                                            ElseIf PlayerName = "Unknown" Then
                                                Player.LastVehicle.CurrentBlip.Color = BlipColor.White
                                            Else
                                                Player.LastVehicle.CurrentBlip.Color = BlipColor.White
                                            End If
                                            Player.LastVehicle.CurrentBlip.Scale = BlipScale
                                            If CType(HideBlip, Boolean) Then
                                                Player.LastVehicle.CurrentBlip.Alpha = 0
                                            End If
                                            Player.LastVehicle.CurrentBlip.IsShortRange = True
                                            Resources.SetBlipName(Player.LastVehicle.FriendlyName, Player.LastVehicle.CurrentBlip)
                                            ' Wait(1000) pauses the whole script for a second, so
                                            ' no other tick work runs while the horn and
                                            ' indicators show.
                                            Wait(1000)
                                            Player.LastVehicle.SoundHorn(200)
                                            Player.LastVehicle.LeftIndicatorLightOn = False
                                            Player.LastVehicle.RightIndicatorLightOn = False
                                            Resources.SetEngineOnOff(Player.LastVehicle, False)
                                            ' The alarm is set last, after the engine has been
                                            ' turned off again.
                                            Player.LastVehicle.HasAlarm = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs every tick, after the save step, and is the only place the unlock routines are
            ' called.
            Select Case My.Settings.UnlockVehicle
                Case "LookAt"
                    VehicleLookAtOntick()
                Case "Nearby"
                    VehicleNearbyOntick()
            End Select
        Catch ex As Exception
            logger.Log(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Shared Sub VehicleNearbyOntick()
        ' Examines every vehicle near the player and shows an unlock prompt for each one that
        ' qualifies. When SaveVehicle2 is "NoName" and Context is pressed, it unlocks the
        ' qualifying vehicle. A vehicle qualifies when the player is on foot and the vehicle is
        ' persistent, under 8 units away, locked with state 7, has a non-flashing blip, a sprite
        ' other than 225 and a model hash other than the excluded one, and its blip color is the
        ' player's own or white.
        Try
            ' The 10-unit radius only gathers candidates, and the stricter 8-unit test decides. A
            ' vehicle 9 units away is fetched but never prompted or unlocked.
            Dim nearbyVehicles() = World.GetNearbyVehicles(PlayerPed.Position, 10)
            Dim PromptedVehicle As Vehicle = Nothing
            For index As Integer = 0 To nearbyVehicles.Length - 1
                ' TargetVehicle is a shared field, overwritten for each nearby vehicle. After the
                ' loop it is set back to the last one prompted, if any, for OnKeyUp to test.
                TargetVehicle = nearbyVehicles(index)
                ' The distance is stored in a shared field, and OnKeyUp reuses it.
                TargetVehicleDistance = World.GetDistance(PlayerPed.Position, nearbyVehicles(index).Position)
                ' The character branches differ only in the blip color they accept besides white.
                If PlayerName = "Michael" Then
                    If Not PlayerPed.IsInVehicle _
                        AndAlso TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        And Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso CInt(TargetVehicle.CurrentBlip.Sprite) <> 225 _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        ' White is accepted by every character, so vehicles saved while PlayerName
                        ' was Unknown can be unlocked by anyone.
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Blue Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                            PromptedVehicle = TargetVehicle
                        End If
                    End If
                ElseIf PlayerName = "Franklin" Then
                    If Not PlayerPed.IsInVehicle _
                        AndAlso TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        And Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso CInt(TargetVehicle.CurrentBlip.Sprite) <> 225 _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Green Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                            PromptedVehicle = TargetVehicle
                        End If
                    End If
                ElseIf PlayerName = "Trevor" Then
                    If Not PlayerPed.IsInVehicle _
                        AndAlso TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        And Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso CInt(TargetVehicle.CurrentBlip.Sprite) <> 225 _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = CType(17, BlipColor) Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                            PromptedVehicle = TargetVehicle
                        End If
                    End If
                ElseIf PlayerName = "Player3" Then
                    If Not PlayerPed.IsInVehicle _
                        AndAlso TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        And Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso CInt(TargetVehicle.CurrentBlip.Sprite) <> 225 _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Yellow Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                            PromptedVehicle = TargetVehicle
                        End If
                    End If
                Else
                    If Not PlayerPed.IsInVehicle _
                        AndAlso TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        And Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso CInt(TargetVehicle.CurrentBlip.Sprite) <> 225 _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        ' A character outside the four named ones accepts only white.
                        If TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                            PromptedVehicle = TargetVehicle
                        End If
                    End If
                End If
                ' The qualifying tests are repeated for the Context unlock instead of relying on
                ' the prompt above, so only a vehicle that would be prompted is unlocked.
                If PlayerName = "Michael" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If Not PlayerPed.IsInVehicle _
                            AndAlso TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Blue Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                ' Wait(1000) pauses the script in the middle of the loop.
                                ' Iteration resumes afterwards with the remaining nearby vehicles.
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                ' The unlocked state is alarm off, lock state 1 and a flashing
                                ' blip. Getting in afterwards triggers OnTick's release, which
                                ' removes the blip and the save file.
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                ' A flashing blip stops this vehicle from qualifying again in any
                                ' prompt or unlock path until the blip is removed.
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Franklin" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If Not PlayerPed.IsInVehicle _
                            AndAlso TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Green Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Trevor" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If Not PlayerPed.IsInVehicle _
                            AndAlso TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = CType(17, BlipColor) Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Player3" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If Not PlayerPed.IsInVehicle _
                            AndAlso TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Yellow Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                Else
                    ' Unlike the four named branches, this one does not test SaveVehicle2, so for
                    ' characters outside those four the Context control unlocks white vehicles
                    ' under either setting.
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If Not PlayerPed.IsInVehicle _
                            AndAlso TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                End If

            Next
            ' OnKeyUp unlocks the vehicle whose prompt is shown, not the last one examined.
            If PromptedVehicle IsNot Nothing Then
                TargetVehicle = PromptedVehicle
                TargetVehicleDistance = World.GetDistance(PlayerPed.Position, TargetVehicle.Position)
            End If
        Catch ex As Exception
            logger.Log(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Shared Sub VehicleLookAtOntick()
        ' Uses the vehicle under the camera's aim instead of everything nearby. The qualifying
        ' tests match VehicleNearbyOntick except that being on foot is not checked, and the same
        ' per-character colors apply to prompts and Context unlocks. The hit entity and its
        ' distance stay in TargetVehicle and TargetVehicleDistance for OnKeyUp.
        Try
            ' The ray runs from the gameplay camera to a point 100 units along its direction,
            ' considers only mission entities and ignores the player's character. Saved vehicles
            ' are mission entities, so they can be hit.
            Dim RayCast As RaycastResult = World.Raycast(GameplayCamera.Position, GameplayCamera.Position + GameplayCamera.Direction * 100, IntersectOptions.Mission_Entities, Game.Player.Character)
            ' When nothing is hit, TargetVehicle and TargetVehicleDistance keep the values from an
            ' earlier tick, and OnKeyUp may still act on them.
            If RayCast.DitHitEntity Then
                ' The hit entity is converted to Vehicle at run time. A hit on a mission entity
                ' that is not a vehicle throws, and the Catch logs it and ends this tick's check.
                TargetVehicle = RayCast.HitEntity
                ' Distance is measured from the player, not the camera. A vehicle 5 units from the
                ' camera but 10 from the player fails the 8-unit test.
                TargetVehicleDistance = World.GetDistance(PlayerPed.Position, TargetVehicle.Position)
                ' The character branches differ only in the accepted blip color, and white is
                ' accepted by all.
                If PlayerName = "Michael" Then
                    If TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Blue Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                        End If
                    End If
                ElseIf PlayerName = "Franklin" Then
                    If TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso (Resources.IsDoorLocked(TargetVehicle) = 7 _
                        AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                        AndAlso TargetVehicle.Model.Hash <> -956048545) Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Green Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                        End If
                    End If
                ElseIf PlayerName = "Trevor" Then
                    If TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = CType(17, BlipColor) Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                        End If
                    End If
                ElseIf PlayerName = "Player3" Then
                    If TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.Yellow Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                        End If
                    End If
                Else
                    If TargetVehicle.IsPersistent _
                        AndAlso TargetVehicleDistance < 8 _
                        AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                        AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                        AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                        AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                        If TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                            Resources.DisplayHelpTextThisFrame("Press ~INPUT_CONTEXT~ to unlock " & TargetVehicle.FriendlyName & ".", False, True, Resources.HelpShape.Shape2)
                        End If
                    End If
                End If
                ' The Context unlock repeats the qualifying tests and then gives the same
                ' one-second horn and indicator feedback as the other unlock paths.
                If PlayerName = "Michael" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Blue Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                ' The script pauses here for one second with TargetVehicle still
                                ' set to the vehicle being unlocked.
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                ' Flashing marks the vehicle as unlocked, so neither routine
                                ' prompts for it again.
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Franklin" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Green Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Trevor" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = CType(17, BlipColor) Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                ElseIf PlayerName = "Player3" AndAlso My.Settings.SaveVehicle2 = "NoName" Then
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.Yellow Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                Else
                    ' Like the Nearby routine, this branch does not test SaveVehicle2, so
                    ' characters outside the four named ones unlock white vehicles with Context
                    ' under either setting.
                    If Game.IsControlJustPressed(0, GTA.Control.Context) Then
                        If TargetVehicleDistance < 8 _
                            AndAlso TargetVehicle.IsPersistent _
                            AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                            AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                            AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                            AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                            If TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                                Resources.SetEngineOnOff(TargetVehicle, True)
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.LeftIndicatorLightOn = True
                                TargetVehicle.RightIndicatorLightOn = True
                                Wait(1000)
                                TargetVehicle.LeftIndicatorLightOn = False
                                TargetVehicle.RightIndicatorLightOn = False
                                TargetVehicle.SoundHorn(200)
                                TargetVehicle.HasAlarm = False
                                Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                                Resources.SetEngineOnOff(TargetVehicle, False)
                                TargetVehicle.CurrentBlip.IsFlashing = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            logger.Log(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The SaveVehicle key saves the last vehicle while on foot, or else unlocks TargetVehicle. A
    ''' release that saves does not go on to the unlock, which would open the car it just locked.
    ''' </summary>
    Sub OnKeyUp(o As Object, e As System.Windows.Forms.KeyEventArgs)
        Try
            ' The key save needs only on foot, the SaveVehicle key, a last-vehicle sprite other
            ' than 225, a distance under 8 and no existing file for the plate. Unlike the Context
            ' save in OnTick, it checks neither garage distance.
            If Not PlayerPed.IsInVehicle Then
                If e.KeyCode = My.Settings.SaveVehicle AndAlso CInt(Player.LastVehicle.CurrentBlip.Sprite) <> 225 AndAlso LastVehicleDistance < 8 Then
                    If Not System.IO.File.Exists(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg") Then
                        Resources.SetEngineOnOff(Player.LastVehicle, True)
                        Player.LastVehicle.LeftIndicatorLightOn = True
                        Player.LastVehicle.RightIndicatorLightOn = True
                        Player.LastVehicle.SoundHorn(200)
                        ' Same order as the Context save: the template is written first, then
                        ' Resources.SaveVehicle is given the path.
                        System.IO.File.WriteAllText(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg", My.Resources.vehicle)
                        Resources.SaveVehicle(MyRidesPath & Player.LastVehicle.NumberPlate & ".cfg", Player.LastVehicle)
                        Native.Function.Call(Hash.SET_ENTITY_AS_MISSION_ENTITY, Player.LastVehicle, True, False)
                        Player.LastVehicle.IsPersistent = True
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, Player.LastVehicle, 7)
                        Player.LastVehicle.AddBlip()
                        Player.LastVehicle.CurrentBlip.Sprite = BlipSprite.Taxi
                        ' Color follows the current character with the same mapping as Init and
                        ' the Context save.
                        If PlayerName = "Michael" Then
                            Player.LastVehicle.CurrentBlip.Color = BlipColor.Blue
                        ElseIf PlayerName = "Franklin" Then
                            Player.LastVehicle.CurrentBlip.Color = BlipColor.Green
                        ElseIf PlayerName = "Trevor" Then
                            Player.LastVehicle.CurrentBlip.Color = CType(17, BlipColor)
                        ElseIf PlayerName = "Player3" Then
                            Player.LastVehicle.CurrentBlip.Color = BlipColor.Yellow
                        ElseIf PlayerName = "Unknown" Then
                            Player.LastVehicle.CurrentBlip.Color = BlipColor.White
                        Else
                            Player.LastVehicle.CurrentBlip.Color = BlipColor.White
                        End If
                        Player.LastVehicle.CurrentBlip.Scale = BlipScale
                        If CType(HideBlip, Boolean) Then
                            Player.LastVehicle.CurrentBlip.Alpha = 0
                        End If
                        Player.LastVehicle.CurrentBlip.IsShortRange = True
                        Resources.SetBlipName(Player.LastVehicle.FriendlyName, Player.LastVehicle.CurrentBlip)
                        ' The one-second pause holds the whole script; the feedback is switched
                        ' off and the alarm set only afterwards.
                        Wait(1000)
                        Player.LastVehicle.SoundHorn(200)
                        Player.LastVehicle.LeftIndicatorLightOn = False
                        Player.LastVehicle.RightIndicatorLightOn = False
                        Resources.SetEngineOnOff(Player.LastVehicle, False)
                        Player.LastVehicle.HasAlarm = True
                        Exit Sub
                    End If
                End If
            End If
            ' The key unlock uses TargetVehicle and TargetVehicleDistance as the last tick's
            ' unlock routine left them, with nothing recomputed here and no on-foot test. The key
            ' must equal SaveVehicle, and the remaining tests and colors match the Context unlock
            ' paths.
            If PlayerName = "Michael" Then
                If e.KeyCode = My.Settings.SaveVehicle _
                    AndAlso TargetVehicleDistance < 8 _
                    AndAlso TargetVehicle.IsPersistent _
                    AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                    AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                    AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                    AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                    ' Michael accepts blue or white blips.
                    If TargetVehicle.CurrentBlip.Color = BlipColor.Blue Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                        Resources.SetEngineOnOff(TargetVehicle, True)
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.LeftIndicatorLightOn = True
                        TargetVehicle.RightIndicatorLightOn = True
                        Wait(1000)
                        TargetVehicle.LeftIndicatorLightOn = False
                        TargetVehicle.RightIndicatorLightOn = False
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.HasAlarm = False
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                        Resources.SetEngineOnOff(TargetVehicle, False)
                        TargetVehicle.CurrentBlip.IsFlashing = True
                    End If
                End If
            ElseIf PlayerName = "Franklin" Then
                If e.KeyCode = My.Settings.SaveVehicle _
                    AndAlso TargetVehicleDistance < 8 _
                    AndAlso TargetVehicle.IsPersistent _
                    AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                    AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                    AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                    AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                    ' Franklin accepts green or white blips.
                    If TargetVehicle.CurrentBlip.Color = BlipColor.Green Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                        Resources.SetEngineOnOff(TargetVehicle, True)
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.LeftIndicatorLightOn = True
                        TargetVehicle.RightIndicatorLightOn = True
                        Wait(1000)
                        TargetVehicle.LeftIndicatorLightOn = False
                        TargetVehicle.RightIndicatorLightOn = False
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.HasAlarm = False
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                        Resources.SetEngineOnOff(TargetVehicle, False)
                        TargetVehicle.CurrentBlip.IsFlashing = True
                    End If
                End If
            ElseIf PlayerName = "Trevor" Then
                If e.KeyCode = My.Settings.SaveVehicle _
                    AndAlso TargetVehicleDistance < 8 _
                    AndAlso TargetVehicle.IsPersistent _
                    AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                    AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                    AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                    AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                    ' Trevor accepts the color Init gives his vehicles, or white.
                    If TargetVehicle.CurrentBlip.Color = CType(17, BlipColor) Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                        Resources.SetEngineOnOff(TargetVehicle, True)
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.LeftIndicatorLightOn = True
                        TargetVehicle.RightIndicatorLightOn = True
                        Wait(1000)
                        TargetVehicle.LeftIndicatorLightOn = False
                        TargetVehicle.RightIndicatorLightOn = False
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.HasAlarm = False
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                        Resources.SetEngineOnOff(TargetVehicle, False)
                        TargetVehicle.CurrentBlip.IsFlashing = True
                    End If
                End If
            ElseIf PlayerName = "Player3" Then
                If e.KeyCode = My.Settings.SaveVehicle _
                    AndAlso TargetVehicleDistance < 8 _
                    AndAlso TargetVehicle.IsPersistent _
                    AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                    AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                    AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                    AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                    ' Player3 accepts yellow or white blips.
                    If TargetVehicle.CurrentBlip.Color = BlipColor.Yellow Or TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                        Resources.SetEngineOnOff(TargetVehicle, True)
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.LeftIndicatorLightOn = True
                        TargetVehicle.RightIndicatorLightOn = True
                        Wait(1000)
                        TargetVehicle.LeftIndicatorLightOn = False
                        TargetVehicle.RightIndicatorLightOn = False
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.HasAlarm = False
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                        Resources.SetEngineOnOff(TargetVehicle, False)
                        TargetVehicle.CurrentBlip.IsFlashing = True
                    End If
                End If
            Else
                If e.KeyCode = My.Settings.SaveVehicle _
                    AndAlso TargetVehicleDistance < 8 _
                    AndAlso TargetVehicle.IsPersistent _
                    AndAlso Resources.IsDoorLocked(TargetVehicle) = 7 _
                    AndAlso Not TargetVehicle.CurrentBlip.IsFlashing _
                    AndAlso (CInt(TargetVehicle.CurrentBlip.Sprite) <> 225) _
                    AndAlso TargetVehicle.Model.Hash <> -956048545 Then
                    ' Any other character accepts only white.
                    If TargetVehicle.CurrentBlip.Color = BlipColor.White Then
                        Resources.SetEngineOnOff(TargetVehicle, True)
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.LeftIndicatorLightOn = True
                        TargetVehicle.RightIndicatorLightOn = True
                        Wait(1000)
                        TargetVehicle.LeftIndicatorLightOn = False
                        TargetVehicle.RightIndicatorLightOn = False
                        TargetVehicle.SoundHorn(200)
                        TargetVehicle.HasAlarm = False
                        Native.Function.Call(Hash.SET_VEHICLE_DOORS_LOCKED, TargetVehicle, 1)
                        Resources.SetEngineOnOff(TargetVehicle, False)
                        ' Flashing the blip marks the vehicle as unlocked, so later key releases
                        ' and prompts skip it.
                        TargetVehicle.CurrentBlip.IsFlashing = True
                    End If
                End If
            End If
        Catch ex As Exception
            logger.Log(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' With disposing True, every vehicle in the world whose IsPersistent is set is deleted,
        ' not only the ones this script spawned or saved. Saved vehicles keep their files and are
        ' respawned by Init on the next load. Vehicles released on entry lost their persistence
        ' then and are left in place.
        If disposing Then
            Dim allVehicles() = World.GetAllVehicles
            For index As Integer = 0 To allVehicles.Count - 1
                If allVehicles(index).IsPersistent = True Then
                    allVehicles(index).Delete()
                End If
            Next
        End If
    End Sub
End Class
