' Replacement for Pellenex.Gsa.DotNetHelpers.GsaComUtil: members, 1D elements, lines, areas, lists,
' 2D properties, grid planes and grid lines of the model held in memory.
Imports System.Collections

Namespace Pellenex.Gsa.DotNetHelpers

    Partial Public Class GsaComUtil

#Region "Members and elements"

        ''' <summary>Highest number of "MEMBER" or "EL" (or any record keyword); 0 when none.</summary>
        Public Function HighestEnt(entity As String) As Integer
            Return Highest(entity)
        End Function

        Public Function EntExists(entity As String, num As Integer) As Boolean
            Return Exists(entity, num)
        End Function

        ''' <summary>The SID of a record ("" when none).</summary>
        Public Function EntSid(entity As String, num As Integer) As String
            Dim r As GsaRecord = Rec(Of GsaRecord)(entity, num)
            Return If(r Is Nothing, "", r.Sid)
        End Function

        ''' <summary>The section number of a member or element; 0 when none.</summary>
        Public Function EntSection(entity As String, num As Integer) As Integer
            Dim e As GsaEntity = Rec(Of GsaEntity)(entity, num)
            Return If(e Is Nothing, 0, e.Prop)
        End Function

        ''' <summary>Stores the SID of a record: "MEMBER", "EL", "GRID_PLANE", "GRID_LINE", ….</summary>
        Public Sub SetSid(entity As String, num As Integer, sid As String)
            Dim r As GsaRecord = Rec(Of GsaRecord)(entity, num)
            If r IsNot Nothing Then r.Sid = BareSid(sid)
        End Sub

        ''' <summary>Reads a member; beta in degrees, offsets and radius in the current length unit.</summary>
        Public Function Member(num As Integer, ByRef name As String, ByRef prop As Integer, ByRef sid As String,
                               ByRef topo As List(Of Integer), ByRef radius As Double, ByRef orientNode As Integer,
                               ByRef beta As Double, ByRef release0 As String, ByRef release1 As String,
                               ByRef offset0 As Double(), ByRef offset1 As Double(),
                               ByRef type As MembType, ByRef mat As MembMat) As Boolean
            Dim e As GsaEntity = Rec(Of GsaEntity)("MEMB", num)
            If e Is Nothing Then Return False
            name = e.Name
            radius = ToCur(e.Radius, "LENGTH")
            type = e.Type
            mat = e.Mat
            Return ReadEntity(e, prop, sid, topo, orientNode, beta, release0, release1, offset0, offset1)
        End Function

        ''' <summary>Reads a 1D element; dummy is "DUMMY" for a dummy element, else "".</summary>
        Public Function Elem1d(num As Integer, ByRef prop As Integer, ByRef sid As String, ByRef topo As List(Of Integer),
                               ByRef orientNode As Integer, ByRef beta As Double, ByRef release0 As String,
                               ByRef release1 As String, ByRef offset0 As Double(), ByRef offset1 As Double(),
                               ByRef dummy As String) As Boolean
            Dim e As GsaEntity = Rec(Of GsaEntity)("EL", num)
            If e Is Nothing Then Return False
            dummy = e.Dummy
            Return ReadEntity(e, prop, sid, topo, orientNode, beta, release0, release1, offset0, offset1)
        End Function

        Private Function ReadEntity(e As GsaEntity, ByRef prop As Integer, ByRef sid As String, ByRef topo As List(Of Integer),
                                    ByRef orientNode As Integer, ByRef beta As Double, ByRef release0 As String,
                                    ByRef release1 As String, ByRef offset0 As Double(), ByRef offset1 As Double()) As Boolean
            prop = e.Prop
            sid = e.Sid
            topo = New List(Of Integer)(e.Topo)
            orientNode = e.OrientNode
            beta = e.Beta
            release0 = e.Release0
            release1 = e.Release1
            offset0 = e.Offset0.Select(Function(v) ToCur(v, "LENGTH")).ToArray()
            offset1 = e.Offset1.Select(Function(v) ToCur(v, "LENGTH")).ToArray()
            Return True
        End Function

        ''' <summary>Writes a member under num (0 = next number); for an Explicit member topo lists its
        ''' elements. Returns the number.</summary>
        Public Function SetMember(num As Integer, name As String, prop As Integer, sid As String, topo As List(Of Integer),
                                  radius As Double, orientNode As Integer, beta As Double, release0 As String,
                                  release1 As String, offset0 As Double(), offset1 As Double(),
                                  type As MembType, mat As MembMat) As Integer
            Dim e As GsaEntity = NewEntity(True, prop, sid, topo, orientNode, beta, release0, release1, offset0, offset1)
            e.Name = If(name, "")
            e.Radius = ToSI(radius, "LENGTH")
            e.Type = type
            e.Mat = mat
            Return Put("MEMB", num, e)
        End Function

        ''' <summary>Writes a 1D element under num (0 = next number); returns the number.</summary>
        Public Function SetElem1d(num As Integer, prop As Integer, sid As String, topo As List(Of Integer),
                                  orientNode As Integer, beta As Double, release0 As String, release1 As String,
                                  offset0 As Double(), offset1 As Double()) As Integer
            Return Put("EL", num, NewEntity(False, prop, sid, topo, orientNode, beta, release0, release1, offset0, offset1))
        End Function

        Private Function NewEntity(isMember As Boolean, prop As Integer, sid As String, topo As List(Of Integer),
                                   orientNode As Integer, beta As Double, release0 As String, release1 As String,
                                   offset0 As Double(), offset1 As Double()) As GsaEntity
            Dim e As New GsaEntity() With {.IsMember = isMember, .Prop = prop, .Sid = BareSid(sid),
                .OrientNode = orientNode, .Beta = beta, .Release0 = If(release0, ""), .Release1 = If(release1, "")}
            If topo IsNot Nothing Then e.Topo.AddRange(topo)
            For i As Integer = 0 To 2
                If offset0 IsNot Nothing AndAlso i < offset0.Length Then e.Offset0(i) = ToSI(offset0(i), "LENGTH")
                If offset1 IsNot Nothing AndAlso i < offset1.Length Then e.Offset1(i) = ToSI(offset1(i), "LENGTH")
            Next
            Return e
        End Function

        Public Sub BlankMember(num As Integer)
            Table("MEMB").Remove(num)
        End Sub

        Public Sub BlankElement(num As Integer)
            Table("EL").Remove(num)
        End Sub

        ''' <summary>Member num is an explicit member (False in the element layer).</summary>
        Public Function IsExplicit(num As Integer) As Boolean
            If SelType = EntType.EntTypeElement Then Return False
            Dim e As GsaEntity = Rec(Of GsaEntity)("MEMB", num)
            Return e IsNot Nothing AndAlso IsExplicit(e.Type)
        End Function

        Public Function IsExplicit(type As MembType) As Boolean
            Return type = MembType.Explicit
        End Function

        Public Function IsCurve(type As MembType) As Boolean
            Return type = MembType.Arc
        End Function

        ''' <summary>The number of elements of an explicit member (0 for other members).</summary>
        Public Function NumElementInMember(num As Integer) As Integer
            Dim e As GsaEntity = Rec(Of GsaEntity)("MEMB", num)
            Return If(e IsNot Nothing AndAlso e.Type = MembType.Explicit, e.Topo.Count, 0)
        End Function

        ''' <summary>The k-th element (from 0) of an explicit member; 0 when there is none.</summary>
        Public Function ElementNumber(num As Integer, k As Integer) As Integer
            If k < 0 OrElse k >= NumElementInMember(num) Then Return 0
            Return Rec(Of GsaEntity)("MEMB", num).Topo(k)
        End Function

        ''' <summary>Element num is a 1D element whose section exists.</summary>
        Public Function ElemIsSection(num As Integer) As Boolean
            Dim e As GsaEntity = Rec(Of GsaEntity)("EL", num)
            Return e IsNot Nothing AndAlso e.Topo.Count >= 2 AndAlso SectionExists(e.Prop)
        End Function

        ''' <summary>Entity num (layer from SelType) is vertical: its horizontal share of the length is
        ''' at most tolerance (≤ 0: 0.001).</summary>
        Public Function IsVertical(num As Integer, tolerance As Double) As Boolean
            Dim d As Double() = Axis(num)
            If d Is Nothing Then Return False
            Return Math.Sqrt(d(0) * d(0) + d(1) * d(1)) <= If(tolerance > 0, tolerance, 0.001) * d(3)
        End Function

        ''' <summary>Entity num (layer from SelType) is level, by the same rule.</summary>
        Public Function IsHorizontal(num As Integer, tolerance As Double) As Boolean
            Dim d As Double() = Axis(num)
            If d Is Nothing Then Return False
            Return Math.Abs(d(2)) <= If(tolerance > 0, tolerance, 0.001) * d(3)
        End Function

        ''' <summary>The axis of entity num of the SelType layer (explicit: its first element).</summary>
        Private Function Axis(num As Integer) As Double()
            Dim e As GsaEntity = Rec(Of GsaEntity)(If(SelType = EntType.EntTypeElement, "EL", "MEMB"), num)
            If e IsNot Nothing AndAlso e.Type = MembType.Explicit AndAlso e.Topo.Count > 0 Then
                e = Rec(Of GsaEntity)("EL", e.Topo(0))
            End If
            Return AxisOf(e)
        End Function

        ''' <summary>{dx, dy, dz, length} from the first to the second node of an entity, or Nothing.</summary>
        Private Function AxisOf(e As GsaEntity) As Double()
            If e Is Nothing OrElse e.Topo.Count < 2 Then Return Nothing
            Dim a As GsaNode = Rec(Of GsaNode)("NODE", e.Topo(0))
            Dim b As GsaNode = Rec(Of GsaNode)("NODE", e.Topo(1))
            If a Is Nothing OrElse b Is Nothing Then Return Nothing
            Dim d As Double() = {b.X - a.X, b.Y - a.Y, b.Z - a.Z, 0.0}
            d(3) = Math.Sqrt(d(0) * d(0) + d(1) * d(1) + d(2) * d(2))
            Return If(d(3) > 0, d, Nothing)
        End Function

