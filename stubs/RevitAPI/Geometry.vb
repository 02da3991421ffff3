' Stand-in for the host's API (Revit): points, curves and element locations.
Imports System.Globalization

Namespace Autodesk.Revit.DB

    ''' <summary>
    ''' A point or vector in model space. Lengths are in the host's internal unit, the foot.
    ''' </summary>
    Public Class XYZ
        Private ReadOnly m_x As Double
        Private ReadOnly m_y As Double
        Private ReadOnly m_z As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            m_x = x
            m_y = y
            m_z = z
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return m_x
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return m_y
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return m_z
            End Get
        End Property

        Public Function Subtract(ByVal other As XYZ) As XYZ
            Return Me - other
        End Function

        Public Function GetLength() As Double
            Return Math.Sqrt(Dot(Me))
        End Function

        Friend Function Dot(ByVal other As XYZ) As Double
            Return m_x * other.X + m_y * other.Y + m_z * other.Z
        End Function

        Friend Function Cross(ByVal o As XYZ) As XYZ
            Return New XYZ(m_y * o.Z - m_z * o.Y, m_z * o.X - m_x * o.Z, m_x * o.Y - m_y * o.X)
        End Function

        Friend Function Unit() As XYZ
            Return Me * (1.0 / GetLength())
        End Function

        ''' <summary>Turns the point by angle (radians, right hand) about the axis through origin along dir.</summary>
        Friend Function RotateAbout(ByVal origin As XYZ, ByVal dir As XYZ, ByVal angle As Double) As XYZ
            Dim k As XYZ = dir.Unit()
            Dim v As XYZ = Me - origin
            Dim r As XYZ = v * Math.Cos(angle) + k.Cross(v) * Math.Sin(angle) + k * (k.Dot(v) * (1 - Math.Cos(angle)))
            Return origin + r
        End Function

        ''' <summary>Writes the point as "(x,y,z)" with invariant round-trip numbers.</summary>
        Friend Function Format() As String
            Return "(" & Num(m_x) & "," & Num(m_y) & "," & Num(m_z) & ")"
        End Function

        Friend Shared Function Num(ByVal d As Double) As String
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Public Shared Operator +(ByVal a As XYZ, ByVal b As XYZ) As XYZ
            Return New XYZ(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As XYZ, ByVal b As XYZ) As XYZ
            Return New XYZ(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator *(ByVal a As XYZ, ByVal f As Double) As XYZ
            Return New XYZ(a.X * f, a.Y * f, a.Z * f)
        End Operator
    End Class

    ''' <summary>
    ''' A point or vector in a plane.
    ''' </summary>
    Public Class UV
        Private ReadOnly m_u As Double
        Private ReadOnly m_v As Double

        Public Sub New(ByVal u As Double, ByVal v As Double)
            m_u = u
            m_v = v
        End Sub

        Public ReadOnly Property U As Double
            Get
                Return m_u
            End Get
        End Property

        Public ReadOnly Property V As Double
            Get
                Return m_v
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A bounded curve with two end points.
    ''' </summary>
    Public MustInherit Class Curve
        ''' <summary>Curves shorter than this are refused, as by the host.</summary>
        Friend Const ShortCurveTolerance As Double = 0.0026

        ''' <summary>Returns end 0 or end 1.</summary>
        Public MustOverride Function GetEndPoint(ByVal index As Integer) As XYZ

        Public MustOverride ReadOnly Property Length As Double

        ''' <summary>Points along the curve, from end 0 to end 1.</summary>
        Public MustOverride Function Tessellate() As IList(Of XYZ)

        ''' <summary>The same kind of curve through the mapped defining points.</summary>
        Friend MustOverride Function Map(ByVal f As Func(Of XYZ, XYZ)) As Curve

        ''' <summary>The curve with end index moved to point.</summary>
        Friend MustOverride Function WithEnd(ByVal index As Integer, ByVal point As XYZ) As Curve

        ''' <summary>"Line(p0)(p1)" or "Arc(p0)(p1)(point on arc)".</summary>
        Friend MustOverride Function Format() As String

        ''' <summary>Reads the text written by Format.</summary>
        Friend Shared Function Parse(ByVal text As String) As Curve
            Dim pts As List(Of XYZ) = ParsePoints(text.Substring(text.IndexOf("("c)))
            If text.StartsWith("Arc", StringComparison.OrdinalIgnoreCase) Then
                Return Arc.Create(pts(0), pts(1), pts(2))
            End If
            Return Line.CreateBound(pts(0), pts(1))
        End Function

        ''' <summary>Reads "(x,y,z)(x,y,z)..." into points.</summary>
        Friend Shared Function ParsePoints(ByVal text As String) As List(Of XYZ)
            Dim pts As New List(Of XYZ)
            For Each part As String In text.Split(New Char() {"("c, ")"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim n As String() = part.Split(","c)
                If n.Length <> 3 Then Continue For
                pts.Add(New XYZ(Double.Parse(n(0), CultureInfo.InvariantCulture), Double.Parse(n(1), CultureInfo.InvariantCulture), Double.Parse(n(2), CultureInfo.InvariantCulture)))
            Next
            Return pts
        End Function
    End Class

    ''' <summary>
    ''' A straight bounded line.
    ''' </summary>
    Public Class Line
        Inherits Curve
        Private ReadOnly m_p0 As XYZ
        Private ReadOnly m_p1 As XYZ

        Private Sub New(ByVal p0 As XYZ, ByVal p1 As XYZ)
            m_p0 = p0
            m_p1 = p1
        End Sub

        ''' <summary>Makes the line from p0 to p1; throws when they are closer than the short-curve tolerance.</summary>
        Public Shared Function CreateBound(ByVal p0 As XYZ, ByVal p1 As XYZ) As Line
            If (p1 - p0).GetLength() < ShortCurveTolerance Then
                Throw New ArgumentException("The points are too close to make a line.")
            End If
            Return New Line(p0, p1)
        End Function

        Public Overrides Function GetEndPoint(ByVal index As Integer) As XYZ
            Return If(index = 0, m_p0, m_p1)
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Return (m_p1 - m_p0).GetLength()
            End Get
        End Property

        Public Overrides Function Tessellate() As IList(Of XYZ)
            Return New List(Of XYZ) From {m_p0, m_p1}
        End Function

        Friend Overrides Function Map(ByVal f As Func(Of XYZ, XYZ)) As Curve
            Return CreateBound(f(m_p0), f(m_p1))
        End Function

        Friend Overrides Function WithEnd(ByVal index As Integer, ByVal point As XYZ) As Curve
            Return If(index = 0, CreateBound(point, m_p1), CreateBound(m_p0, point))
        End Function

        Friend Overrides Function Format() As String
            Return "Line" & m_p0.Format() & m_p1.Format()
        End Function
    End Class

    ''' <summary>
    ''' A circular arc from end 0 to end 1.
    ''' </summary>
    Public Class Arc
        Inherits Curve
        Private m_center As XYZ
        Private m_radius As Double
        ' In-plane axes: m_xAxis points from the centre to end 0, m_yAxis a quarter turn on.
        Private m_xAxis As XYZ
        Private m_yAxis As XYZ
        Private m_sweep As Double
        ' The defining points as given, so that the arc is written back exactly.
        Private m_points As XYZ()

        Private Sub New()
        End Sub

        ''' <summary>Makes the arc from end0 to end1 passing through pointOnArc; throws for collinear points.</summary>
        Public Shared Function Create(ByVal end0 As XYZ, ByVal end1 As XYZ, ByVal pointOnArc As XYZ) As Arc
            Dim a As XYZ = pointOnArc - end0
            Dim b As XYZ = end1 - pointOnArc
            Dim n As XYZ = a.Cross(b)
            If n.GetLength() < 0.000000001 OrElse (end1 - end0).GetLength() < ShortCurveTolerance Then
                Throw New ArgumentException("The points do not define an arc.")
            End If
            n = n.Unit()
            ' The centre lies on both chords' perpendicular bisectors within the arc's plane.
            Dim u As XYZ = end1 - end0
            Dim v As XYZ = pointOnArc - end0
            Dim uv As XYZ = u.Cross(v)
            Dim c As XYZ = end0 + (v.Cross(uv) * u.Dot(u) + uv.Cross(u) * v.Dot(v)) * (1.0 / (2.0 * uv.Dot(uv)))
            Dim arc As New Arc()
            arc.m_center = c
            arc.m_radius = (end0 - c).GetLength()
            arc.m_xAxis = (end0 - c).Unit()
            arc.m_yAxis = n.Cross(arc.m_xAxis)
            Dim e As XYZ = end1 - c
            Dim sweep As Double = Math.Atan2(e.Dot(arc.m_yAxis), e.Dot(arc.m_xAxis))
            If sweep <= 0 Then sweep += 2 * Math.PI
            arc.m_sweep = sweep
            arc.m_points = {end0, end1, pointOnArc}
            Return arc
        End Function

        Public ReadOnly Property Center As XYZ
            Get
                Return m_center
            End Get
        End Property

        Public ReadOnly Property Radius As Double
            Get
                Return m_radius
            End Get
        End Property

        ''' <summary>The arc's axis: it turns anticlockwise from end 0 to end 1 about it.</summary>
        Public ReadOnly Property Normal As XYZ
            Get
                Return m_xAxis.Cross(m_yAxis)
            End Get
        End Property

        ''' <summary>The point at the given fraction of the sweep.</summary>
        Private Function Evaluate(ByVal t As Double) As XYZ
            Dim ang As Double = m_sweep * t
            Return m_center + m_xAxis * (m_radius * Math.Cos(ang)) + m_yAxis * (m_radius * Math.Sin(ang))
        End Function

        Public Overrides Function GetEndPoint(ByVal index As Integer) As XYZ
            Return m_points(index)
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Return m_radius * m_sweep
            End Get
        End Property

        ''' <summary>One point every 10 degrees at most, always an even number of spans.</summary>
        Public Overrides Function Tessellate() As IList(Of XYZ)
            Dim n As Integer = 2 * CInt(Math.Ceiling(m_sweep / (Math.PI / 9)))
            Dim pts As New List(Of XYZ)
            pts.Add(m_points(0))
            For i As Integer = 1 To n - 1
                pts.Add(Evaluate(i / n))
            Next
            pts.Add(m_points(1))
            Return pts
        End Function

        Friend Overrides Function Map(ByVal f As Func(Of XYZ, XYZ)) As Curve
            Return Create(f(m_points(0)), f(m_points(1)), f(m_points(2)))
        End Function

        Friend Overrides Function WithEnd(ByVal index As Integer, ByVal point As XYZ) As Curve
            Return If(index = 0, Create(point, m_points(1), m_points(2)), Create(m_points(0), point, m_points(2)))
        End Function

        Friend Overrides Function Format() As String
            Return "Arc" & m_points(0).Format() & m_points(1).Format() & m_points(2).Format()
        End Function
    End Class

    ''' <summary>
    ''' Where an element sits; moving or rotating it changes the model and needs an open transaction.
    ''' </summary>
    Public Class Location
        Protected ReadOnly m_owner As Element

        Friend Sub New(ByVal owner As Element)
            m_owner = owner
        End Sub

        ''' <summary>Moves the element by the vector.</summary>
        Public Function Move(ByVal translation As XYZ) As Boolean
            m_owner.Document.CheckModifiable()
            Return Transform(Function(p) p + translation, 0)
        End Function

        ''' <summary>Turns the element by angle (radians) about the axis line.</summary>
        Public Function Rotate(ByVal axis As Line, ByVal angle As Double) As Boolean
            m_owner.Document.CheckModifiable()
            Dim o As XYZ = axis.GetEndPoint(0)
            Dim d As XYZ = axis.GetEndPoint(1) - o
            ' Only a turn about a vertical axis changes the in-plan rotation.
            Dim turn As Double = If(Math.Abs(d.Z) > 0.999999 * d.GetLength(), Math.Sign(d.Z) * angle, 0)
            Return Transform(Function(p) p.RotateAbout(o, d, angle), turn)
        End Function

        Friend Overridable Function Transform(ByVal f As Func(Of XYZ, XYZ), ByVal turn As Double) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The location of an element placed by a point, with its rotation in plan.
    ''' </summary>
    Public Class LocationPoint
        Inherits Location
        Friend m_point As XYZ
        Friend m_rotation As Double

        Friend Sub New(ByVal owner As Element, ByVal point As XYZ)
            MyBase.New(owner)
            m_point = point
        End Sub

        Public ReadOnly Property Point As XYZ
            Get
                Return m_point
            End Get
        End Property

        ''' <summary>Rotation in plan, radians.</summary>
        Public ReadOnly Property Rotation As Double
            Get
                Return m_rotation
            End Get
        End Property

        Friend Overrides Function Transform(ByVal f As Func(Of XYZ, XYZ), ByVal turn As Double) As Boolean
            m_point = f(m_point)
            m_rotation += turn
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The location of an element placed along a curve.
    ''' </summary>
    Public Class LocationCurve
        Inherits Location
        Friend m_curve As Curve

        Friend Sub New(ByVal owner As Element, ByVal curve As Curve)
            MyBase.New(owner)
            m_curve = curve
        End Sub

        ''' <summary>The curve; setting it moves the element and needs an open transaction.</summary>
        Public Property Curve As Curve
            Get
                Return m_curve
            End Get
            Set(ByVal value As Curve)
                m_owner.Document.CheckModifiable()
                m_curve = value
            End Set
        End Property

        Friend Overrides Function Transform(ByVal f As Func(Of XYZ, XYZ), ByVal turn As Double) As Boolean
            m_curve = m_curve.Map(f)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Options for reading geometry.
    ''' </summary>
    Public Class Options
    End Class

End Namespace
