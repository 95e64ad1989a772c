''' <summary>
''' A timer on the game clock. Start sets Waiter to the game time plus the interval and enables it;
''' the script compares Game.GameTime with Waiter and disables it.
''' </summary>
Public Class Timer

    Public Enabled As Boolean
    Public Interval As Integer
    Public Waiter As Integer

    Sub New(ByVal Interval As Integer)
        Me.Interval = Interval
    End Sub

    Sub Start()
        Waiter = Game.GameTime + Interval
        Enabled = True
    End Sub

End Class