#End Region

#Region "Lines, areas, 2D properties, lists"

        Public Function HighestLine() As Integer
            Return Highest("LINE")
        End Function

        ''' <summary>The line between two nodes (through nodeOnArc unless 0): an identical one, else a new one.</summary>
        Public Function SetLine(node1 As Integer, node2 As Integer, nodeOnArc As Integer, value As Double) As Integer
            For Each kv As KeyValuePair(Of Integer, GsaRecord) In Table("LINE")
                Dim l As GsaLine = DirectCast(kv.Value, GsaLine)
                If l.Node3 = nodeOnArc AndAlso ((l.Node1 = node1 AndAlso l.Node2 = node2) OrElse (l.Node1 = node2 AndAlso l.Node2 = node1)) Then
                    Return kv.Key
                End If
            Next
            Return Put("LINE", 0, New GsaLine() With {.Node1 = node1, .Node2 = node2, .Node3 = nodeOnArc, .Value = value})
        End Function

        ''' <summary>The end nodes of a line.</summary>
        Public Function Line(num As Integer, ByRef node1 As Integer, ByRef node2 As Integer) As Boolean
            Dim l As GsaLine = Rec(Of GsaLine)("LINE", num)
            If l Is Nothing Then Return False
            node1 = l.Node1
            node2 = l.Node2
            Return True
        End Function

        Public Function HighestArea() As Integer
            Return Highest("AREA")
        End Function

        ''' <summary>A new area bounded by the given lines (Integer items); returns its number.</summary>
        Public Function SetArea(lines As ArrayList, prop2d As Integer, sid As String) As Integer
            Dim a As New GsaArea() With {.Prop = prop2d, .Sid = BareSid(sid)}
            If lines IsNot Nothing Then
                For Each item As Object In lines
                    a.Lines.Add(CInt(item))
                Next
            End If
            Return Put("AREA", 0, a)
        End Function

        ''' <summary>Removes the records of one type ("AREA", …) numbered first to last.</summary>
        Public Sub DeleteResults(entity As String, first As Integer, last As Integer)
            Dim t As SortedList(Of Integer, GsaRecord) = Table(entity)
            For Each num As Integer In t.Keys.Where(Function(k) k >= first AndAlso k <= last).ToList()
                t.Remove(num)
            Next
        End Sub

        Public Function HighestProp2d() As Integer
            Return Highest("PROP_2D")
        End Function

        ''' <summary>A new 2D property (thickness in the current length unit); returns its number.</summary>
        Public Function Set2dProp(name As String, thickness As Double, type As ElemType) As Integer
            Return Put("PROP_2D", 0, New GsaProp2d() With {.Name = If(name, ""), .Thickness = ToSI(thickness, "LENGTH"), .Type = type})
        End Function

        Public Function HighestList() As Integer
            Return Highest("LIST")
        End Function

        Public Function ListExists(num As Integer) As Boolean
            Return Exists("LIST", num)
        End Function

        Public Function ListName(num As Integer) As String
            Dim l As GsaList = Rec(Of GsaList)("LIST", num)
            Return If(l Is Nothing, "", l.Name)
        End Function

        Public Function ListTypeIsMember(num As Integer) As Boolean
            Dim l As GsaList = Rec(Of GsaList)("LIST", num)
            Return l IsNot Nothing AndAlso (l.Type = "MEMBER" OrElse l.Type = "MEMB")
        End Function

        Public Function ListTypeIsElement(num As Integer) As Boolean
            Dim l As GsaList = Rec(Of GsaList)("LIST", num)
            Return l IsNot Nothing AndAlso (l.Type = "ELEMENT" OrElse l.Type = "EL")
        End Function

        ''' <summary>The numbers a list defines: "1 2 5 to 8", "1 to 9 step 2" or "all" (every entity of
        ''' the list's type), each once, in order.</summary>
        Public Function ListItemsInList(num As Integer) As List(Of Integer)
            Dim items As New List(Of Integer)
            Dim l As GsaList = Rec(Of GsaList)("LIST", num)
            If l Is Nothing Then Return items
            Dim tokens As String() = l.Definition.ToLowerInvariant().Split(New Char() {" "c, ","c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer = 0
            While i < tokens.Length
                Dim first As Integer
                If tokens(i) = "all" AndAlso m_model.Table(l.Type) IsNot Nothing Then
                    items.AddRange(m_model.Table(l.Type).Keys)
                ElseIf Integer.TryParse(tokens(i), first) Then
                    Dim last As Integer = first, stepBy As Integer = 1
                    If i + 2 < tokens.Length AndAlso tokens(i + 1) = "to" AndAlso Integer.TryParse(tokens(i + 2), last) Then
                        i += 2
                        If i + 2 < tokens.Length AndAlso tokens(i + 1) = "step" AndAlso Integer.TryParse(tokens(i + 2), stepBy) Then i += 2
                    End If
                    For n As Integer = first To last Step Math.Max(1, stepBy)
                        items.Add(n)
                    Next
                End If
                i += 1
            End While
            Return items.Distinct().ToList()
        End Function

#End Region

#Region "Grid planes and grid lines"

        Public Function HighestGridPlane() As Integer
            Return Highest("GRID_PLANE")
        End Function

        Public Function GridPlaneExists(num As Integer) As Boolean
            Return Exists("GRID_PLANE", num)
        End Function

        Public Function GridPlaneSid(num As Integer) As String
            Return EntSid("GRID_PLANE", num)
        End Function

        Public Function GridPlane(num As Integer, ByRef name As String, ByRef elevation As Double) As Boolean
            Return GridPlane(num, name, "", elevation)
        End Function

        Public Function GridPlane(num As Integer, ByRef name As String, ByRef sid As String, ByRef elevation As Double) As Boolean
            Dim g As GsaGridPlane = Rec(Of GsaGridPlane)("GRID_PLANE", num)
            If g Is Nothing Then Return False
            name = g.Name
            sid = g.Sid
            elevation = ToCur(g.Elevation, "LENGTH")
            Return True
        End Function

        ''' <summary>All fields of a grid plane (lengths in the current unit).</summary>
        Public Function GridPlane(num As Integer, ByRef name As String, ByRef type As Integer, ByRef elevation As Double,
                                  ByRef elevText As String, ByRef calcMethod As String, ByRef value As Double,
                                  ByRef axis As Integer, ByRef tolerance As Double) As Boolean
            Dim g As GsaGridPlane = Rec(Of GsaGridPlane)("GRID_PLANE", num)
            If g Is Nothing Then Return False
            name = g.Name
            type = g.Type
            elevation = ToCur(g.Elevation, "LENGTH")
            elevText = g.ElevText
            calcMethod = g.CalcMethod
            value = g.Value
            axis = g.Axis
            tolerance = ToCur(g.Tolerance, "LENGTH")
            Return True
        End Function

        ''' <summary>Writes a grid plane under num (0 = next number); sid may be "{RVT:uid}". Returns the number.</summary>
        Public Function SetGridPlane(sid As String, num As Integer, name As String, type As Integer, elevation As Double,
                                     elevText As String, calcMethod As String, value As Double, axis As Integer,
                                     tolerance As Double) As Integer
            Return Put("GRID_PLANE", num, New GsaGridPlane() With {.Sid = BareSid(sid), .Name = If(name, ""), .Type = type,
                .Elevation = ToSI(elevation, "LENGTH"), .ElevText = If(elevText, ""), .CalcMethod = If(calcMethod, ""),
                .Value = value, .Axis = axis, .Tolerance = ToSI(tolerance, "LENGTH")})
        End Function

        Public Function HighestGridLine() As Integer
            Return Highest("GRID_LINE")
        End Function

        Public Function GridLineExists(num As Integer) As Boolean
            Return Exists("GRID_LINE", num)
        End Function

        Public Function GridLineSid(num As Integer) As String
            Return EntSid("GRID_LINE", num)
        End Function

        ''' <summary>A grid line: a line is start x, y, length and direction theta1; an arc is centre
        ''' x, y, radius and angles theta1 to theta2 (degrees; lengths in the current unit).</summary>
        Public Function GridLine(num As Integer, ByRef name As String, ByRef isArc As Boolean, ByRef sid As String,
                                 ByRef x As Double, ByRef y As Double, ByRef length As Double,
                                 ByRef theta1 As Double, ByRef theta2 As Double) As Boolean
            Dim g As GsaGridLine = Rec(Of GsaGridLine)("GRID_LINE", num)
            If g Is Nothing Then Return False
            name = g.Name
            isArc = g.IsArc
            sid = g.Sid
            x = ToCur(g.X, "LENGTH")
            y = ToCur(g.Y, "LENGTH")
            length = ToCur(g.Length, "LENGTH")
            theta1 = g.Theta1
            theta2 = g.Theta2
            Return True
        End Function

        ''' <summary>Writes a grid line under num (0 = next number), the same fields as GridLine.</summary>
        Public Function SetGridLine(num As Integer, name As String, isArc As Boolean, sid As String, x As Double,
                                    y As Double, length As Double, theta1 As Double, theta2 As Double) As Boolean
            Put("GRID_LINE", num, New GsaGridLine() With {.Name = If(name, ""), .IsArc = isArc, .Sid = BareSid(sid),
                .X = ToSI(x, "LENGTH"), .Y = ToSI(y, "LENGTH"), .Length = ToSI(length, "LENGTH"), .Theta1 = theta1, .Theta2 = theta2})
            Return True
        End Function

#End Region

    End Class

End Namespace
