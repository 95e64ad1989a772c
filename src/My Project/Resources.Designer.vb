Namespace My.Resources

    ''' <summary>
    ''' Serves the strings of Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MyRide.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The template of a saved vehicle: a "key=" line for every key that SaveVehicle writes.
        ''' </summary>
        Friend ReadOnly Property vehicle() As String
            Get
                Return ResourceManager.GetString("vehicle")
            End Get
        End Property

    End Module

End Namespace
