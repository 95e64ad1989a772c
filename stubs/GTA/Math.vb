' Stand-in for the game and its script host: the vectors of GTA.Math that the script calls.
Namespace GTA.Math

    Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(ByVal x As Single, ByVal y As Single)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator +(ByVal a As Vector2, ByVal b As Vector2) As Vector2
            Return New Vector2(a.X + b.X, a.Y + b.Y)
        End Operator
    End Structure

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public ReadOnly Property Length As Single
            Get
                Return CSng(System.Math.Sqrt(X * X + Y * Y + Z * Z))
            End Get
        End Property

        Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator *(ByVal a As Vector3, ByVal scale As Single) As Vector3
            Return New Vector3(a.X * scale, a.Y * scale, a.Z * scale)
        End Operator

        ''' <summary>The dot product.</summary>
        Public Shared Operator *(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Operator

        ''' <summary>
        ''' The text is (x, y, z) with at most two decimals in the invariant culture. The library's
        ''' Vector3 instead prints X:, Y: and Z: labels in the current culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.##}, {1:0.##}, {2:0.##})", X, Y, Z)
        End Function
    End Structure

End Namespace
