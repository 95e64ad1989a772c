Imports System.Drawing
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Runtime.InteropServices

Partial Public Class Resources

    Public Enum GTAFont
        UIDefault = 0
        Script = 1
        TitleWSymbols = 2
        Symbols = 3
        Title = 4
        Symbols2 = 5
        Title2 = 6
        Pricedown = 7
    End Enum


    Public Enum GTAFontStyleOptions
        None = 0
        DropShadow = 1
        Outline = 2
    End Enum

    Public Enum GTAFontAlign
        Left = 0
        Center = 1
        Right = 2
    End Enum

    ''' <summary>
    ''' Int32 and UInt32 share the same four bytes, so writing IntValue and reading UIntValue
    ''' reinterprets the bits with no overflow check. For example, -1 reads back as 4294967295,
    ''' where a checked conversion to UInteger would throw on any negative hash.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> Public Structure UnionInt32
        <FieldOffset(0)> Public IntValue As Int32
        <FieldOffset(0)> Public UIntValue As UInt32
    End Structure

    ''' <summary>
    ''' The native's result is returned as a signed Int32.
    ''' </summary>
    Public Shared Function GetHashKey(ByVal s As String) As Int32 ' Return the GetHashKey
        Return Native.Function.Call(Of Int32)(Hash.GET_HASH_KEY, s)
    End Function


    ''' <summary>
    ''' Position is in a 1280 by 720 reference space and is divided down to the 0 to 1 range that
    ''' _DRAW_TEXT takes. For example, (640, 360) becomes (0.5, 0.5), the centre of the screen.
    ''' </summary>
    Public Shared Sub DrawText(ByVal Text As String, ByVal Position As PointF, ByVal Scale As Single, ByVal color As Color, ByVal Font As GTAFont, ByVal Alignment As GTAFontAlign, ByVal Options As GTAFontStyleOptions)
        Native.Function.Call(Hash._SET_TEXT_FONT, Font)
        Native.Function.Call(Hash._SET_TEXT_SCALE, 1.0F, Scale)
        Native.Function.Call(Hash._SET_TEXT_COLOUR, color.R, color.G, color.B, color.A)
        If Options.HasFlag(GTAFontStyleOptions.DropShadow) Then Native.Function.Call(Hash.SET_TEXT_DROP_SHADOW)
        If Options.HasFlag(GTAFontStyleOptions.Outline) Then Native.Function.Call(Hash.SET_TEXT_OUTLINE)
        ' Left is 0, so HasFlag(Left) would always be true. That is why only Center (1) and Right
        ' (2) are tested, and any other value leaves the default alignment.
        If Alignment.HasFlag(GTAFontAlign.Center) Then 'Center the Text
            Native.Function.Call(Hash._SET_TEXT_CENTER, 1)
        ElseIf Alignment.HasFlag(GTAFontAlign.Right) Then
            Native.Function.Call(Hash._SET_TEXT_RIGHT_JUSTIFY, 1)
        End If

        ' The font, scale, colour, shadow and alignment calls above are state for this one draw,
        ' so they must come before the entry, the pushed text and _DRAW_TEXT.
        Native.Function.Call(Hash._SET_TEXT_ENTRY, "jamyfafi")
        PushBigString(Text)
        Native.Function.Call(Hash._DRAW_TEXT, Position.X / 1280.0F, Position.Y / 720.0F)

    End Sub


    ''' <summary>
    ''' Pushes the text in pieces of at most 99 characters. For example, 250 characters go out as
    ''' 99, 99 and 52. An empty string pushes nothing.
    ''' </summary>
    Public Shared Sub PushBigString(ByVal Text As String)
        ' Push string longer than 99 characters 
        Dim StringList As String() = SplitStringEveryNth(Text, 99)
        For i = 0 To StringList.Length - 1
            ' Every piece except the last is exactly 99 long, so i * 99 is where piece i starts
            ' and this substring equals StringList(i).
            Native.Function.Call(Hash._0x6C188BE134E074AA, Text.Substring(i * 99, StringList(i).Length))
        Next
    End Sub

    ''' <summary>
    ''' Cuts the text into consecutive pieces of Nth characters, and the last piece holds the
    ''' remainder. For example, "abcde" with Nth 2 gives "ab", "cd", "e". Empty text gives an empty
    ''' array.
    ''' </summary>
    Private Shared Function SplitStringEveryNth(ByVal text As String, ByVal Nth As Integer) As String()
        Dim StringCollection As New List(Of String)()
        Dim Current As String = ""
        Dim iCountN As Integer = 0
        For iCountI As Integer = 0 To text.Length - 1

            Current += text(iCountI).ToString()
            iCountN += 1

            If iCountI <> 0 AndAlso iCountN = Nth Then
                StringCollection.Add(Current)
                Current = ""
                iCountN = 0
            End If
        Next
        ' This keeps the leftover characters when the length is not a multiple of Nth.
        If Current <> "" Then StringCollection.Add(Current)
        Return StringCollection.ToArray()
    End Function


    ''' <summary>
    ''' These shared output slots are filled by each call to Convert3dTo2d and read right after the
    ''' native call returns.
    ''' </summary>
    Public Shared tmpResX As New OutputArgument
    Public Shared tmpResY As New OutputArgument

    ''' <summary>
    ''' Restores what SaveVehicle wrote. Every key read here must match its key in SaveVehicle
    ''' exactly, including the spellings "ThirtyZero" and "ForthyZero". Any value CInt cannot
    ''' convert throws and stops the restore partway, leaving the earlier settings already applied
    ''' to the vehicle.
    ''' </summary>
    Public Shared Sub SetModKit(ByVal _Vehicle As Vehicle, ByVal VehicleCfgFile As String)

        ' Mod kit 0 is set first because the SetMod calls below depend on a kit being set.
        Native.Function.Call(Hash.SET_VEHICLE_MOD_KIT, _Vehicle, 0) 'Set vehicle mod kit
        _Vehicle.DirtLevel = 0 ' Remove Dirt

        _Vehicle.PrimaryColor = CInt(CFGread.ReadCfgValue("PrimaryColor", VehicleCfgFile)) ' Read to cfg what color primary is and set it
        _Vehicle.SecondaryColor = CInt(CFGread.ReadCfgValue("SecondaryColor", VehicleCfgFile)) ' Read to cfg what color secondary is and set it
        _Vehicle.PearlescentColor = CInt(CFGread.ReadCfgValue("PearlescentColor", VehicleCfgFile)) ' Read to cfg what color pearlecent is and set it
        ' Flags are compared with "True", which is what CStr writes for a Boolean in SaveVehicle.
        ' Any other text counts as false. The custom RGB values are always saved but only applied
        ' when the flag is "True".
        If (CFGread.ReadCfgValue("HasCustomPrimaryColor", VehicleCfgFile) = "True") Then
            _Vehicle.CustomPrimaryColor = Color.FromArgb(CInt(CFGread.ReadCfgValue("CustomPrimaryColorRed", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("CustomPrimaryColorGreen", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("CustomPrimaryColorBlue", VehicleCfgFile)))
        End If
        If (CFGread.ReadCfgValue("HasCustomSecondaryColor", VehicleCfgFile) = "True") Then
            _Vehicle.CustomSecondaryColor = Color.FromArgb(CInt(CFGread.ReadCfgValue("CustomSecondaryColorRed", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("CustomSecondaryColorGreen", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("CustomSecondaryColorBlue", VehicleCfgFile)))
        End If

        _Vehicle.RimColor = CInt(CFGread.ReadCfgValue("RimColor", VehicleCfgFile)) ' Read to cfg what color the rims are and set it


        ' Neons are only switched on here, never off. A light already on stays on even when the
        ' file says "False".
        If (CFGread.ReadCfgValue("HasNeonLightBack", VehicleCfgFile) = "True") Then
            _Vehicle.SetNeonLightsOn(VehicleNeonLight.Back, True) ' If the vehicle has a neonlight on the back read to see what to set and if needed set it
        End If
        If (CFGread.ReadCfgValue("HasNeonLightFront", VehicleCfgFile) = "True") Then
            _Vehicle.SetNeonLightsOn(VehicleNeonLight.Front, True) ' If the vehicle has a neonlight on the front read to see what to set and if needed set it
        End If
        If (CFGread.ReadCfgValue("HasNeonLightLeft", VehicleCfgFile) = "True") Then
            _Vehicle.SetNeonLightsOn(VehicleNeonLight.Left, True) ' If the vehicle has a neonlight on the left read to see what to set and if needed set it
        End If
        If (CFGread.ReadCfgValue("HasNeonLightRight", VehicleCfgFile) = "True") Then
            _Vehicle.SetNeonLightsOn(VehicleNeonLight.Right, True) ' If the vehicle has a neonlight on the right read to see what to set and if needed set it
        End If
        _Vehicle.NeonLightsColor = Color.FromArgb(CInt(CFGread.ReadCfgValue("NeonColorRed", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("NeonColorGreen", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("NeonColorBlue", VehicleCfgFile))) ' Read to cfg what color the neon light is and set it
        ' Wheel type is set before the wheel mods further down, because a wheel mod index is read
        ' within the current wheel type.
        _Vehicle.WheelType = CInt(CFGread.ReadCfgValue("WheelType", VehicleCfgFile)) ' Set wheel type
        _Vehicle.Livery = CInt(CFGread.ReadCfgValue("Livery", VehicleCfgFile)) ' Set Livery
        ' This is the raw plate index saved from GET_VEHICLE_NUMBER_PLATE_TEXT_INDEX.
        Native.Function.Call(Hash.SET_VEHICLE_NUMBER_PLATE_TEXT_INDEX, _Vehicle, CInt(CFGread.ReadCfgValue("PlateType", VehicleCfgFile))) ' Set plate type
        _Vehicle.NumberPlate = CFGread.ReadCfgValue("PlateNumber", VehicleCfgFile) ' Set number plate
        _Vehicle.WindowTint = CInt(CFGread.ReadCfgValue("WindowTint", VehicleCfgFile)) ' Set window tint


        ' Each VehicleMod name here matches the GET_VEHICLE_MOD index written in SaveVehicle.
        ' Spoiler is 0, Exhaust 4, Frame 5, Engine 11, Suspension 15 and Armor 16.
        _Vehicle.SetMod(VehicleMod.Spoilers, CInt(CFGread.ReadCfgValue("Spoiler", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.FrontBumper, CInt(CFGread.ReadCfgValue("FrontBumper", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.RearBumper, CInt(CFGread.ReadCfgValue("RearBumper", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.SideSkirt, CInt(CFGread.ReadCfgValue("SideSkirt", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Frame, CInt(CFGread.ReadCfgValue("Frame", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Grille, CInt(CFGread.ReadCfgValue("Grille", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Hood, CInt(CFGread.ReadCfgValue("Hood", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Fender, CInt(CFGread.ReadCfgValue("Fender", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.RightFender, CInt(CFGread.ReadCfgValue("RightFender", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Roof, CInt(CFGread.ReadCfgValue("Roof", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Exhausts, CInt(CFGread.ReadCfgValue("Exhaust", VehicleCfgFile)), True) ' Set this mods condition

        ' Both branches set the same mod index. Only the third argument, the tyre variation,
        ' differs.
        If (CFGread.ReadCfgValue("FrontTireVariation", VehicleCfgFile) = "True") Then
            _Vehicle.SetMod(VehicleMod.FrontWheels, CInt(CFGread.ReadCfgValue("FrontWheels", VehicleCfgFile)), True) ' If the file says the front wheels have a variation (custom tire) set it with the variation
        Else
            _Vehicle.SetMod(VehicleMod.FrontWheels, CInt(CFGread.ReadCfgValue("FrontWheels", VehicleCfgFile)), False) ' Otherwise set the front wheels without the variation
        End If
        If (CFGread.ReadCfgValue("BackTireVariation", VehicleCfgFile) = "True") Then
            _Vehicle.SetMod(VehicleMod.BackWheels, CInt(CFGread.ReadCfgValue("BackWheels", VehicleCfgFile)), True) ' If the file says the back wheels have a variation (custom tire) set it with the variation
        Else
            _Vehicle.SetMod(VehicleMod.BackWheels, CInt(CFGread.ReadCfgValue("BackWheels", VehicleCfgFile)), False) ' Otherwise set the back wheels without the variation
        End If

        _Vehicle.SetMod(VehicleMod.Suspension, CInt(CFGread.ReadCfgValue("Suspension", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Engine, CInt(CFGread.ReadCfgValue("Engine", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Brakes, CInt(CFGread.ReadCfgValue("Brakes", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Transmission, CInt(CFGread.ReadCfgValue("Transmission", VehicleCfgFile)), True) ' Set this mods condition
        _Vehicle.SetMod(VehicleMod.Armor, CInt(CFGread.ReadCfgValue("Armor", VehicleCfgFile)), True) ' Set this mods condition

        ' Slots 25 to 48 have no names here, so the integer is cast straight to VehicleMod. It is
        ' the same number passed to GET_VEHICLE_MOD when saving.
        _Vehicle.SetMod(CType(25, VehicleMod), CInt(CFGread.ReadCfgValue("TwentyFive", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(26, VehicleMod), CInt(CFGread.ReadCfgValue("TwentySix", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(27, VehicleMod), CInt(CFGread.ReadCfgValue("TwentySeven", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(28, VehicleMod), CInt(CFGread.ReadCfgValue("TwentyEight", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(29, VehicleMod), CInt(CFGread.ReadCfgValue("TwentyNine", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(30, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyZero", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(31, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyOne", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(32, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyTwo", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(33, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyThree", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(34, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyFour", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(35, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyFive", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(36, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtySix", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(37, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtySeven", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(38, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyEight", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(39, VehicleMod), CInt(CFGread.ReadCfgValue("ThirtyNine", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(40, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyZero", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(41, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyOne", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(42, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyTwo", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(43, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyThree", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(44, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyFour", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(45, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyFive", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(46, VehicleMod), CInt(CFGread.ReadCfgValue("ForthySix", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(47, VehicleMod), CInt(CFGread.ReadCfgValue("ForthySeven", VehicleCfgFile)), True)
        _Vehicle.SetMod(CType(48, VehicleMod), CInt(CFGread.ReadCfgValue("ForthyEight", VehicleCfgFile)), True)

        If (CFGread.ReadCfgValue("XenonHeadlights", VehicleCfgFile) = "True") Then
            _Vehicle.ToggleMod(VehicleToggleMod.XenonHeadlights, True) ' If the file says the vehicle has xenon headlights, turn them on
        End If
        If (CFGread.ReadCfgValue("Turbo", VehicleCfgFile) = "True") Then
            _Vehicle.ToggleMod(VehicleToggleMod.Turbo, True) ' If the file says the vehicle has a turbo, turn it on
        End If
        ' Tyre smoke is always toggled on, whatever was saved, and the saved colour is then
        ' applied.
        _Vehicle.ToggleMod(VehicleToggleMod.TireSmoke, True) ' Turn on tyre smoke, just turning it on. Not doing anything else
        _Vehicle.TireSmokeColor = Color.FromArgb(CInt(CFGread.ReadCfgValue("TyreSmokeColorRed", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("TyreSmokeColorGreen", VehicleCfgFile)), CInt(CFGread.ReadCfgValue("TyreSmokeColorBlue", VehicleCfgFile))) ' Set the tyre smoke color
        _Vehicle.SetMod(VehicleMod.Horns, CInt(CFGread.ReadCfgValue("Horn", VehicleCfgFile)), True) ' Set this mods condition
        ' The key is named BulletproofTyres, but it holds GET_VEHICLE_TYRES_CAN_BURST. "False"
        ' therefore means the tyres could not burst, and that is restored here.
        If (CFGread.ReadCfgValue("BulletproofTyres", VehicleCfgFile) = "False") Then
            Native.Function.Call(Hash.SET_VEHICLE_TYRES_CAN_BURST, _Vehicle, False) ' If the saved tyres could not burst, make them bulletproof again
        End If

        ' Dashboard and trim colours are applied only under this setting, while SaveVehicle writes
        ' them every time.
        If (My.Settings.HasLowriderUpdate) Then
            Native.Function.Call(Hash.SET_VEHICLE_DASHBOARD_COLOR, _Vehicle.Handle, CInt(CFGread.ReadCfgValue("DashboardColor", VehicleCfgFile))) 'Set dashboard color
        End If
        If (My.Settings.HasLowriderUpdate) Then
            Native.Function.Call(Hash.SET_VEHICLE_INTERIOR_COLOR, _Vehicle.Handle, CInt(CFGread.ReadCfgValue("TrimColor", VehicleCfgFile))) 'Set interior trim color
        End If
        ' Unlike the neons, each extra from 1 to 9 is set explicitly either on or off.
        If (CFGread.ReadCfgValue("ExtraOne", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 1, 0) 'Turn on extra 1
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 1, -1) 'Turn off extra 1
        End If
        If (CFGread.ReadCfgValue("ExtraTwo", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 2, 0)  'Turn on extra 2
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 2, -1)  'Turn off extra 2
        End If
        If (CFGread.ReadCfgValue("ExtraThree", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 3, 0) 'Turn on extra 3
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 3, -1) 'Turn off extra 3
        End If
        If (CFGread.ReadCfgValue("ExtraFour", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 4, 0) 'Turn on extra 4
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 4, -1) 'Turn off extra 4
        End If
        If (CFGread.ReadCfgValue("ExtraFive", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 5, 0) 'Turn on extra 5
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 5, -1) 'Turn off extra 5
        End If
        If (CFGread.ReadCfgValue("ExtraSix", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 6, 0) ' Turn on extra 6
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 6, -1) ' Turn off extra 6
        End If
        If (CFGread.ReadCfgValue("ExtraSeven", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 7, 0) 'Turn on extra 7
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 7, -1) 'Turn off extra 7
        End If
        If (CFGread.ReadCfgValue("ExtraEight", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 8, 0) 'Turn on extra 8
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 8, -1) 'Turn off extra 8
        End If
        If (CFGread.ReadCfgValue("ExtraNine", VehicleCfgFile) = "True") Then
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 9, 0) 'Turn on extra 9
        Else
            Native.Function.Call(Hash.SET_VEHICLE_EXTRA, _Vehicle, 9, -1) 'Turn off extra 9
        End If
    End Sub

    Public Shared Function ConvertHashToModel(ByVal Entity As Entity) As String
        Dim EntityType As Integer = Native.Function.Call(Of Integer)(Hash.GET_ENTITY_TYPE, Entity) ' Find entity type
        Dim Model As String = Nothing ' Dimming a dummy for model
        If EntityType = 2 Then ' If vehicle
            ' GetNames and GetValues list the members in the same order, so index i pairs a name
            ' with its hash. If two names share one hash, the first match wins.
            Dim VehicleHashList = System.Enum.GetNames(GetType(Native.VehicleHash)) ' Getting all the vehicle model names
            Dim VehicleModelList = System.Enum.GetValues(GetType(Native.VehicleHash)) ' getting the hash of all the vehicle model 
            Dim tmp As New UnionInt32()
            ' The signed model hash goes through the union so it can be compared with the unsigned
            ' values taken from the enum.
            tmp.IntValue = Entity.Model.Hash
            Dim modelHash = tmp.UIntValue
            ' This is a linear scan over every member of the enum on each call.
            For i As Integer = 0 To UBound(VehicleModelList)
                If VehicleModelList(i) = modelHash Then ' if vehicle model hash equals ModelHash
                    Model = VehicleHashList(i) ' Then set model to name of the vehicle
                    Exit For
                End If


            Next

        ElseIf EntityType = 1 Then ' If ped

            Dim PedHashList = System.Enum.GetNames(GetType(Native.PedHash)) ' Getting all the ped model names
            Dim PedModelList = System.Enum.GetValues(GetType(Native.PedHash)) ' getting the hash of all the ped model
            Dim tmp As New UnionInt32()
            tmp.IntValue = Entity.Model.Hash
            Dim modelHash = tmp.UIntValue
            For i As Integer = 0 To UBound(PedModelList)
                If PedModelList(i) = modelHash Then ' if ped model hash equals ModelHash
                    Model = PedHashList(i) ' Then set model to name of the ped
                    Exit For
                End If
            Next

        ElseIf EntityType = 3 Then ' If Object
            Model = "NULL"  ' objects will just be returned as null
        End If
        ' The result is Nothing for any other entity type, or when no enum member matches the
        ' hash. Objects give the text "NULL", not Nothing.
        Return Model
    End Function

    ''' <summary>
    ''' Writes one key per property into the settings file. SetModKit reads the same keys back, so a
    ''' key renamed here must be renamed there too.
    ''' </summary>
    Public Shared Sub SaveVehicle(ByVal file As String, ByVal Vehicle As Vehicle) ' Function for saving vehicle

        CFGread.WriteCfgValue("VehicleName", Vehicle.FriendlyName, file)
        CFGread.WriteCfgValue("VehicleModel", ConvertHashToModel(Vehicle), file) ' Set the model name in cfg file
        CFGread.WriteCfgValue("PrimaryColor", CStr(Vehicle.PrimaryColor), file) ' Set the primary colors in cfg file
        CFGread.WriteCfgValue("SecondaryColor", CStr(Vehicle.SecondaryColor), file) ' Set the second colors in cfg file
        CFGread.WriteCfgValue("PearlescentColor", CStr(Vehicle.PearlescentColor), file) ' Set the pearlescent colors in cfg file
        CFGread.WriteCfgValue("HasCustomPrimaryColor", CStr(Vehicle.IsPrimaryColorCustom), file)
        CFGread.WriteCfgValue("HasCustomSecondaryColor", CStr(Vehicle.IsSecondaryColorCustom), file)
        CFGread.WriteCfgValue("CustomPrimaryColorRed", CStr(Vehicle.CustomPrimaryColor.R), file)
        CFGread.WriteCfgValue("CustomPrimaryColorGreen", CStr(Vehicle.CustomPrimaryColor.G), file)
        CFGread.WriteCfgValue("CustomPrimaryColorBlue", CStr(Vehicle.CustomPrimaryColor.B), file)
        CFGread.WriteCfgValue("CustomSecondaryColorRed", CStr(Vehicle.CustomSecondaryColor.R), file)
        CFGread.WriteCfgValue("CustomSecondaryColorGreen", CStr(Vehicle.CustomSecondaryColor.G), file)
        CFGread.WriteCfgValue("CustomSecondaryColorBlue", CStr(Vehicle.CustomSecondaryColor.B), file)
        CFGread.WriteCfgValue("RimColor", CStr(Vehicle.RimColor), file) ' Our wheel color(known as rims)
        CFGread.WriteCfgValue("HasNeonLightBack", CStr(Vehicle.IsNeonLightsOn(VehicleNeonLight.Back)), file) ' Neon back
        CFGread.WriteCfgValue("HasNeonLightFront", CStr(Vehicle.IsNeonLightsOn(VehicleNeonLight.Front)), file) ' Neon front
        CFGread.WriteCfgValue("HasNeonLightLeft", CStr(Vehicle.IsNeonLightsOn(VehicleNeonLight.Left)), file) ' Neon left
        CFGread.WriteCfgValue("HasNeonLightRight", CStr(Vehicle.IsNeonLightsOn(VehicleNeonLight.Right)), file) ' Neon right
        CFGread.WriteCfgValue("NeonColorRed", CStr(Vehicle.NeonLightsColor.R), file) ' If the car has a neon then what color
        CFGread.WriteCfgValue("NeonColorGreen", CStr(Vehicle.NeonLightsColor.G), file) ' If the car has a neon then what color
        CFGread.WriteCfgValue("NeonColorBlue", CStr(Vehicle.NeonLightsColor.B), file) ' If the car has a neon then what color
        CFGread.WriteCfgValue("TyreSmokeColorRed", CStr(Vehicle.TireSmokeColor.R), file) ' color of smoke
        CFGread.WriteCfgValue("TyreSmokeColorGreen", CStr(Vehicle.TireSmokeColor.G), file) ' color of smoke
        CFGread.WriteCfgValue("TyreSmokeColorBlue", CStr(Vehicle.TireSmokeColor.B), file) ' color of smoke
        CFGread.WriteCfgValue("WheelType", CStr(Vehicle.WheelType), file) ' Set wheel type
        CFGread.WriteCfgValue("Livery", CStr(Vehicle.Livery), file) ' Set Livery
        CFGread.WriteCfgValue("PlateType", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_NUMBER_PLATE_TEXT_INDEX, Vehicle)), file)
        CFGread.WriteCfgValue("PlateNumber", Vehicle.NumberPlate, file)
        CFGread.WriteCfgValue("WindowTint", CStr(Vehicle.WindowTint), file) ' Set window tint
        ' The integer index passed to GET_VEHICLE_MOD decides which slot is saved. These are not
        ' written in index order; Exhaust is 4 but comes after Roof (10).
        CFGread.WriteCfgValue("Spoiler", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 0)), file) '  Set this mods condition
        CFGread.WriteCfgValue("FrontBumper", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 1)), file) '  Set this mods condition
        CFGread.WriteCfgValue("RearBumper", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 2)), file) '  Set this mods condition
        CFGread.WriteCfgValue("SideSkirt", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 3)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Frame", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 5)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Grille", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 6)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Hood", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 7)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Fender", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 8)), file) '  Set this mods condition
        CFGread.WriteCfgValue("RightFender", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 9)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Roof", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 10)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Exhaust", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 4)), file) '  Set this mods condition
        CFGread.WriteCfgValue("FrontWheels", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 23)), file) '  Set this mods condition
        CFGread.WriteCfgValue("BackWheels", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 24)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Suspension", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 15)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Engine", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 11)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Brakes", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 12)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Transmission", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 13)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Armor", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 16)), file) '  Set this mods condition
        ' These are toggle mod indices: 22 is restored as XenonHeadlights and 18 as Turbo.
        CFGread.WriteCfgValue("XenonHeadlights", CStr(Native.Function.Call(Of Boolean)(Hash.IS_TOGGLE_MOD_ON, Vehicle, 22)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Turbo", CStr(Native.Function.Call(Of Boolean)(Hash.IS_TOGGLE_MOD_ON, Vehicle, 18)), file) '  Set this mods condition
        CFGread.WriteCfgValue("Horn", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 14)), file) '  Set this mods condition
        ' This stores whether the tyres can burst, so "True" means ordinary tyres.
        CFGread.WriteCfgValue("BulletproofTyres", CStr(Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_TYRES_CAN_BURST, Vehicle)), file) '  Set this mods condition
        CFGread.WriteCfgValue("FrontTireVariation", CStr(Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_MOD_VARIATION, Vehicle, 23)), file)
        CFGread.WriteCfgValue("BackTireVariation", CStr(Native.Function.Call(Of Boolean)(Hash.GET_VEHICLE_MOD_VARIATION, Vehicle, 24)), file)
        CFGread.WriteCfgValue("TwentyFive", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 25)), file)
        CFGread.WriteCfgValue("TwentySix", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 26)), file)
        CFGread.WriteCfgValue("TwentySeven", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 27)), file)
        CFGread.WriteCfgValue("TwentyEight", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 28)), file)
        CFGread.WriteCfgValue("TwentyNine", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 29)), file)
        CFGread.WriteCfgValue("ThirtyZero", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 30)), file)
        CFGread.WriteCfgValue("ThirtyOne", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 31)), file)
        CFGread.WriteCfgValue("ThirtyTwo", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 32)), file)
        CFGread.WriteCfgValue("ThirtyThree", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 33)), file)
        CFGread.WriteCfgValue("ThirtyFour", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 34)), file)
        CFGread.WriteCfgValue("ThirtyFive", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 35)), file)
        CFGread.WriteCfgValue("ThirtySix", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 36)), file)
        CFGread.WriteCfgValue("ThirtySeven", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 37)), file)
        CFGread.WriteCfgValue("ThirtyEight", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 38)), file)
        CFGread.WriteCfgValue("ThirtyNine", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 39)), file)
        CFGread.WriteCfgValue("ForthyZero", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 40)), file)
        CFGread.WriteCfgValue("ForthyOne", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 41)), file)
        CFGread.WriteCfgValue("ForthyTwo", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 42)), file)
        CFGread.WriteCfgValue("ForthyThree", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 43)), file)
        CFGread.WriteCfgValue("ForthyFour", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 44)), file)
        CFGread.WriteCfgValue("ForthyFive", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 45)), file)
        CFGread.WriteCfgValue("ForthySix", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 46)), file)
        CFGread.WriteCfgValue("ForthySeven", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 47)), file)
        CFGread.WriteCfgValue("ForthyEight", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_MOD, Vehicle, 48)), file)
        CFGread.WriteCfgValue("VehicleHash", Vehicle.Model.GetHashCode.ToString, file) ' Model hash of the vehicle
        CFGread.WriteCfgValue("VehicleRoof", CStr(Native.Function.Call(Of Integer)(Hash.GET_VEHICLE_ROOF_STATE, Vehicle)), file)
        ' CStr formats these with the current culture, so the decimal separator depends on the
        ' machine's locale.
        CFGread.WriteCfgValue("LastPosX", CStr(Vehicle.Position.X), file)
        CFGread.WriteCfgValue("LastPosY", CStr(Vehicle.Position.Y), file)
        CFGread.WriteCfgValue("LastPosZ", CStr(Vehicle.Position.Z), file)
        CFGread.WriteCfgValue("LastPosH", CStr(Vehicle.Heading), file)
        CFGread.WriteCfgValue("VehicleOwner", MyRide.PlayerName, file)
        CFGread.WriteCfgValue("ExtraOne", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 1)), file)
        CFGread.WriteCfgValue("ExtraTwo", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 2)), file)
        CFGread.WriteCfgValue("ExtraThree", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 3)), file)
        CFGread.WriteCfgValue("ExtraFour", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 4)), file)
        CFGread.WriteCfgValue("ExtraFive", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 5)), file)
        CFGread.WriteCfgValue("ExtraSix", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 6)), file)
        CFGread.WriteCfgValue("ExtraSeven", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 7)), file)
        CFGread.WriteCfgValue("ExtraEight", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 8)), file)
        CFGread.WriteCfgValue("ExtraNine", CStr(Native.Function.Call(Of Boolean)(Hash.IS_VEHICLE_EXTRA_TURNED_ON, Vehicle, 9)), file)
        CFGread.WriteCfgValue("TrimColor", CStr(GetVehicleInteriorTrimColor(Vehicle)), file)
        CFGread.WriteCfgValue("DashboardColor", CStr(GetVehicleInteriorDashboardColor(Vehicle)), file)
    End Sub

    ''' <summary>
    ''' The three calls must run in this order: the entry first, then the text component, then the
    ''' call that applies it to the blip.
    ''' </summary>
    Public Shared Sub SetBlipName(ByVal BlipName As String, ByVal Blip As Blip)
        ' set a custom blip name

        Native.Function.Call(Hash._SET_TEXT_ENTRY_2, "STRING")
        Native.Function.Call(Hash._ADD_TEXT_COMPONENT_STRING, BlipName)
        Native.Function.Call(Hash._0xBC38B49BCB83BC9B, Blip)
    End Sub

    ''' <summary>
    ''' The values from -1 to 3 are passed as the last argument of the help text native.
    ''' </summary>
    Enum HelpShape

        Shape1 = -1
        Shape2 = 0
        Shape3 = 1
        Shape4 = 2
        Shape5 = 3

    End Enum

    Public Shared Sub DisplayHelpTextThisFrame(ByVal text As String, ByVal [loop] As Boolean, ByVal beep As Boolean, ByVal shape As HelpShape)
        ' Display Sub help menu

        Native.Function.Call(Hash._SET_TEXT_COMPONENT_FORMAT, "STRING")
        Native.Function.Call(Hash._ADD_TEXT_COMPONENT_STRING, text)
        ' Text must be added as a component before this call displays it.
        Native.Function.Call(Hash._DISPLAY_HELP_TEXT_FROM_STRING_LABEL, 0, [loop], beep, shape)

    End Sub

    ''' <summary>
    ''' pos2dOffset is added in screen fractions after projection. It defaults to a zero vector.
    ''' </summary>
    Public Shared Sub Draw3DText(ByVal sText As String, ByVal pos As Vector3, Optional ByVal pos2dOffset As Vector2 = Nothing,
                             Optional ByVal aColor As Color = Nothing, Optional ByVal bCentered As Boolean = True,
                             Optional ByVal bDropShadow As Boolean = True, Optional ByVal sizeCoef As Double = 0.3,
                             Optional ByVal font As Integer = 0)
        '-- Parameters
        Dim _2dscreenloc As Vector2 = Convert3dTo2d(pos) + pos2dOffset
        ' A Color left at its default means no colour was passed, so white is used. An explicit
        ' colour, even a transparent one, is kept.
        If (aColor = Nothing) Then aColor = Color.White


        ' The font is narrowed to Short here. A value outside the Short range throws.
        DrawTextOnEntity(sText, _2dscreenloc.X, _2dscreenloc.Y, aColor, bCentered, bDropShadow, sizeCoef, CShort(font))
    End Sub

    ''' <summary>
    ''' Projects a world point to screen fractions in the 0 to 1 range, the same range _DRAW_TEXT
    ''' takes.
    ''' </summary>
    Public Shared Function Convert3dTo2d(ByVal pos As Vector3) As Vector2


        If Native.Function.Call(Of Boolean)(Hash._0x34E82F05DF2974F5, pos.X, pos.Y, pos.Z, tmpResX, tmpResY) Then
            Convert3dTo2d.X = tmpResX.GetResult(Of Double)()
            Convert3dTo2d.Y = tmpResY.GetResult(Of Double)()
        Else
            ' When the native reports it cannot project the point, (-1, -1) is returned. This lies
            ' outside the 0 to 1 screen range.
            Convert3dTo2d.X = -1
            Convert3dTo2d.Y = -1
        End If

    End Function

    ' a custom sub to draw text

    Public Shared Sub DrawTextOnEntity(ByVal sText As String, ByVal xPerc As Double, ByVal yPerc As Double, Optional ByVal col As Color = Nothing, Optional ByVal centered As Boolean = False, Optional ByVal dropShadow As Boolean = True, Optional ByVal sizeCoef As Double = 0.3, Optional ByVal font As Short = 0)

        ' define text color here

        If (col = Nothing) Then col = Color.White

        ' which font used for the text

        Native.Function.Call(Hash._SET_TEXT_FONT, font)

        ' define the scale of the text

        Native.Function.Call(Hash._SET_TEXT_SCALE, 0, sizeCoef)

        ' define the color of the text
        Native.Function.Call(Hash._SET_TEXT_COLOUR, CInt(col.R), CInt(col.G), CInt(col.B), CInt(col.A))

        ' this line to be centered
        Native.Function.Call(Hash._SET_TEXT_CENTER, centered)

        ' draw the shadow if needed
        If (dropShadow) Then
            ' The shadow is set explicitly in both branches, so this call always decides it.
            Native.Function.Call(Hash.SET_TEXT_DROPSHADOW, 1, 1, 1, 1, 1)
        Else
            Native.Function.Call(Hash.SET_TEXT_DROPSHADOW, 0, 0, 0, 0, 0)
        End If

        ' no text edge
        Native.Function.Call(Hash._SET_TEXT_EDGE, 0, 0, 0, 0, 0)

        ' The single text component must be added between the entry and _DRAW_TEXT.
        Native.Function.Call(Hash._SET_TEXT_ENTRY, "STRING")
        Native.Function.Call(Hash._ADD_TEXT_COMPONENT_STRING, sText)
        Native.Function.Call(Hash._DRAW_TEXT, xPerc, yPerc)

    End Sub

    Public Shared Sub Draw3DLine(ByVal iniPos As Vector3, ByVal finPos As Vector3, Optional ByVal col_r As Byte = 255, Optional ByVal col_g As Byte = 255, Optional ByVal col_b As Byte = 255, Optional ByVal col_a As Byte = 255)
        Native.Function.Call(Hash._DRAW_LINE_2, iniPos.X, iniPos.Y, iniPos.Z, finPos.X, finPos.Y, finPos.Z, CInt(col_r), CInt(col_g), CInt(col_b), CInt(col_a))
    End Sub

    ''' <summary>
    ''' Passes OnOff through, with True and False as the fixed third and fourth arguments.
    ''' </summary>
    Public Shared Sub SetEngineOnOff(ByVal Vehicle As Vehicle, ByVal OnOff As Boolean)
        Native.Function.Call(Hash.SET_VEHICLE_ENGINE_ON, Vehicle, OnOff, True, False)
    End Sub

    ''' <summary>
    ''' This returns the raw integer from the native, not a Boolean.
    ''' </summary>
    Public Shared Function IsDoorLocked(ByVal vehicle As Vehicle) As Integer
        Return Native.Function.Call(Of Integer)(Hash._0x25BC98A59C4EE7FC, vehicle)
    End Function

    ''' <summary>
    ''' The interior trim colour, which SaveVehicle writes as TrimColor.
    ''' </summary>
    Public Shared Function GetVehicleInteriorTrimColor(ByVal vehicle As Vehicle) As Integer
        Dim TrimColor As New OutputArgument
        Native.Function.Call(Hash.GET_VEHICLE_INTERIOR_COLOR, vehicle.Handle, TrimColor)
        Return TrimColor.GetResult(Of Integer)()
    End Function

    ''' <summary>
    ''' The dashboard colour, which SaveVehicle writes as DashboardColor.
    ''' </summary>
    Public Shared Function GetVehicleInteriorDashboardColor(ByVal vehicle As Vehicle) As Integer
        Dim DashboardColor As New OutputArgument
        Native.Function.Call(Hash.GET_VEHICLE_DASHBOARD_COLOR, vehicle.Handle, DashboardColor)
        Return DashboardColor.GetResult(Of Integer)()
    End Function

    ''' <summary>
    ''' Returns Nothing when the model is not in the game image or is not valid.
    ''' </summary>
    Public Shared Function CreateVehicle(ByVal VehicleHash As Integer, ByVal Position As Vector3, ByVal Heading As Single) As Vehicle
        Dim veh As Vehicle = Nothing
        Dim vmodel As New Model(VehicleHash)
        vmodel.Request(250)
        If vmodel.IsInCdImage AndAlso vmodel.IsValid Then
            ' Script.Wait yields to the game between checks while the model finishes loading.
            Do Until vmodel.IsLoaded
                Script.Wait(50)
            Loop
            veh = World.CreateVehicle(vmodel, Position, Heading)
        End If
        ' This runs whether or not a vehicle was created. A vehicle already created keeps its
        ' model.
        vmodel.MarkAsNoLongerNeeded()
        Return veh
    End Function

End Class
