' Replacement for Pellenex.Gsa.DotNetHelpers.GsaComUtil (the add-in's link to the analysis program),
' written from its callers: the model lifetime, units, model SID, nodes and the enums. The model is
' held in memory (GsaFile.vb) and read from / saved to a text file at the given path.
Imports System.IO

Namespace Pellenex.Gsa.DotNetHelpers

    ''' <summary>Holds one analysis model. Lengths go in and out in the current units (the model's,
    ''' or those AssignUnitsCF picks), except NodeAt, which takes metres.</summary>
    Partial Public Class GsaComUtil

        ''' <summary>How a section is used. Several names stand for one value; the declaration order
        ''' within a value makes Enum.ToString (under Mono) give the SECT_USE_* names, Area and Disabled.</summary>
        Public Enum SectionUsage
            SectionUsage_Unknown = 0
            SECT_USE_UNKNOWN = 0
            Other = 0
            SECT_USE_BEAM = 1
            Framing = 1
            ASFraming = 1
            eBeam = 1
            Column = 2
            SECT_USE_COLUMN = 2
            Columns = 2
            ASColumn = 2
            eColumn = 2
            SectionUsage_Column = 2
            SECT_USE_BRACE = 3
            SectionUsage_Slab = 4
            Area = 4
            Disabled = 5
            eBoth = 5
        End Enum

        ''' <summary>The type of a member; Explicit members are made of listed elements.</summary>
        Public Enum MembType
            None = 0
            Beam = 1
            Column_1D = 2
            Arc = 3
            Explicit = 4
        End Enum

        ''' <summary>The material kind of a member.</summary>
        Public Enum MembMat
            None = 0
            Steel = 1
            Concrete = 2
        End Enum

        ''' <summary>The kind of a 2D property.</summary>
        Public Enum ElemType
            Slab = 0
            Wall = 1
        End Enum

        ''' <summary>The layer geometry questions (IsVertical, IsHorizontal, IsExplicit) look at.</summary>
        Public Enum EntType
            EntTypeMember = 0
            eType_MEMBER = 0
            EntTypeElement = 1
            eType_ELEMENT = 1
        End Enum

        ''' <summary>Unit systems: the *Inches / *Ft values are imperial, the others metric.</summary>
        Public Enum Units
            UI_Millimetres = 1
            eUnitsmm = 1
            UI_Inches = 2
            eUnitsim = 2
            GsaUnitM = 3
            GsaUnitFt = 4
        End Enum

        ''' <summary>What MatchDescription checks its text against.</summary>
        <Flags>
        Public Enum SectionMatch_Flags
            Match_CheckName = 1
            Match_CheckDesc = 2
        End Enum

        Private Const FeetPerMetre As Double = 1.0 / 0.3048

        Private m_model As New GsaModel()
        Private m_path As String = ""
        Private m_units As GsaUnits = GsaUnits.Metric()

        ''' <summary>Current length × m_cfLength = Revit internal feet.</summary>
        Public m_cfLength As Double = FeetPerMetre

        ''' <summary>The layer (members or elements) that the geometry questions use.</summary>
        Public Property SelType As EntType

        ''' <summary>The host's display units; AssignUnitsCF picks the working length unit from it.</summary>
        Public Property RevitUnits As Units

        ''' <summary>Loads a model file; a missing file or "*" gives an empty model.</summary>
        Public Function GsaOpenFile(path As String) As Boolean
            Dim loaded As Boolean = False
            m_model = New GsaModel()
            If Not String.IsNullOrEmpty(path) AndAlso path <> "*" AndAlso File.Exists(path) Then
                Try
                    m_model = GsaModel.Load(path)
                    loaded = True
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End If
            m_path = If(path, "")
            UseModelUnits()
            Return loaded
        End Function

        ''' <summary>Starts an empty metric model with no path.</summary>
        Public Sub GsaNewFile()
            m_model = New GsaModel()
            m_path = ""
            UseModelUnits()
        End Sub

        ''' <summary>Saves the model to path, or to the opened path when path is "".</summary>
        Public Function GsaSaveFile(path As String) As Boolean
            If Not String.IsNullOrEmpty(path) Then m_path = path
            If String.IsNullOrEmpty(m_path) OrElse m_path = "*" Then Return False
            m_model.Save(m_path)
            Return True
        End Function

        ''' <summary>Releases the model; an empty one takes its place.</summary>
        Public Sub GsaCloseFile()
            GsaNewFile()
        End Sub

        ''' <summary>Usage note for the analysis program: nothing is recorded.</summary>
        Public Sub LogFeatureUsage(feature As String)
        End Sub

        ''' <summary>Stores the model SID, e.g. {RVT:{filename:…}{layer:design}{units:metric}}.</summary>
        Public Sub SetModelSid(sid As String)
            m_model.ModelSid = If(sid, "")
        End Sub

        ''' <summary>Fills key → value from the model SID's {key:value} blocks; False when none.</summary>
        Public Function ParseModelSid(ByRef params As SortedList(Of String, String)) As Boolean
            If params Is Nothing Then params = New SortedList(Of String, String)
            Dim sid As String = m_model.ModelSid.Trim()
            Dim blockDepth As Integer = If(sid.StartsWith("{RVT:", StringComparison.OrdinalIgnoreCase), 2, 1)
            Dim depth As Integer = 0, start As Integer = 0
            For i As Integer = 0 To sid.Length - 1
                If sid(i) = "{"c Then
                    depth += 1
                    If depth = blockDepth Then start = i + 1
                ElseIf sid(i) = "}"c Then
                    If depth = blockDepth Then
                        Dim block As String = sid.Substring(start, i - start)
                        Dim colon As Integer = block.IndexOf(":"c)
                        If colon > 0 Then params(block.Substring(0, colon).Trim()) = block.Substring(colon + 1)
                    End If
                    depth -= 1
                End If
            Next
            Return params.Count > 0
        End Function

