' Replacement for the analysis model that Pellenex.Gsa.DotNetHelpers reaches through the analysis
' program: the records held in memory and the plain text file (.gwb) they are read from and saved to.
'
' File format: one record a line, fields separated by commas; a field holding a comma, a quote or
' outer blanks is written in double quotes (inner quote doubled). Blank lines, lines starting with
' "!" and unreadable lines are skipped. Lists inside a field (topology, lines, offsets) are separated
' by blanks. Trailing fields may be left out (defaults 0, "" or NONE).
'
'   UNIT_DATA,quantity,unit[,units per SI unit]    LENGTH and SECTION (m, mm, cm, ft, in), STRESS
'        (Pa, kPa, MPa, GPa), MASS (kg, t, lb), TEMP (°C, K, °F); other names need the factor.
'        Defaults: LENGTH m, SECTION mm, the rest SI.
'   SID,model sid                                   e.g. {RVT:{filename:a.rvt}{layer:design}{units:metric}}
'   NODE,num,x,y,z[,grid plane]                     LENGTH
'   MEMB,num,name,prop,type,mat,topo,orient node,beta°,release 0,release 1,offset 0,offset 1,radius,sid
'        type NONE|BEAM|COLUMN|ARC|EXPLICIT, mat NONE|STEEL|CONCRETE; an ARC's third node lies on
'        the arc; an EXPLICIT member's topology lists its elements. Offsets "x y z" and radius: LENGTH
'   EL,num,prop,topo,orient node,beta°,release 0,release 1,offset 0,offset 1,DUMMY or blank,sid
'   PROP_SEC,num,name,material,description,usage,map mode,fabrication,dim1,area,sid
'        usage UNKNOWN|BEAM|COLUMN|BRACE|AREA|DISABLED, map mode NAME|DESC|blank,
'        dim1 in SECTION, area in SECTION²
'   PROP_2D,num,name,SLAB|WALL,thickness (LENGTH)
'   MAT,num,name,type code,E,nu,G,density,alpha,Fy,Fc,min yield,min tensile,damping %,ISO|ANISO,sid
'        stresses in STRESS, density in MASS/LENGTH³, alpha per TEMP
'   GRID_PLANE,num,name,type,elevation,elevation text,calc method,value,axis,tolerance,sid
'   GRID_LINE,num,name,LINE|ARC,x,y,length|radius,theta1°,theta2°,sid
'        a LINE starts at x,y and runs length along theta1; an ARC has centre x,y and runs from
'        theta1 to theta2
'   LINE,num,node 1,node 2,node on arc (0 = straight),value
'   AREA,num,2D property,lines,sid
'   LIST,num,name,MEMBER|ELEMENT,definition           definition like "1 2 5 to 8"
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Pellenex.Gsa.DotNetHelpers

    ''' <summary>A unit set: for each quantity its unit name and the number of units in one SI unit.</summary>
    Friend Class GsaUnits
        Private ReadOnly m_names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_factors As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

        Private Shared ReadOnly s_known As New Dictionary(Of String, Double) From {
            {"m", 1.0}, {"mm", 1000.0}, {"cm", 100.0}, {"ft", 1.0 / 0.3048}, {"in", 1.0 / 0.0254},
            {"Pa", 1.0}, {"N/m²", 1.0}, {"kPa", 0.001}, {"MPa", 0.000001}, {"GPa", 0.000000001},
            {"kg", 1.0}, {"t", 0.001}, {"lb", 1.0 / 0.45359237}, {"°C", 1.0}, {"K", 1.0}, {"°F", 1.8}}

        ''' <summary>Metric model units: lengths in m, sections in mm.</summary>
        Public Shared Function Metric() As GsaUnits
            Dim u As New GsaUnits()
            u.SetUnit("LENGTH", "m")
            u.SetUnit("SECTION", "mm")
            Return u
        End Function

        ''' <summary>Imperial model units: lengths in ft, sections in in.</summary>
        Public Shared Function Imperial() As GsaUnits
            Dim u As GsaUnits = Metric()
            u.SetUnit("LENGTH", "ft")
            u.SetUnit("SECTION", "in")
            Return u
        End Function

        Public Function Clone() As GsaUnits
            Dim u As New GsaUnits()
            For Each q As String In m_names.Keys
                u.SetUnit(q, m_names(q), m_factors(q))
            Next
            Return u
        End Function

        ''' <summary>Sets a quantity's unit; without a factor a known name's (else 1).</summary>
        Public Sub SetUnit(quantity As String, name As String, Optional factor As Double = Double.NaN)
            If Double.IsNaN(factor) OrElse factor <= 0 Then
                If Not s_known.TryGetValue(name, factor) Then factor = 1.0
            End If
            m_names(quantity) = name
            m_factors(quantity) = factor
        End Sub

        ''' <summary>Applies the fields of a UNIT_DATA record.</summary>
        Public Sub SetUnit(fields As String())
            If fields.Length < 3 Then Return
            Dim factor As Double = Double.NaN
            If fields.Length > 3 Then Double.TryParse(fields(3), NumberStyles.Float, CultureInfo.InvariantCulture, factor)
            SetUnit(fields(1).Trim(), fields(2).Trim(), factor)
        End Sub

        ''' <summary>Units per SI unit of a quantity; DENSITY, ALPHA and AREA are derived.</summary>
        Public Function Factor(quantity As String) As Double
            Select Case quantity
                Case Nothing, ""
                    Return 1.0
                Case "DENSITY"
                    Return Factor("MASS") / Math.Pow(Factor("LENGTH"), 3)
                Case "ALPHA"
                    Return 1.0 / Factor("TEMP")
                Case "AREA"
                    Return Math.Pow(Factor("SECTION"), 2)
            End Select
            Dim f As Double
            If m_factors.TryGetValue(quantity, f) Then Return f
            Return 1.0
        End Function

        ''' <summary>The UNIT_DATA records of this set.</summary>
        Public Iterator Function Records() As IEnumerable(Of String())
            For Each q As String In m_names.Keys
                Dim known As Double
                If s_known.TryGetValue(m_names(q), known) AndAlso known = m_factors(q) Then
                    Yield New String() {"UNIT_DATA", q, m_names(q)}
                Else
                    Yield New String() {"UNIT_DATA", q, m_names(q), m_factors(q).ToString("R", CultureInfo.InvariantCulture)}
                End If
            Next
        End Function
    End Class

    ''' <summary>Reads the fields of a record in turn, file units to SI.</summary>
    Friend Class GsaFieldReader
        Private ReadOnly m_fields As String()
        Private ReadOnly m_units As GsaUnits
        Private m_pos As Integer

        Public Sub New(fields As String(), start As Integer, units As GsaUnits)
            m_fields = fields
            m_pos = start
            m_units = units
        End Sub

        Public Function Str() As String
            m_pos += 1
            If m_pos - 1 < m_fields.Length Then Return m_fields(m_pos - 1)
            Return ""
        End Function

        Public Function Int() As Integer
            Dim v As Integer
            Integer.TryParse(Str().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, v)
            Return v
        End Function

        Public Function Dbl(Optional quantity As String = Nothing) As Double
            Return ToDouble(Str()) / m_units.Factor(quantity)
        End Function

        Public Function Ints() As List(Of Integer)
            Dim list As New List(Of Integer)
            For Each s As String In Str().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim v As Integer
                If Integer.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then list.Add(v)
            Next
            Return list
        End Function

        Public Function Vec(quantity As String) As Double()
            Dim v As Double() = {0.0, 0.0, 0.0}
            Dim parts As String() = Str().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To Math.Min(2, parts.Length - 1)
                v(i) = ToDouble(parts(i)) / m_units.Factor(quantity)
            Next
            Return v
        End Function

        Private Shared Function ToDouble(s As String) As Double
            Dim v As Double
            Double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v)
            Return v
        End Function
    End Class

    ''' <summary>Collects the fields of a record, SI to file units.</summary>
    Friend Class GsaFieldWriter
        Private ReadOnly m_units As GsaUnits
        Public ReadOnly Fields As New List(Of String)

        Public Sub New(units As GsaUnits)
            m_units = units
        End Sub

        Public Sub Str(value As String)
            Fields.Add(If(value, ""))
        End Sub

        Public Sub Int(value As Integer)
            Fields.Add(value.ToString(CultureInfo.InvariantCulture))
        End Sub

        Public Sub Dbl(value As Double, Optional quantity As String = Nothing)
            Fields.Add(Num(value * m_units.Factor(quantity)))
        End Sub

        Public Sub Ints(values As IEnumerable(Of Integer))
            Fields.Add(String.Join(" ", values.Select(Function(v) v.ToString(CultureInfo.InvariantCulture))))
        End Sub

        Public Sub Vec(values As Double(), quantity As String)
            Dim f As Double = m_units.Factor(quantity)
            Fields.Add(String.Join(" ", values.Select(Function(v) Num(v * f))))
        End Sub

        Private Shared Function Num(v As Double) As String
            Return v.ToString("G15", CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>One numbered record of the model; values are held in SI units.</summary>
    Friend MustInherit Class GsaRecord
        Public Sid As String = ""
        Public MustOverride Sub Read(r As GsaFieldReader)
        Public MustOverride Sub Write(w As GsaFieldWriter)

        ''' <summary>An empty record of the table named by a record keyword, or Nothing.</summary>
        Public Shared Function Create(keyword As String) As GsaRecord
            Select Case keyword
                Case "NODE" : Return New GsaNode()
                Case "MEMB" : Return New GsaEntity() With {.IsMember = True}
                Case "EL" : Return New GsaEntity()
                Case "PROP_SEC" : Return New GsaSection()
                Case "PROP_2D" : Return New GsaProp2d()
                Case "MAT" : Return New GsaMaterial()
                Case "GRID_PLANE" : Return New GsaGridPlane()
                Case "GRID_LINE" : Return New GsaGridLine()
                Case "LINE" : Return New GsaLine()
                Case "AREA" : Return New GsaArea()
                Case "LIST" : Return New GsaList()
            End Select
            Return Nothing
        End Function

        Protected Shared Function WordIndex(words As String(), word As String) As Integer
            For i As Integer = 0 To words.Length - 1
                If String.Equals(words(i), word.Trim(), StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return 0
        End Function
    End Class

    ''' <summary>A node (NODE).</summary>
    Friend Class GsaNode
        Inherits GsaRecord
        Public X, Y, Z As Double
        Public Grid As Integer

        Public Overrides Sub Read(r As GsaFieldReader)
            X = r.Dbl("LENGTH") : Y = r.Dbl("LENGTH") : Z = r.Dbl("LENGTH") : Grid = r.Int()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Dbl(X, "LENGTH") : w.Dbl(Y, "LENGTH") : w.Dbl(Z, "LENGTH") : w.Int(Grid)
        End Sub
    End Class

    ''' <summary>A member (MEMB) or a 1D element (EL).</summary>
    Friend Class GsaEntity
        Inherits GsaRecord
        Public Shared ReadOnly TypeWords As String() = {"NONE", "BEAM", "COLUMN", "ARC", "EXPLICIT"}
        Public Shared ReadOnly MatWords As String() = {"NONE", "STEEL", "CONCRETE"}
        Public IsMember As Boolean
        Public Name As String = ""
        Public Prop As Integer
        Public Type As GsaComUtil.MembType
        Public Mat As GsaComUtil.MembMat
        Public Topo As New List(Of Integer)
        Public OrientNode As Integer
        Public Beta As Double
        Public Release0 As String = ""
        Public Release1 As String = ""
        Public Offset0 As Double() = {0.0, 0.0, 0.0}
        Public Offset1 As Double() = {0.0, 0.0, 0.0}
        Public Radius As Double
        Public Dummy As String = ""

        Public Overrides Sub Read(r As GsaFieldReader)
            If IsMember Then
                Name = r.Str() : Prop = r.Int()
                Type = CType(WordIndex(TypeWords, r.Str()), GsaComUtil.MembType)
                Mat = CType(WordIndex(MatWords, r.Str()), GsaComUtil.MembMat)
            Else
                Prop = r.Int()
            End If
            Topo = r.Ints() : OrientNode = r.Int() : Beta = r.Dbl()
            Release0 = r.Str() : Release1 = r.Str()
            Offset0 = r.Vec("LENGTH") : Offset1 = r.Vec("LENGTH")
            If IsMember Then Radius = r.Dbl("LENGTH") Else Dummy = r.Str().Trim().ToUpperInvariant()
            Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            If IsMember Then
                w.Str(Name) : w.Int(Prop) : w.Str(TypeWords(Type)) : w.Str(MatWords(Mat))
            Else
                w.Int(Prop)
            End If
            w.Ints(Topo) : w.Int(OrientNode) : w.Dbl(Beta)
            w.Str(Release0) : w.Str(Release1)
            w.Vec(Offset0, "LENGTH") : w.Vec(Offset1, "LENGTH")
            If IsMember Then w.Dbl(Radius, "LENGTH") Else w.Str(Dummy)
            w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A beam section (PROP_SEC).</summary>
    Friend Class GsaSection
        Inherits GsaRecord
        Public Shared ReadOnly UsageWords As String() = {"UNKNOWN", "BEAM", "COLUMN", "BRACE", "AREA", "DISABLED"}
        Public Name As String = ""
        Public Material As Integer
        Public Desc As String = ""
        Public Usage As GsaComUtil.SectionUsage
        Public MapMode As String = ""
        Public Fabrication As String = ""
        Public Dim1 As Double
        Public Area As Double

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : Material = r.Int() : Desc = r.Str()
            Usage = CType(WordIndex(UsageWords, r.Str()), GsaComUtil.SectionUsage)
            MapMode = r.Str().Trim().ToUpperInvariant() : Fabrication = r.Str()
            Dim1 = r.Dbl("SECTION") : Area = r.Dbl("AREA") : Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Int(Material) : w.Str(Desc) : w.Str(UsageWords(Usage))
            w.Str(MapMode) : w.Str(Fabrication) : w.Dbl(Dim1, "SECTION") : w.Dbl(Area, "AREA") : w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A 2D element property (PROP_2D).</summary>
    Friend Class GsaProp2d
        Inherits GsaRecord
        Public Shared ReadOnly TypeWords As String() = {"SLAB", "WALL"}
        Public Name As String = ""
        Public Type As GsaComUtil.ElemType
        Public Thickness As Double

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : Type = CType(WordIndex(TypeWords, r.Str()), GsaComUtil.ElemType) : Thickness = r.Dbl("LENGTH")
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Str(TypeWords(Type)) : w.Dbl(Thickness, "LENGTH")
        End Sub
    End Class

    ''' <summary>A material (MAT): E, nu, G, density, alpha, Fy, Fc, min yield, min tensile, damping.</summary>
    Friend Class GsaMaterial
        Inherits GsaRecord
        Public Shared ReadOnly Quantities As String() = {"STRESS", "", "STRESS", "DENSITY", "ALPHA", "STRESS", "STRESS", "STRESS", "STRESS", ""}
        Public Name As String = ""
        Public TypeCode As String = ""
        Public Values(9) As Double
        Public Isotropic As Boolean = True

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : TypeCode = r.Str()
            For i As Integer = 0 To 9
                Values(i) = r.Dbl(Quantities(i))
            Next
            Isotropic = Not r.Str().Trim().Equals("ANISO", StringComparison.OrdinalIgnoreCase)
            Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Str(TypeCode)
            For i As Integer = 0 To 9
                w.Dbl(Values(i), Quantities(i))
            Next
            w.Str(If(Isotropic, "ISO", "ANISO")) : w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A grid plane (GRID_PLANE).</summary>
    Friend Class GsaGridPlane
        Inherits GsaRecord
        Public Name As String = ""
        Public Type As Integer
        Public Elevation As Double
        Public ElevText As String = ""
        Public CalcMethod As String = ""
        Public Value As Double
        Public Axis As Integer
        Public Tolerance As Double

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : Type = r.Int() : Elevation = r.Dbl("LENGTH") : ElevText = r.Str()
            CalcMethod = r.Str() : Value = r.Dbl() : Axis = r.Int() : Tolerance = r.Dbl("LENGTH") : Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Int(Type) : w.Dbl(Elevation, "LENGTH") : w.Str(ElevText)
            w.Str(CalcMethod) : w.Dbl(Value) : w.Int(Axis) : w.Dbl(Tolerance, "LENGTH") : w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A grid line (GRID_LINE): a straight line or an arc.</summary>
    Friend Class GsaGridLine
        Inherits GsaRecord
        Public Name As String = ""
        Public IsArc As Boolean
        Public X, Y, Length, Theta1, Theta2 As Double

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : IsArc = r.Str().Trim().Equals("ARC", StringComparison.OrdinalIgnoreCase)
            X = r.Dbl("LENGTH") : Y = r.Dbl("LENGTH") : Length = r.Dbl("LENGTH")
            Theta1 = r.Dbl() : Theta2 = r.Dbl() : Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Str(If(IsArc, "ARC", "LINE"))
            w.Dbl(X, "LENGTH") : w.Dbl(Y, "LENGTH") : w.Dbl(Length, "LENGTH")
            w.Dbl(Theta1) : w.Dbl(Theta2) : w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A line between nodes (LINE), with an optional node on the arc.</summary>
    Friend Class GsaLine
        Inherits GsaRecord
        Public Node1, Node2, Node3 As Integer
        Public Value As Double

        Public Overrides Sub Read(r As GsaFieldReader)
            Node1 = r.Int() : Node2 = r.Int() : Node3 = r.Int() : Value = r.Dbl()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Int(Node1) : w.Int(Node2) : w.Int(Node3) : w.Dbl(Value)
        End Sub
    End Class

    ''' <summary>An area bounded by a loop of lines (AREA).</summary>
    Friend Class GsaArea
        Inherits GsaRecord
        Public Prop As Integer
        Public Lines As New List(Of Integer)

        Public Overrides Sub Read(r As GsaFieldReader)
            Prop = r.Int() : Lines = r.Ints() : Sid = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Int(Prop) : w.Ints(Lines) : w.Str(Sid)
        End Sub
    End Class

    ''' <summary>A named list of entities (LIST).</summary>
    Friend Class GsaList
        Inherits GsaRecord
        Public Name As String = ""
        Public Type As String = ""
        Public Definition As String = ""

        Public Overrides Sub Read(r As GsaFieldReader)
            Name = r.Str() : Type = r.Str().Trim().ToUpperInvariant() : Definition = r.Str()
        End Sub

        Public Overrides Sub Write(w As GsaFieldWriter)
            w.Str(Name) : w.Str(Type) : w.Str(Definition)
        End Sub
    End Class

    ''' <summary>The analysis model: numbered record tables, the model SID and the model's units.</summary>
    Friend Class GsaModel
        Private Shared ReadOnly s_order As String() = {"MAT", "PROP_SEC", "PROP_2D", "NODE", "GRID_PLANE", "GRID_LINE", "MEMB", "EL", "LINE", "AREA", "LIST"}
        Public ModelSid As String = ""
        Public Units As GsaUnits = GsaUnits.Metric()
        Private ReadOnly m_tables As New Dictionary(Of String, SortedList(Of Integer, GsaRecord))(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            For Each key As String In s_order
                m_tables(key) = New SortedList(Of Integer, GsaRecord)
            Next
        End Sub

        ''' <summary>The table of a record keyword (also "MEMBER", "ELEMENT"), or Nothing.</summary>
        Public Function Table(keyword As String) As SortedList(Of Integer, GsaRecord)
            Dim key As String = If(keyword, "").Trim().ToUpperInvariant()
            If key = "MEMBER" Then key = "MEMB"
            If key = "ELEMENT" Then key = "EL"
            Dim t As SortedList(Of Integer, GsaRecord) = Nothing
            m_tables.TryGetValue(key, t)
            Return t
        End Function

        ''' <summary>Reads a model file, its UNIT_DATA records first.</summary>
        Public Shared Function Load(path As String) As GsaModel
            Dim model As New GsaModel()
            Dim records As New List(Of String())
            For Each line As String In File.ReadAllLines(path, Encoding.UTF8)
                If line.Trim().Length = 0 OrElse line.TrimStart().StartsWith("!") Then Continue For
                Dim fields As String() = SplitRecord(line)
                fields(0) = fields(0).Trim().ToUpperInvariant()
                If fields(0) = "UNIT_DATA" Then model.Units.SetUnit(fields) Else records.Add(fields)
            Next
            For Each fields As String() In records
                If fields(0) = "SID" Then
                    If fields.Length > 1 Then model.ModelSid = fields(1)
                    Continue For
                End If
                Dim rec As GsaRecord = GsaRecord.Create(fields(0))
                Dim num As Integer
                If rec Is Nothing OrElse fields.Length < 2 OrElse Not Integer.TryParse(fields(1).Trim(), num) OrElse num < 1 Then Continue For
                rec.Read(New GsaFieldReader(fields, 2, model.Units))
                model.Table(fields(0))(num) = rec
            Next
            Return model
        End Function

        ''' <summary>Writes the model in its own units.</summary>
        Public Sub Save(path As String)
            Dim sb As New StringBuilder()
            sb.AppendLine("! Analysis model written by the Pellenex.Gsa.DotNetHelpers replacement")
            For Each fields As String() In Units.Records()
                sb.AppendLine(JoinRecord(fields))
            Next
            If Not String.IsNullOrEmpty(ModelSid) Then sb.AppendLine(JoinRecord(New String() {"SID", ModelSid}))
            For Each key As String In s_order
                For Each kv As KeyValuePair(Of Integer, GsaRecord) In m_tables(key)
                    Dim w As New GsaFieldWriter(Units)
                    w.Str(key)
                    w.Int(kv.Key)
                    kv.Value.Write(w)
                    sb.AppendLine(JoinRecord(w.Fields.ToArray()))
                Next
            Next
            File.WriteAllText(path, sb.ToString(), New UTF8Encoding(False))
        End Sub

        ''' <summary>Splits a record line on commas outside double quotes.</summary>
        Public Shared Function SplitRecord(line As String) As String()
            Dim fields As New List(Of String)
            Dim sb As New StringBuilder()
            Dim quoted As Boolean = False
            Dim i As Integer = 0
            While i < line.Length
                Dim c As Char = line(i)
                If quoted Then
                    If c = """"c AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                        sb.Append(c)
                        i += 1
                    ElseIf c = """"c Then
                        quoted = False
                    Else
                        sb.Append(c)
                    End If
                ElseIf c = """"c AndAlso sb.ToString().Trim().Length = 0 Then
                    sb.Clear()
                    quoted = True
                ElseIf c = ","c Then
                    fields.Add(sb.ToString())
                    sb.Clear()
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            fields.Add(sb.ToString())
            Return fields.ToArray()
        End Function

        Private Shared Function JoinRecord(fields As String()) As String
            Return String.Join(",", fields.Select(
                Function(f)
                    f = f.Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
                    Return If(f.IndexOfAny(New Char() {","c, """"c}) >= 0 OrElse f.Trim() <> f, """" & f.Replace("""", """""") & """", f)
                End Function))
        End Function
    End Class

End Namespace
