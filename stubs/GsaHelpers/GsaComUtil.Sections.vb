' Replacement for Pellenex.Gsa.DotNetHelpers.GsaComUtil: sections, section descriptions, the section
' mapping database (SQLite) and materials.
'
' Descriptions: "CAT%<code>%<name>[%…]" (a catalogue section, e.g. CAT%UB%UB203x133x30%x) and
' "STD%<shape>[(<unit>)]%<dimensions>" (a standard shape; unit mm when none is given), with "%" or
' blanks between the parts. Family files (base names, ".rfa" added by the callers): the catalogue
' code or the shape for framing ("UB", "R"), the same with "-Column" for columns ("UC-Column").
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.SQLite

Namespace Pellenex.Gsa.DotNetHelpers

    Partial Public Class GsaComUtil

        ''' <summary>Standard shapes: per dimension the family parameters it sets (names the export reads).</summary>
        Private Shared ReadOnly s_stdShapes As New Dictionary(Of String, String()) From {
            {"R", {"D h", "T b"}},
            {"RHS", {"D h", "W b", "t", "T"}},
            {"CH", {"D", "W", "t", "T"}},
            {"CHS", {"D", "T"}},
            {"C", {"D b"}},
            {"I", {"D", "W Wt Wb", "t", "T Tt Tb"}},
            {"GI", {"D", "Wt", "Wb", "Tt", "Tb", "t"}}}

        Private Shared ReadOnly s_feetPer As New Dictionary(Of String, Double) From {
            {"mm", 1 / 304.8}, {"cm", 1 / 30.48}, {"m", 1 / 0.3048}, {"in", 1 / 12.0}, {"ft", 1.0}}

#Region "Sections"

        Public Function HighestSection() As Integer
            Return Highest("PROP_SEC")
        End Function

        Public Function SectionExists(num As Integer) As Boolean
            Return Exists("PROP_SEC", num)
        End Function

        ''' <summary>Name, SID, material number and description of a section.</summary>
        Public Function Section(num As Integer, ByRef name As String, ByRef sid As String, ByRef material As Integer,
                                ByRef desc As String) As Boolean
            Dim usage As SectionUsage
            Return Section(num, name, sid, usage, material, desc, "")
        End Function

        ''' <summary>A section with its usage and map mode ("NAME", "DESC" or "").</summary>
        Public Function Section(num As Integer, ByRef name As String, ByRef sid As String, ByRef usage As SectionUsage,
                                ByRef material As Integer, ByRef desc As String, ByRef mapMode As String) As Boolean
            Dim s As GsaSection = Rec(Of GsaSection)("PROP_SEC", num)
            If s Is Nothing Then Return False
            name = s.Name
            sid = s.Sid
            usage = s.Usage
            material = s.Material
            desc = s.Desc
            mapMode = s.MapMode
            Return True
        End Function

        ''' <summary>Writes a section under num (0 = next); the flags set the map mode (NAME wins).</summary>
        Public Function SetSection(num As Integer, name As String, sid As String, usage As SectionUsage, material As Integer,
                                   desc As String, fabrication As String, dim1 As Double, area As Double,
                                   nameMap As Boolean, descMap As Boolean) As Integer
            Return Put("PROP_SEC", num, New GsaSection() With {.Name = If(name, ""), .Sid = BareSid(sid), .Usage = usage,
                .Material = material, .Desc = If(desc, ""), .Fabrication = If(fabrication, ""),
                .Dim1 = ToSI(dim1, "SECTION"), .Area = ToSI(area, "AREA"), .MapMode = MapMode(nameMap, descMap)})
        End Function

        ''' <summary>Sets the SID, usage and map mode of an existing section.</summary>
        Public Sub SetSectionSid(num As Integer, sid As String, usage As SectionUsage, nameMap As Boolean, descMap As Boolean)
            Dim s As GsaSection = Rec(Of GsaSection)("PROP_SEC", num)
            If s Is Nothing Then Return
            s.Sid = BareSid(sid)
            s.Usage = usage
            s.MapMode = MapMode(nameMap, descMap)
        End Sub

        Private Shared Function MapMode(nameMap As Boolean, descMap As Boolean) As String
            Return If(nameMap, "NAME", If(descMap, "DESC", ""))
        End Function

        ''' <summary>
        ''' Classifies a section by the entities of layer entity ("MEMBER" or "EL") that use it: with
        ''' memberType a member's GSA type decides (Column_1D: column, Beam/Arc: framing), else its axis:
        ''' vertical ones follow ver, inclined ones inc (a column when the choice names "Columns",
        ''' otherwise framing, braces included), level ones are framing. Column only: SECT_USE_COLUMN;
        ''' framing only: SECT_USE_BEAM; both: Disabled; none: SECT_USE_UNKNOWN.
        ''' </summary>
        Public Function SectionUsageType(entity As String, sec As Integer, ver As String, inc As String,
                                         memberType As Boolean) As SectionUsage
            Dim isColumn As Boolean = False, isFraming As Boolean = False
            Dim layer As String = If(Table(entity) Is Table("EL"), "EL", "MEMB")
            For Each r As GsaRecord In Table(layer).Values
                Dim e As GsaEntity = DirectCast(r, GsaEntity)
                If e.Prop <> sec Then Continue For
                Dim parts As New List(Of GsaEntity) From {e}
                If e.IsMember AndAlso e.Type = MembType.Explicit Then
                    parts = e.Topo.Select(Function(n) Rec(Of GsaEntity)("EL", n)).Where(Function(x) x IsNot Nothing).ToList()
                End If
                If memberType AndAlso e.IsMember AndAlso e.Type = MembType.Column_1D Then
                    isColumn = True
                ElseIf memberType AndAlso e.IsMember AndAlso (e.Type = MembType.Beam OrElse e.Type = MembType.Arc) Then
                    isFraming = True
                Else
                    For Each p As GsaEntity In parts
                        Dim d As Double() = AxisOf(p)
                        If d Is Nothing Then Continue For
                        Dim choice As String = Nothing
                        If Math.Sqrt(d(0) * d(0) + d(1) * d(1)) <= 0.001 * d(3) Then
                            choice = ver
                        ElseIf Math.Abs(d(2)) > 0.001 * d(3) Then
                            choice = inc
                        End If
                        If If(choice, "").Contains("Columns") Then isColumn = True Else isFraming = True
                    Next
                End If
            Next
            If isColumn AndAlso isFraming Then Return SectionUsage.Disabled
            If isColumn Then Return SectionUsage.SECT_USE_COLUMN
            If isFraming Then Return SectionUsage.SECT_USE_BEAM
            Return SectionUsage.SECT_USE_UNKNOWN
        End Function

