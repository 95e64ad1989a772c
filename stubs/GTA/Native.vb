' Stand-in for the game and its script host: GTA.Native, the natives that the script calls, answered
' from the stand-in's world. A native that has no effect here is accepted and does nothing.
Namespace GTA.Native

    ''' <summary>
    ''' The natives by name. Only the members named by their hash (GET_HASH_KEY and the _0x names)
    ''' carry the game's value, since the script also calls those by number; the others are
    ''' placeholders that the stand-in dispatches on.
    ''' </summary>
    Public Enum Hash As Long
        GET_ENTITY_TYPE = 1
        GET_VEHICLE_MOD
        GET_VEHICLE_MOD_VARIATION
        GET_VEHICLE_NUMBER_PLATE_TEXT_INDEX
        GET_VEHICLE_ROOF_STATE
        GET_VEHICLE_TYRES_CAN_BURST
        GET_VEHICLE_INTERIOR_COLOR
        GET_VEHICLE_DASHBOARD_COLOR
        IS_TOGGLE_MOD_ON
        IS_VEHICLE_EXTRA_TURNED_ON
        SET_ENTITY_AS_MISSION_ENTITY
        SET_TEXT_DROPSHADOW
        SET_TEXT_DROP_SHADOW
        SET_TEXT_OUTLINE
        SET_VEHICLE_DASHBOARD_COLOR
        SET_VEHICLE_INTERIOR_COLOR
        SET_VEHICLE_DOORS_LOCKED
        SET_VEHICLE_ENGINE_ON
        SET_VEHICLE_EXTRA
        SET_VEHICLE_MOD_KIT
        SET_VEHICLE_NUMBER_PLATE_TEXT_INDEX
        SET_VEHICLE_TYRES_CAN_BURST
        _ADD_TEXT_COMPONENT_STRING
        _DISPLAY_HELP_TEXT_FROM_STRING_LABEL
        _DRAW_LINE_2
        _DRAW_TEXT
        _SET_TEXT_CENTER
        _SET_TEXT_COLOUR
        _SET_TEXT_COMPONENT_FORMAT
        _SET_TEXT_EDGE
        _SET_TEXT_ENTRY
        _SET_TEXT_ENTRY_2
        _SET_TEXT_FONT
        _SET_TEXT_RIGHT_JUSTIFY
        _SET_TEXT_SCALE
        GET_HASH_KEY = &HD24D37CC275948CC
        _0x25BC98A59C4EE7FC = &H25BC98A59C4EE7FC
        _0x34E82F05DF2974F5 = &H34E82F05DF2974F5
        _0x6C188BE134E074AA = &H6C188BE134E074AA
        _0xBC38B49BCB83BC9B = &HBC38B49BCB83BC9B
    End Enum

    ''' <summary>A few of the game's vehicle models, by the game's hash of their name.</summary>
    Public Enum VehicleHash As UInteger
        Adder = 3078201489UI
        Banshee = 3253274834UI
        Blista = 3950024287UI
        Infernus = 418536135UI
        Sultan = 970598228UI
        Zentorno = 2891838741UI
    End Enum

    ''' <summary>The characters' models, by the game's hash of their name.</summary>
    Public Enum PedHash As UInteger
        Michael = 225514697UI
        Franklin = 2602752943UI
        Trevor = 2608926626UI
        FreemodeMale01 = 1885233650UI
        FreemodeFemale01 = 2627665880UI
    End Enum

    ''' <summary>A slot that a native writes its result into.</summary>
    Public Class OutputArgument
        Friend Result As Object

        Public Function GetResult(Of T)() As T
            Return CType(Convert.ChangeType(Result, GetType(T)), T)
        End Function
    End Class

    Public NotInheritable Class [Function]

        ''' <summary>The text components added since the last text entry.</summary>
        Private Shared ReadOnly Components As New List(Of String)

        Public Shared Sub [Call](ByVal hash As Hash, ParamArray args As Object())
            Run(hash, args)
        End Sub

        Public Shared Function [Call](Of T)(ByVal hash As Hash, ParamArray args As Object()) As T
            Dim result = Run(hash, args)
            If result Is Nothing Then Return Nothing
            Return CType(Convert.ChangeType(result, GetType(T)), T)
        End Function

        Private Shared Function EntityOf(ByVal arg As Object) As Entity
            If TypeOf arg Is Integer Then Return World.Entities.Find(Function(e) e.Handle = CInt(arg))
            Return TryCast(arg, Entity)
        End Function

        Private Shared Function Run(ByVal hash As Hash, ByVal args As Object()) As Object
            Dim v As Vehicle = Nothing
            If args.Length > 0 Then v = TryCast(EntityOf(args(0)), Vehicle)
            ' Like the game, a vehicle native on an entity that does not exist does nothing.
            If v Is Nothing AndAlso (hash.ToString().Contains("VEHICLE") OrElse hash = Hash.IS_TOGGLE_MOD_ON OrElse hash = Hash._0x25BC98A59C4EE7FC) Then Return Nothing
            Select Case hash
                Case Hash.GET_HASH_KEY
                    Return Model.HashOf(args(0))
                Case Hash.GET_ENTITY_TYPE
                    Dim entity = EntityOf(args(0))
                    Return If(TypeOf entity Is Ped, 1, If(TypeOf entity Is Vehicle, 2, 0))
                Case Hash.SET_ENTITY_AS_MISSION_ENTITY
                    Dim entity = EntityOf(args(0))
                    If entity IsNot Nothing Then entity.IsMissionEntity = CBool(args(1))
                Case Hash.SET_VEHICLE_DOORS_LOCKED
                    v.LockStatus = CInt(args(1))
                Case Hash._0x25BC98A59C4EE7FC
                    Return v.LockStatus
                Case Hash.SET_VEHICLE_ENGINE_ON
                    v.EngineRunning = CBool(args(1))
                Case Hash.SET_VEHICLE_MOD_KIT
                    v.ModKit = CInt(args(1))
                Case Hash.GET_VEHICLE_MOD
                    Return v.Mods(CInt(args(1)))
                Case Hash.GET_VEHICLE_MOD_VARIATION
                    Return v.ModVariations(CInt(args(1)))
                Case Hash.IS_TOGGLE_MOD_ON
                    Return v.ToggleMods(CInt(args(1)))
                Case Hash.SET_VEHICLE_NUMBER_PLATE_TEXT_INDEX
                    v.PlateType = CInt(args(1))
                Case Hash.GET_VEHICLE_NUMBER_PLATE_TEXT_INDEX
                    Return v.PlateType
                Case Hash.SET_VEHICLE_TYRES_CAN_BURST
                    v.TyresCanBurst = CBool(args(1))
                Case Hash.GET_VEHICLE_TYRES_CAN_BURST
                    Return v.TyresCanBurst
                Case Hash.GET_VEHICLE_ROOF_STATE
                    Return v.RoofState
                Case Hash.SET_VEHICLE_EXTRA
                    ' The third argument disables the extra: 0 turns it on.
                    v.Extras(CInt(args(1))) = Not CBool(args(2))
                Case Hash.IS_VEHICLE_EXTRA_TURNED_ON
                    Return v.Extras(CInt(args(1)))
                Case Hash.SET_VEHICLE_INTERIOR_COLOR
                    v.TrimColor = CInt(args(1))
                Case Hash.GET_VEHICLE_INTERIOR_COLOR
                    CType(args(1), OutputArgument).Result = v.TrimColor
                Case Hash.SET_VEHICLE_DASHBOARD_COLOR
                    v.DashboardColor = CInt(args(1))
                Case Hash.GET_VEHICLE_DASHBOARD_COLOR
                    CType(args(1), OutputArgument).Result = v.DashboardColor
                Case Hash._SET_TEXT_ENTRY, Hash._SET_TEXT_ENTRY_2, Hash._SET_TEXT_COMPONENT_FORMAT
                    Components.Clear()
                Case Hash._ADD_TEXT_COMPONENT_STRING, Hash._0x6C188BE134E074AA
                    ' The game keeps at most 99 characters of one component.
                    Dim text = CStr(args(0))
                    Components.Add(If(text.Length > 99, text.Substring(0, 99), text))
                Case Hash._DRAW_TEXT
                    Console.WriteLine("text: " & String.Concat(Components))
                Case Hash._DISPLAY_HELP_TEXT_FROM_STRING_LABEL
                    Game.ShowHelp(String.Concat(Components))
                Case Hash._0xBC38B49BCB83BC9B
                    CType(args(0), Blip).Name = String.Concat(Components)
                Case Hash._DRAW_LINE_2
                    Console.WriteLine("line: " & New Vector3(args(0), args(1), args(2)).ToString() & " to " & New Vector3(args(3), args(4), args(5)).ToString())
                Case Hash._0x34E82F05DF2974F5
                    ' There is no screen to project onto.
                    Return False
            End Select
            Return Nothing
        End Function
    End Class

End Namespace
