''' <summary>
''' Reads and writes the key=value lines of a settings file: MyRide.cfg and the saved vehicles in
''' scripts\MyRides. A key is matched exactly, and its value is everything after the first "=".
''' </summary>
Public Class CFGread

    ''' <summary>
    ''' Returns the value of the first line for the key, or Nothing when the file has no such line.
    ''' </summary>
    Public Shared Function ReadCfgValue(ByVal Key As String, ByVal File As String) As String
        For Each Line In IO.File.ReadAllLines(File)
            If Line.StartsWith(Key & "=") Then Return Line.Substring(Key.Length + 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the value of the key's line in a file that is already there. A key the file has no line
    ''' for is not added, so a new file starts from a template that holds every key.
    ''' </summary>
    Public Shared Sub WriteCfgValue(ByVal Key As String, ByVal Value As String, ByVal File As String)
        Dim Lines As String() = IO.File.ReadAllLines(File)
        For i = 0 To Lines.Length - 1
            If Lines(i).StartsWith(Key & "=") Then
                Lines(i) = Key & "=" & Value
                IO.File.WriteAllLines(File, Lines)
                Exit Sub
            End If
        Next
    End Sub

End Class