#End Region

#Region "Descriptions"

        ''' <summary>A CAT or valid STD description in "%" form, or ""; Match_CheckName also takes a
        ''' catalogue name such as "UB203x133x30" or "305x165x40UB" (giving CAT%UB%UB…).</summary>
        Public Function MatchDescription(text As String, flags As SectionMatch_Flags) As String
            If String.IsNullOrWhiteSpace(text) Then Return ""
            Dim desc As String = NormaliseDesc(text)
            If desc.Length = 0 AndAlso (flags And SectionMatch_Flags.Match_CheckName) <> 0 Then
                Dim t As String = text.Trim()
                Dim m As Match = Regex.Match(t, "^([A-Z]{1,4})\s*(\d+(?:\.\d+)?(?:\s*[xX]\s*\d+(?:\.\d+)?)+)$")
                If m.Success Then Return CatDesc(m.Groups(1).Value, m.Groups(2).Value)
                m = Regex.Match(t, "^(\d+(?:\.\d+)?(?:\s*[xX]\s*\d+(?:\.\d+)?)+)\s*([A-Z]{1,4})$")
                If m.Success Then Return CatDesc(m.Groups(2).Value, m.Groups(1).Value)
            End If
            Return desc
        End Function

        Private Shared Function CatDesc(code As String, dims As String) As String
            Return "CAT%" & code & "%" & code & Regex.Replace(dims, "\s", "").Replace("X", "x")
        End Function

        ''' <summary>Family parameter → value in feet for an STD description (STD%R(mm)%600%300 gives
        ''' D = h = 600 mm, T = b = 300 mm); False for any other.</summary>
        Public Function SectionDimensions(desc As String, ByRef dimensions As SortedList) As Boolean
            Dim shape As String = "", unit As String = "", values As Double() = Nothing
            If Not ParseStd(Tokens(desc), shape, unit, values) Then Return False
            If dimensions Is Nothing Then dimensions = New SortedList()
            Dim names As String() = s_stdShapes(shape)
            Dim toFeet As Double = s_feetPer(If(unit.Length = 0, "mm", unit))
            For i As Integer = 0 To names.Length - 1
                For Each name As String In names(i).Split(" "c)
                    dimensions(name) = values(i) * toFeet
                Next
            Next
            Return True
        End Function

        ''' <summary>SectionToRevitFamily without the suggested flag.</summary>
        Public Function SectionToRevitFamily(desc As String, usage As SectionUsage, ByRef family As String,
                                             ByRef found As Boolean) As String
            Dim suggested As Boolean
            Return SectionToRevitFamily(desc, usage, family, suggested, found)
        End Function

        ''' <summary>The Revit type for a description, its family file base name in family: from the
        ''' mapping table or a catalogue description (found, suggested True), or for an STD one its
        ''' shape's family, to build from SectionDimensions (both False); else "".</summary>
        Public Function SectionToRevitFamily(desc As String, usage As SectionUsage, ByRef family As String,
                                             ByRef suggested As Boolean, ByRef found As Boolean) As String
            family = ""
            suggested = False
            found = False
            Dim typeName As String = MappedType(desc, usage, family)
            If typeName.Length > 0 Then
                suggested = True
                found = True
                Return typeName
            End If
            Dim parts As String() = Tokens(NormaliseDesc(If(desc, "")))
            Dim suffix As String = If(usage = SectionUsage.SECT_USE_COLUMN, "-Column", "")
            If parts.Length >= 3 AndAlso parts(0) = "CAT" Then
                family = parts(1) & suffix
                suggested = True
                found = True
                Return parts(2)
            End If
            Dim shape As String = "", unit As String = "", values As Double() = Nothing
            If ParseStd(parts, shape, unit, values) Then
                family = shape & suffix
                Return shape & String.Join("x", values.Select(Function(v) Num(v)))
            End If
            Return ""
        End Function

        ''' <summary>"%" form of a CAT or valid STD description, else "".</summary>
        Private Shared Function NormaliseDesc(text As String) As String
            Dim parts As String() = Tokens(text)
            If parts.Length >= 3 AndAlso parts(0).ToUpperInvariant() = "CAT" Then
                Return "CAT%" & parts(1).ToUpperInvariant() & "%" & String.Join("%", parts.Skip(2))
            End If
            Dim shape As String = "", unit As String = "", values As Double() = Nothing
            If Not ParseStd(parts, shape, unit, values) Then Return ""
            Return "STD%" & shape & If(unit.Length > 0, "(" & unit & ")", "") & "%" & String.Join("%", values.Select(Function(v) Num(v)))
        End Function

        ''' <summary>Reads "STD", "shape[(unit)]" and the shape's number of positive dimensions.</summary>
        Private Shared Function ParseStd(parts As String(), ByRef shape As String, ByRef unit As String, ByRef values As Double()) As Boolean
            If parts.Length < 3 OrElse parts(0).ToUpperInvariant() <> "STD" Then Return False
            Dim m As Match = Regex.Match(parts(1), "^([A-Za-z]+)(?:\(([A-Za-z]+)\))?$")
            If Not m.Success Then Return False
            shape = m.Groups(1).Value.ToUpperInvariant()
            unit = m.Groups(2).Value.ToLowerInvariant()
            If Not s_stdShapes.ContainsKey(shape) OrElse (unit.Length > 0 AndAlso Not s_feetPer.ContainsKey(unit)) Then Return False
            If parts.Length - 2 <> s_stdShapes(shape).Length Then Return False
            values = New Double(parts.Length - 3) {}
            For i As Integer = 2 To parts.Length - 1
                If Not Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture, values(i - 2)) AndAlso
                   Not Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.CurrentCulture, values(i - 2)) Then Return False
                If values(i - 2) <= 0 Then Return False
            Next
            Return True
        End Function

        Private Shared Function Tokens(text As String) As String()
            Return If(text, "").Split(New Char() {"%"c, " "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Shared Function Num(v As Double) As String
            Return Math.Round(v, 6).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A description for comparing: upper case, blanks, CAT ones cut to three parts.</summary>
        Private Shared Function DescKey(desc As String) As String
            Dim n As String = NormaliseDesc(desc)
            Dim parts As String() = Tokens(If(n.Length > 0, n, desc))
            If parts.Length > 3 AndAlso parts(0).ToUpperInvariant() = "CAT" Then parts = parts.Take(3).ToArray()
            Return String.Join(" ", parts).ToUpperInvariant()
        End Function

#End Region

#Region "Mapping database"

        ''' <summary>The section mapping database (SQLite) beside this assembly, created with empty tables
        ''' GsRvt_Framing and GsRvt_Columns when missing.</summary>
        Public ReadOnly Property MappingPath As String
            Get
                Dim dbPath As String = Path.Combine(Path.GetDirectoryName(GetType(GsaComUtil).Assembly.Location), "mapping.db3")
                If Not File.Exists(dbPath) Then
                    Try
                        Using cn As New SQLiteConnection("Data Source=" & dbPath)
                            cn.Open()
                            For Each t As String In {"GsRvt_Framing", "GsRvt_Columns"}
                                Using cmd As New SQLiteCommand("CREATE TABLE IF NOT EXISTS " & t & " (GSA_Section_Description TEXT PRIMARY KEY, Revit_Family_Type TEXT, Revit_Family TEXT)", cn)
                                    cmd.ExecuteNonQuery()
                                End Using
                            Next
                        End Using
                    Catch ex As Exception
                    End Try
                End If
                Return dbPath
            End Get
        End Property

        ''' <summary>The description the mapping table for usage gives a Revit family type, or "".</summary>
        Public Function RevitFamilyToSection(typeName As String, family As String, usage As SectionUsage) As String
            For Each row As String() In MappingRows(usage)
                If row(1) = typeName AndAlso row(2) = family Then Return row(0).Trim()
            Next
            Return ""
        End Function

        ''' <summary>The type the mapping table for usage gives a description (family in family), or "".</summary>
        Private Function MappedType(desc As String, usage As SectionUsage, ByRef family As String) As String
            If String.IsNullOrWhiteSpace(desc) Then Return ""
            Dim key As String = DescKey(desc)
            For Each row As String() In MappingRows(usage)
                If DescKey(row(0)) = key AndAlso row(1).Length > 0 Then
                    family = row(2)
                    Return row(1)
                End If
            Next
            Return ""
        End Function

        ''' <summary>Rows (description, type, family) of GsRvt_Columns or GsRvt_Framing.</summary>
        Private Function MappingRows(usage As SectionUsage) As List(Of String())
            Dim rows As New List(Of String())
            Dim tableName As String = If(usage = SectionUsage.SECT_USE_COLUMN, "GsRvt_Columns", "GsRvt_Framing")
            Try
                Using cn As New SQLiteConnection("Data Source=" & MappingPath)
                    cn.Open()
                    Using cmd As New SQLiteCommand("SELECT GSA_Section_Description, Revit_Family_Type, Revit_Family FROM " & tableName, cn)
                        Using rd As SQLiteDataReader = cmd.ExecuteReader()
                            While rd.Read()
                                rows.Add({Convert.ToString(rd(0)), Convert.ToString(rd(1)), Convert.ToString(rd(2))})
                            End While
                        End Using
                    End Using
                End Using
            Catch ex As Exception
            End Try
            Return rows
        End Function

#End Region

#Region "Materials"

        Public Function HighestMaterial() As Integer
            Return Highest("MAT")
        End Function

        Public Function MaterialExists(num As Integer) As Boolean
            Return Exists("MAT", num)
        End Function

        Public Function MaterialSid(num As Integer) As String
            Return EntSid("MAT", num)
        End Function

        Public Function MaterialIsIsotropic(num As Integer) As Boolean
            Dim m As GsaMaterial = Rec(Of GsaMaterial)("MAT", num)
            Return m IsNot Nothing AndAlso m.Isotropic
        End Function

        ''' <summary>A material in the current units: name, type code (MT_STEEL, …), SID, then E, nu, G,
        ''' density, alpha, Fy, Fc, minimum yield, minimum tensile strength and damping (%).</summary>
        Public Function Material(num As Integer, ByRef name As String, ByRef typeCode As String, ByRef sid As String,
                                 ByRef e As Double, ByRef nu As Double, ByRef g As Double, ByRef density As Double,
                                 ByRef alpha As Double, ByRef fy As Double, ByRef fc As Double, ByRef minYield As Double,
                                 ByRef minTensile As Double, ByRef damping As Double) As Boolean
            Dim m As GsaMaterial = Rec(Of GsaMaterial)("MAT", num)
            If m Is Nothing Then Return False
            Dim v As Double() = m.Values.Select(Function(x, i) ToCur(x, GsaMaterial.Quantities(i))).ToArray()
            name = m.Name
            typeCode = m.TypeCode
            sid = m.Sid
            e = v(0) : nu = v(1) : g = v(2) : density = v(3) : alpha = v(4)
            fy = v(5) : fc = v(6) : minYield = v(7) : minTensile = v(8) : damping = v(9)
            Return True
        End Function

        ''' <summary>Writes an isotropic material under num (0 = next), values as in Material.</summary>
        Public Function SetMaterial(num As Integer, name As String, sid As String, typeCode As String, e As Double,
                                    nu As Double, g As Double, density As Double, alpha As Double, fy As Double,
                                    fc As Double, minYield As Double, minTensile As Double, damping As Double) As Integer
            Dim m As New GsaMaterial() With {.Name = If(name, ""), .Sid = BareSid(sid), .TypeCode = If(typeCode, "")}
            Dim v As Double() = {e, nu, g, density, alpha, fy, fc, minYield, minTensile, damping}
            For i As Integer = 0 To 9
                m.Values(i) = ToSI(v(i), GsaMaterial.Quantities(i))
            Next
            Return Put("MAT", num, m)
        End Function

#End Region

    End Class

End Namespace
