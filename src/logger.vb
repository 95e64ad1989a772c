''' <summary>
''' Every Catch in MyRide hands its exception here. The message is appended, after the date and
''' time, to MyRide.log in the scripts folder beside MyRide.cfg.
''' </summary>
Public Class logger

    Public Shared LogFile As String = Application.StartupPath & "\scripts\MyRide.log"

    Public Shared Sub Log(ByVal Message As String)
        IO.File.AppendAllText(LogFile, DateTime.Now.ToString() & " " & Message & Environment.NewLine)
    End Sub

End Class