#Region "Units"

        ''' <summary>Sets the model's units (imperial: ft and in; metric: m and mm) and works in them.</summary>
        Public Sub SetGsaModelUnits(system As Units)
            m_model.Units = If(IsImperial(system), GsaUnits.Imperial(), GsaUnits.Metric())
            UseModelUnits()
        End Sub

        ''' <summary>Works in the given UNIT_DATA records until the next SetGsaModelUnits.</summary>
        Public Sub SetGsaTemporaryUnitsMaterial(records As String())
            For Each record As String In records
                Dim fields As String() = GsaModel.SplitRecord(If(record, ""))
                If fields(0).Trim().Equals("UNIT_DATA", StringComparison.OrdinalIgnoreCase) Then m_units.SetUnit(fields)
            Next
            m_cfLength = FeetPerMetre / m_units.Factor("LENGTH")
        End Sub

        ''' <summary>Works in feet (imperial RevitUnits) or metres (metric) and sets m_cfLength.</summary>
        Public Sub AssignUnitsCF()
            If RevitUnits <> 0 Then
                m_units.SetUnit("LENGTH", If(IsImperial(RevitUnits), "ft", "m"))
                m_units.SetUnit("SECTION", If(IsImperial(RevitUnits), "in", "mm"))
            End If
            m_cfLength = FeetPerMetre / m_units.Factor("LENGTH")
        End Sub

        ''' <summary>Converts three lengths from the current unit to Revit feet in place.</summary>
        Public Sub ChangeUnits(ByRef values As Double())
            If values Is Nothing Then Return
            For i As Integer = 0 To values.Length - 1
                values(i) *= m_cfLength
            Next
        End Sub

        Private Shared Function IsImperial(system As Units) As Boolean
            Return system = Units.UI_Inches OrElse system = Units.GsaUnitFt
        End Function

        Private Sub UseModelUnits()
            m_units = m_model.Units.Clone()
            m_cfLength = FeetPerMetre / m_units.Factor("LENGTH")
        End Sub

        Private Function ToCur(value As Double, quantity As String) As Double
            Return value * m_units.Factor(quantity)
        End Function

        Private Function ToSI(value As Double, quantity As String) As Double
            Return value / m_units.Factor(quantity)
        End Function

#End Region

