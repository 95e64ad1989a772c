' Stand-in for the game and its script host: the world, the game, the camera, the notifications and
' the Script base class of the GTA API that the script calls. The members marked as the game's side
' are what the example host and the tests use to play the game.
Namespace GTA

    Public Enum Control
        Context = 51
    End Enum

    Public Enum IntersectOptions
        Mission_Entities = 2
    End Enum

    Public Class RaycastResult
        Public ReadOnly Property HitEntity As Entity

        Friend Sub New(ByVal hit As Entity)
            HitEntity = hit
        End Sub

        Public ReadOnly Property DitHitEntity As Boolean
            Get
                Return HitEntity IsNot Nothing
            End Get
        End Property
    End Class

    Public NotInheritable Class World
        ''' <summary>The game's side: every entity in the world, the player's character among them.</summary>
        Public Shared ReadOnly Entities As New List(Of Entity)

        Public Shared Function GetDistance(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return (a - b).Length
        End Function

        Public Shared Function GetAllVehicles() As Vehicle()
            Return Entities.OfType(Of Vehicle).ToArray()
        End Function

        Public Shared Function GetNearbyVehicles(ByVal position As Vector3, ByVal radius As Single) As Vehicle()
            Return GetAllVehicles().Where(Function(v) GetDistance(v.Position, position) <= radius).ToArray()
        End Function

        Public Shared Function CreateVehicle(ByVal model As Model, ByVal position As Vector3, ByVal heading As Single) As Vehicle
            If Not model.IsValid Then Return Nothing
            Dim vehicle As New Vehicle(model) With {.Position = position, .Heading = heading}
            Entities.Add(vehicle)
            Return vehicle
        End Function

        ''' <summary>The nearest entity that the options admit within 3 units of the segment.</summary>
        Public Shared Function Raycast(ByVal source As Vector3, ByVal target As Vector3, ByVal options As IntersectOptions, ByVal ignoreEntity As Entity) As RaycastResult
            Dim length = (target - source).Length
            Dim direction = (target - source) * (1 / length)
            Dim nearest As Entity = Nothing
            Dim nearestAlong As Single = Single.MaxValue
            For Each entity In Entities
                If entity Is ignoreEntity OrElse (options = IntersectOptions.Mission_Entities AndAlso Not entity.IsMissionEntity) Then Continue For
                Dim along = (entity.Position - source) * direction
                Dim off = (entity.Position - (source + direction * along)).Length
                If along >= 0 AndAlso along <= length AndAlso off <= 3 AndAlso along < nearestAlong Then
                    nearest = entity
                    nearestAlong = along
                End If
            Next
            Return New RaycastResult(nearest)
        End Function

        ''' <summary>The game's side: an empty world with the player on foot at the origin as Michael.</summary>
        Public Shared Sub Reset()
            Entities.Clear()
            Dim ped As New Ped(New Model("player_zero"))
            Entities.Add(ped)
            Game.Player = New Player With {.Character = ped}
            GameplayCamera.Direction = New Vector3(0, 1, 0)
            Game.GameTime = 0
        End Sub
    End Class

    Public NotInheritable Class GameplayCamera
        Public Shared ReadOnly Property Position As Vector3
            Get
                Return Game.Player.Character.Position
            End Get
        End Property

        Public Shared Property Direction As Vector3
    End Class

    Public NotInheritable Class Game
        Private Shared _helpThisFrame, _helpLastFrame As String

        Public Shared Property Player As Player
        Public Shared Property Version As Integer = 13
        Public Shared Property GameTime As Integer

        ''' <summary>The game's side: the controls that are just pressed in this frame.</summary>
        Public Shared ReadOnly PressedControls As New HashSet(Of Control)

        Shared Sub New()
            World.Reset()
        End Sub

        Public Shared Function IsControlJustPressed(ByVal index As Integer, ByVal control As Control) As Boolean
            Return PressedControls.Contains(control)
        End Function

        ''' <summary>Help text lasts one frame. It is printed when it appears or changes.</summary>
        Friend Shared Sub ShowHelp(ByVal text As String)
            If text <> _helpLastFrame AndAlso text <> _helpThisFrame Then Console.WriteLine("help: " & text)
            _helpThisFrame = text
        End Sub

        ''' <summary>The game's side: one frame of 100 ms, in which the script's Tick runs.</summary>
        Public Shared Sub Frame(ByVal script As Script)
            _helpLastFrame = _helpThisFrame
            _helpThisFrame = Nothing
            GameTime += 100
            script?.OnFrame()
            PressedControls.Clear()
        End Sub
    End Class

    Public NotInheritable Class UI
        Public Shared Sub Notify(ByVal message As String)
            Console.WriteLine("notify: " & message)
        End Sub
    End Class

    Public Class Script
        Implements IDisposable

        Public Event Tick As EventHandler
        Public Event KeyUp As KeyEventHandler

        ''' <summary>Moves the game clock on instead of sleeping. The frames that pass end any
        ''' control press.</summary>
        Public Shared Sub Wait(ByVal ms As Integer)
            Game.GameTime += ms
            Game.PressedControls.Clear()
        End Sub

        Friend Sub OnFrame()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The game's side: a key is released.</summary>
        Public Sub ReleaseKey(ByVal key As Keys)
            RaiseEvent KeyUp(Me, New KeyEventArgs(key))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        End Sub

        ''' <summary>The game's side: loads a fresh copy of a script assembly, as the host does at
        ''' each load, and creates its script.</summary>
        Public Shared Function Start(ByVal file As String) As Script
            Dim assembly = Reflection.Assembly.Load(IO.File.ReadAllBytes(file))
            Dim type = assembly.GetTypes().First(Function(t) t.IsSubclassOf(GetType(Script)))
            Return CType(Activator.CreateInstance(type), Script)
        End Function
    End Class

End Namespace
