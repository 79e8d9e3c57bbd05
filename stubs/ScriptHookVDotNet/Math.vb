' Part of the stand-in for the game's script host API (v2): vector maths of GTA.Math.
Namespace GTA.Math
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        ''' <summary>
        ''' One shared generator with a fixed seed feeds RandomXY, RandomXYZ and Around, so the same
        ''' sequence of calls gives the same points on every run; the library's random vectors are
        ''' not repeatable this way.
        ''' </summary>
        Friend Shared ReadOnly Rng As New System.Random(12345)

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property Zero As Vector3
            Get
                Return New Vector3(0, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property WorldUp As Vector3
            Get
                Return New Vector3(0, 0, 1)
            End Get
        End Property
        Public Shared ReadOnly Property WorldDown As Vector3
            Get
                Return New Vector3(0, 0, -1)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeRight As Vector3
            Get
                Return New Vector3(1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeLeft As Vector3
            Get
                Return New Vector3(-1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeFront As Vector3
            Get
                Return New Vector3(0, 1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeBack As Vector3
            Get
                Return New Vector3(0, -1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeTop As Vector3
            Get
                Return New Vector3(0, 0, 1)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeBottom As Vector3
            Get
                Return New Vector3(0, 0, -1)
            End Get
        End Property

        Public Function Length() As Single
            Return CSng(System.Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function
        Public Function LengthSquared() As Single
            Return X * X + Y * Y + Z * Z
        End Function
        Public Sub Normalize()
            Dim l As Single = Length()
            If l = 0 Then Return
            X /= l : Y /= l : Z /= l
        End Sub
        Public ReadOnly Property Normalized As Vector3
            Get
                Return Normalize(Me)
            End Get
        End Property
        Public Shared Function Normalize(v As Vector3) As Vector3
            v.Normalize()
            Return v
        End Function
        Public Function DistanceTo(position As Vector3) As Single
            Return (position - Me).Length()
        End Function
        Public Function DistanceToSquared(position As Vector3) As Single
            Return (position - Me).LengthSquared()
        End Function
        Public Function DistanceTo2D(position As Vector3) As Single
            Return New Vector3(position.X - X, position.Y - Y, 0).Length()
        End Function
        Public Shared Function Distance(a As Vector3, b As Vector3) As Single
            Return (a - b).Length()
        End Function
        Public Shared Function Distance2D(a As Vector3, b As Vector3) As Single
            Return a.DistanceTo2D(b)
        End Function
        ''' <summary>Heading in degrees (0 = north, counter-clockwise), as the game counts it.</summary>
        Public Function ToHeading() As Single
            Return CSng((System.Math.Atan2(X, -Y) + System.Math.PI) * 180.0 / System.Math.PI)
        End Function
        ''' <summary>A random point on the flat circle of the given distance around this one.</summary>
        Public Function Around(distance As Single) As Vector3
            Return Me + RandomXY() * distance
        End Function
        Public Shared Function RandomXY() As Vector3
            Dim a As Double
            SyncLock Rng
                a = Rng.NextDouble() * 2 * System.Math.PI
            End SyncLock
            Return New Vector3(CSng(System.Math.Cos(a)), CSng(System.Math.Sin(a)), 0)
        End Function
        Public Shared Function RandomXYZ() As Vector3
            Dim a, c As Double
            SyncLock Rng
                a = Rng.NextDouble() * 2 * System.Math.PI
                c = Rng.NextDouble() * 2 - 1
            End SyncLock
            Dim s As Double = System.Math.Sqrt(1 - c * c)
            Return New Vector3(CSng(s * System.Math.Cos(a)), CSng(s * System.Math.Sin(a)), CSng(c))
        End Function
        Public Shared Function Dot(a As Vector3, b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function
        Public Shared Function Cross(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function
        Public Shared Function Lerp(a As Vector3, b As Vector3, amount As Single) As Vector3
            Return a + (b - a) * amount
        End Function
        Public Shared Function Angle(a As Vector3, b As Vector3) As Single
            Dim d As Double = Dot(Normalize(a), Normalize(b))
            Return CSng(System.Math.Acos(System.Math.Max(-1.0, System.Math.Min(1.0, d))) * 180.0 / System.Math.PI)
        End Function
        Public Shared Function Project(v As Vector3, onto As Vector3) As Vector3
            Dim l As Single = onto.LengthSquared()
            If l = 0 Then Return Zero
            Return onto * (Dot(v, onto) / l)
        End Function
        Public Function ToArray() As Single()
            Return New Single() {X, Y, Z}
        End Function
        Default Public Property Item(index As Integer) As Single
            Get
                Select Case index
                    Case 0 : Return X
                    Case 1 : Return Y
                    Case 2 : Return Z
                End Select
                Throw New System.ArgumentOutOfRangeException(NameOf(index))
            End Get
            Set(value As Single)
                Select Case index
                    Case 0 : X = value
                    Case 1 : Y = value
                    Case 2 : Z = value
                    Case Else : Throw New System.ArgumentOutOfRangeException(NameOf(index))
                End Select
            End Set
        End Property

        Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator -(a As Vector3) As Vector3
            Return New Vector3(-a.X, -a.Y, -a.Z)
        End Operator
        Public Shared Operator *(a As Vector3, s As Single) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
        Public Shared Operator *(s As Single, a As Vector3) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
        Public Shared Operator *(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X * b.X, a.Y * b.Y, a.Z * b.Z)
        End Operator
        Public Shared Operator /(a As Vector3, s As Single) As Vector3
            Return New Vector3(a.X / s, a.Y / s, a.Z / s)
        End Operator
        Public Shared Operator =(a As Vector3, b As Vector3) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Vector3, b As Vector3) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Vector3 AndAlso CType(obj, Vector3) = Me
        End Function
        Public Overloads Function Equals(other As Vector3) As Boolean
            Return other = Me
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor (Y.GetHashCode() << 2) Xor (Z.GetHashCode() >> 2)
        End Function
        Public Overrides Function ToString() As String
            Dim c = System.Globalization.CultureInfo.InvariantCulture
            Return "X:" & X.ToString(c) & " Y:" & Y.ToString(c) & " Z:" & Z.ToString(c)
        End Function
    End Structure

    Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
        Public Shared ReadOnly Property Zero As Vector2
            Get
                Return New Vector2(0, 0)
            End Get
        End Property
        Public Function Length() As Single
            Return CSng(System.Math.Sqrt(X * X + Y * Y))
        End Function
        Public Sub Normalize()
            Dim l As Single = Length()
            If l = 0 Then Return
            X /= l : Y /= l
        End Sub
        Public ReadOnly Property Normalized As Vector2
            Get
                Dim v As Vector2 = Me
                v.Normalize()
                Return v
            End Get
        End Property
        Public Function DistanceTo(position As Vector2) As Single
            Return (position - Me).Length()
        End Function
        Public Shared Function Distance(a As Vector2, b As Vector2) As Single
            Return (a - b).Length()
        End Function
        Public Shared Function Dot(a As Vector2, b As Vector2) As Single
            Return a.X * b.X + a.Y * b.Y
        End Function
        Public Shared Operator +(a As Vector2, b As Vector2) As Vector2
            Return New Vector2(a.X + b.X, a.Y + b.Y)
        End Operator
        Public Shared Operator -(a As Vector2, b As Vector2) As Vector2
            Return New Vector2(a.X - b.X, a.Y - b.Y)
        End Operator
        Public Shared Operator -(a As Vector2) As Vector2
            Return New Vector2(-a.X, -a.Y)
        End Operator
        Public Shared Operator *(a As Vector2, s As Single) As Vector2
            Return New Vector2(a.X * s, a.Y * s)
        End Operator
        Public Shared Operator *(s As Single, a As Vector2) As Vector2
            Return New Vector2(a.X * s, a.Y * s)
        End Operator
        Public Shared Operator /(a As Vector2, s As Single) As Vector2
            Return New Vector2(a.X / s, a.Y / s)
        End Operator
        Public Shared Operator =(a As Vector2, b As Vector2) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Operator
        Public Shared Operator <>(a As Vector2, b As Vector2) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Vector2 AndAlso CType(obj, Vector2) = Me
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor (Y.GetHashCode() << 2)
        End Function
        Public Overrides Function ToString() As String
            Dim c = System.Globalization.CultureInfo.InvariantCulture
            Return "X:" & X.ToString(c) & " Y:" & Y.ToString(c)
        End Function
    End Structure
End Namespace