#Region "Records"

        Private Function Table(keyword As String) As SortedList(Of Integer, GsaRecord)
            Dim t As SortedList(Of Integer, GsaRecord) = m_model.Table(keyword)
            If t Is Nothing Then Throw New ArgumentException("Unknown record type '" & keyword & "'")
            Return t
        End Function

        Private Function Highest(keyword As String) As Integer
            Dim t As SortedList(Of Integer, GsaRecord) = Table(keyword)
            Return If(t.Count = 0, 0, t.Keys(t.Count - 1))
        End Function

        Private Function Exists(keyword As String, num As Integer) As Boolean
            Return Table(keyword).ContainsKey(num)
        End Function

        ''' <summary>The record, or Nothing.</summary>
        Private Function Rec(Of T As GsaRecord)(keyword As String, num As Integer) As T
            Dim r As GsaRecord = Nothing
            Table(keyword).TryGetValue(num, r)
            Return TryCast(r, T)
        End Function

        ''' <summary>Stores a record under num (0: the next number).</summary>
        Private Function Put(keyword As String, num As Integer, r As GsaRecord) As Integer
            If num <= 0 Then num = Highest(keyword) + 1
            Table(keyword)(num) = r
            Return num
        End Function

        ''' <summary>A SID handed over as "{RVT:uid}" is kept as the bare uid.</summary>
        Private Shared Function BareSid(sid As String) As String
            If sid Is Nothing Then Return ""
            Dim s As String = sid.Trim()
            If s.StartsWith("{RVT:", StringComparison.OrdinalIgnoreCase) AndAlso s.EndsWith("}") AndAlso s.IndexOf("{"c, 1) < 0 Then
                Return s.Substring(5, s.Length - 6)
            End If
            Return s
        End Function

#End Region

#Region "Nodes"

        Public Function HighestNode() As Integer
            Return Highest("NODE")
        End Function

        ''' <summary>The node within tolerance of (x, y, z) in metres, else a new node; its number.</summary>
        Public Function NodeAt(x As Double, y As Double, z As Double, tolerance As Double) As Integer
            Dim tol2 As Double = tolerance * tolerance
            For Each kv As KeyValuePair(Of Integer, GsaRecord) In Table("NODE")
                Dim n As GsaNode = DirectCast(kv.Value, GsaNode)
                If (n.X - x) ^ 2 + (n.Y - y) ^ 2 + (n.Z - z) ^ 2 <= tol2 Then Return kv.Key
            Next
            Return Put("NODE", 0, New GsaNode() With {.X = x, .Y = y, .Z = z})
        End Function

        ''' <summary>Marks a node as a grid node of grid plane grid.</summary>
        Public Sub SetGridNode(node As Integer, grid As Integer)
            Dim n As GsaNode = Rec(Of GsaNode)("NODE", node)
            If n IsNot Nothing Then n.Grid = grid
        End Sub

        ''' <summary>{x, y, z} of a node (number as text) in the current length unit; zeros if missing.</summary>
        Public Function ExtractNodeCoor(node As String) As Double()
            Dim x, y, z As Double
            ExtractNodeCoor(node, x, y, z)
            Return New Double() {x, y, z}
        End Function

        Public Function ExtractNodeCoor(node As String, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
            Dim num As Integer
            Integer.TryParse(If(node, "").Trim(), num)
            Dim n As GsaNode = Rec(Of GsaNode)("NODE", num)
            If n Is Nothing Then
                x = 0 : y = 0 : z = 0
                Return False
            End If
            x = ToCur(n.X, "LENGTH") : y = ToCur(n.Y, "LENGTH") : z = ToCur(n.Z, "LENGTH")
            Return True
        End Function

        ''' <summary>The point on the arc of a curved member (or element): its third topology node,
        ''' else the middle of its ends; current length unit.</summary>
        Public Function ExtractInterMediateNodeCoorOnCurve(entity As String, isMember As Boolean) As Double()
            Dim num As Integer
            Integer.TryParse(If(entity, "").Trim(), num)
            Dim e As GsaEntity = Rec(Of GsaEntity)(If(isMember, "MEMB", "EL"), num)
            If e Is Nothing OrElse e.Topo.Count < 2 Then Return New Double() {0.0, 0.0, 0.0}
            If e.Topo.Count > 2 Then Return ExtractNodeCoor(e.Topo(2).ToString())
            Dim a As Double() = ExtractNodeCoor(e.Topo(0).ToString())
            Dim b As Double() = ExtractNodeCoor(e.Topo(1).ToString())
            Return New Double() {(a(0) + b(0)) / 2, (a(1) + b(1)) / 2, (a(2) + b(2)) / 2}
        End Function

#End Region

    End Class

End Namespace
