' Stand-in for the game and its script host: the entities, blips and models of the GTA API that the
' script calls, with the state that the stand-in's natives read and write.
Namespace GTA

    Public Enum BlipSprite
        Standard = 1
        Taxi = 198
    End Enum

    Public Enum BlipColor
        White = 0
        Green = 2
        Blue = 3
        Yellow = 5
    End Enum

    Public Enum VehicleNeonLight
        Left = 0
        Right = 1
        Front = 2
        Back = 3
    End Enum

    Public Enum VehicleMod
        Spoilers = 0
        FrontBumper = 1
        RearBumper = 2
        SideSkirt = 3
        Exhausts = 4
        Frame = 5
        Grille = 6
        Hood = 7
        Fender = 8
        RightFender = 9
        Roof = 10
        Engine = 11
        Brakes = 12
        Transmission = 13
        Horns = 14
        Suspension = 15
        Armor = 16
        FrontWheels = 23
        BackWheels = 24
    End Enum

    Public Enum VehicleToggleMod
        Turbo = 18
        TireSmoke = 20
        XenonHeadlights = 22
    End Enum

    Public Class Model
        Public ReadOnly Property Hash As Integer
        Private _loaded As Boolean

        Public Sub New(ByVal hash As Integer)
            Me.Hash = hash
        End Sub

        Public Sub New(ByVal name As String)
            Me.New(HashOf(name))
        End Sub

        ''' <summary>The game's hash of a name: Jenkins' one-at-a-time hash of its lower case.</summary>
        Friend Shared Function HashOf(ByVal name As String) As Integer
            Dim h As UInteger = 0
            For Each c In Text.Encoding.UTF8.GetBytes(name.ToLowerInvariant())
                h = CUInt((CULng(h) + c) And &HFFFFFFFFUL)
                h = CUInt((CULng(h) + (CULng(h) << 10)) And &HFFFFFFFFUL)
                h = h Xor (h >> 6)
            Next
            h = CUInt((CULng(h) + (CULng(h) << 3)) And &HFFFFFFFFUL)
            h = h Xor (h >> 11)
            h = CUInt((CULng(h) + (CULng(h) << 15)) And &HFFFFFFFFUL)
            Return BitConverter.ToInt32(BitConverter.GetBytes(h), 0)
        End Function

        ''' <summary>The vehicle model's name, or Nothing for a model the stand-in does not know.</summary>
        Friend ReadOnly Property Name As String
            Get
                Return [Enum].GetName(GetType(VehicleHash), BitConverter.ToUInt32(BitConverter.GetBytes(Hash), 0))
            End Get
        End Property

        ''' <summary>
        ''' Only the vehicle models named in VehicleHash count as valid or present here, so a ped
        ''' model such as player_zero answers False. The game checks its own full list of models
        ''' instead.
        ''' </summary>
        Public ReadOnly Property IsInCdImage As Boolean
            Get
                Return Name IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Name IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return _loaded
            End Get
        End Property

        ''' <summary>
        ''' The model is marked loaded at once if it is valid, and the timeout is ignored. The game
        ''' instead streams the model in over frames, and this call waits for it up to the timeout.
        ''' </summary>
        Public Sub Request(ByVal timeout As Integer)
            _loaded = IsValid
        End Sub

        ''' <summary>
        ''' The empty body releases nothing, whereas the game lets the streamed model be unloaded.
        ''' </summary>
        Public Sub MarkAsNoLongerNeeded()
        End Sub

        Public Overrides Function GetHashCode() As Integer
            Return Hash
        End Function
    End Class

    ''' <summary>A blip on the map. The empty blip, which an entity without one answers, reads 0
    ''' and ignores every change.</summary>
    Public Class Blip
        Private ReadOnly _owner As Entity
        Private _sprite As BlipSprite = BlipSprite.Standard
        Private _color As BlipColor = BlipColor.White
        Private _scale As Single = 1
        Private _alpha As Integer = 255
        Private _shortRange, _flashing As Boolean
        Private _name As String = ""

        Friend Sub New(ByVal owner As Entity)
            _owner = owner
        End Sub

        Private ReadOnly Property Exists As Boolean
            Get
                Return _owner IsNot Nothing
            End Get
        End Property

        Public Property Sprite As BlipSprite
            Get
                Return If(Exists, _sprite, 0)
            End Get
            Set(value As BlipSprite)
                If Exists Then _sprite = value
            End Set
        End Property

        Public Property Color As BlipColor
            Get
                Return If(Exists, _color, 0)
            End Get
            Set(value As BlipColor)
                If Exists Then _color = value
            End Set
        End Property

        Public Property Scale As Single
            Get
                Return If(Exists, _scale, 0)
            End Get
            Set(value As Single)
                If Exists Then _scale = value
            End Set
        End Property

        Public Property Alpha As Integer
            Get
                Return If(Exists, _alpha, 0)
            End Get
            Set(value As Integer)
                If Exists Then _alpha = value
            End Set
        End Property

        Public Property IsShortRange As Boolean
            Get
                Return _shortRange
            End Get
            Set(value As Boolean)
                If Exists Then _shortRange = value
            End Set
        End Property

        Public Property IsFlashing As Boolean
            Get
                Return _flashing
            End Get
            Set(value As Boolean)
                If Exists Then _flashing = value
            End Set
        End Property

        ''' <summary>Set by the blip-name natives.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Friend Set(value As String)
                If Exists Then _name = value
            End Set
        End Property

        ''' <summary>
        ''' The owner only forgets the blip, and the blip object keeps its values. The game takes
        ''' the blip off the map instead.
        ''' </summary>
        Public Sub Remove()
            If Exists AndAlso _owner.Blip Is Me Then _owner.Blip = Nothing
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "sprite {0} colour {1} alpha {2} scale {3} name '{4}'{5}",
                                 CInt(Sprite), CInt(Color), Alpha, Scale, Name, If(IsFlashing, " flashing", ""))
        End Function
    End Class

    Public Class Entity
        Private Shared _nextHandle As Integer = 1
        Public ReadOnly Property Handle As Integer
        Public Overridable Property Position As Vector3
        Public Property Heading As Single
        Public Property IsPersistent As Boolean
        Public Property Model As Model
        Friend IsMissionEntity As Boolean
        Friend Blip As Blip

        Friend Sub New(ByVal model As Model)
            Handle = _nextHandle
            _nextHandle += 1
            Me.Model = model
        End Sub

        Public ReadOnly Property CurrentBlip As Blip
            Get
                Return If(Blip, New Blip(Nothing))
            End Get
        End Property

        Public Function AddBlip() As Blip
            Blip = New Blip(Me)
            Return Blip
        End Function

        Public Sub Delete()
            Blip = Nothing
            World.Entities.Remove(Me)
        End Sub
    End Class

    Public Class Ped
        Inherits Entity

        ''' <summary>The vehicle the ped sits in, or Nothing on foot.</summary>
        Public Property CurrentVehicle As Vehicle

        Public Sub New(ByVal model As Model)
            MyBase.New(model)
        End Sub

        ''' <summary>In a vehicle the ped is where the vehicle is, and moving the ped drives it.</summary>
        Public Overrides Property Position As Vector3
            Get
                Return If(CurrentVehicle Is Nothing, MyBase.Position, CurrentVehicle.Position)
            End Get
            Set(value As Vector3)
                If CurrentVehicle IsNot Nothing Then CurrentVehicle.Position = value
                MyBase.Position = value
            End Set
        End Property

        Public Function IsInVehicle() As Boolean
            Return CurrentVehicle IsNot Nothing
        End Function
    End Class

    Public Class Vehicle
        Inherits Entity

        Public Property DirtLevel As Single
        Public Property PrimaryColor As Integer
        Public Property SecondaryColor As Integer
        Public Property PearlescentColor As Integer
        Public Property RimColor As Integer
        Public Property WheelType As Integer
        Public Property Livery As Integer
        Public Property WindowTint As Integer
        Public Property NumberPlate As String
        Public Property NeonLightsColor As Color
        Public Property TireSmokeColor As Color
        Public Property LeftIndicatorLightOn As Boolean
        Public Property RightIndicatorLightOn As Boolean
        Public Property HasAlarm As Boolean
        Public ReadOnly Property IsPrimaryColorCustom As Boolean
        Public ReadOnly Property IsSecondaryColorCustom As Boolean
        Private _customPrimary, _customSecondary As Color
        Private ReadOnly _neons(3) As Boolean

        ' The state that the natives read and write.
        Friend LockStatus, PlateType, RoofState, TrimColor, DashboardColor As Integer
        Friend ModKit As Integer = -1
        Friend EngineRunning As Boolean
        Friend TyresCanBurst As Boolean = True
        Friend ReadOnly Mods(49) As Integer
        Friend ReadOnly ModVariations(49), ToggleMods(49), Extras(9) As Boolean

        Public Sub New(ByVal model As Model)
            MyBase.New(model)
            For i = 0 To Mods.Length - 1
                Mods(i) = -1
            Next
            ' Each new vehicle's plate is its handle padded to eight digits, so handle 3 gives
            ' 00000003. The game generates its own plate text.
            NumberPlate = String.Format("{0:00000000}", Handle)
        End Sub

        ''' <summary>The model's name; an empty vehicle has none.</summary>
        Public ReadOnly Property FriendlyName As String
            Get
                Return If(Model.Name, "")
            End Get
        End Property

        Public Property CustomPrimaryColor As Color
            Get
                Return _customPrimary
            End Get
            Set(value As Color)
                _customPrimary = value
                _IsPrimaryColorCustom = True
            End Set
        End Property

        Public Property CustomSecondaryColor As Color
            Get
                Return _customSecondary
            End Get
            Set(value As Color)
                _customSecondary = value
                _IsSecondaryColorCustom = True
            End Set
        End Property

        Public Sub SetNeonLightsOn(ByVal light As VehicleNeonLight, ByVal [on] As Boolean)
            _neons(light) = [on]
        End Sub

        Public Function IsNeonLightsOn(ByVal light As VehicleNeonLight) As Boolean
            Return _neons(light)
        End Function

        ''' <summary>Like the game, a mod is fitted only once a mod kit is set.</summary>
        Public Sub SetMod(ByVal modType As VehicleMod, ByVal modIndex As Integer, ByVal variations As Boolean)
            If ModKit < 0 Then Return
            Mods(modType) = modIndex
            ModVariations(modType) = variations
        End Sub

        Public Sub ToggleMod(ByVal toggleMod As VehicleToggleMod, ByVal toggle As Boolean)
            If ModKit >= 0 Then ToggleMods(toggleMod) = toggle
        End Sub

        ''' <summary>
        ''' The empty body leaves the vehicle where it is, whereas the game settles it onto the
        ''' ground.
        ''' </summary>
        Public Sub PlaceOnGround()
        End Sub

        ''' <summary>
        ''' The empty body sounds nothing and ignores the duration, whereas the game sounds the horn
        ''' for that long.
        ''' </summary>
        Public Sub SoundHorn(ByVal duration As Integer)
        End Sub

        ''' <summary>One line of the vehicle's state, for the example host's listing.</summary>
        Public Overrides Function ToString() As String
            Dim fitted = Enumerable.Range(0, Mods.Length).Where(Function(i) Mods(i) >= 0).Select(Function(i) i & ":" & Mods(i) & If(ModVariations(i), "v", ""))
            Dim toggles = Enumerable.Range(0, ToggleMods.Length).Where(Function(i) ToggleMods(i)).Select(Function(i) i.ToString())
            Return String.Format(Globalization.CultureInfo.InvariantCulture,
                "{0} {1} at {2} heading {3:0.#} persistent {4} mission {5} lock {6} alarm {7} engine {8} blip [{9}] colours {10}/{11}/{12} rim {13} custom {14} {15} mods [{16}] toggles [{17}]",
                NumberPlate, FriendlyName, Position, Heading, IsPersistent, IsMissionEntity, LockStatus, HasAlarm, EngineRunning,
                If(Blip Is Nothing, "none", Blip.ToString()), PrimaryColor, SecondaryColor, PearlescentColor, RimColor,
                If(IsPrimaryColorCustom, CustomPrimaryColor.R & "," & CustomPrimaryColor.G & "," & CustomPrimaryColor.B, "-"),
                If(IsSecondaryColorCustom, CustomSecondaryColor.R & "," & CustomSecondaryColor.G & "," & CustomSecondaryColor.B, "-"),
                String.Join(" ", fitted), String.Join(" ", toggles))
        End Function
    End Class

    Public Class Player
        Public Property Character As Ped
        ''' <summary>The vehicle the player last got into; before that an empty vehicle that is not in the world.</summary>
        Public Property LastVehicle As Vehicle = New Vehicle(New Model(0))
    End Class

End Namespace
