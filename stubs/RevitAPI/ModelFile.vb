' Stand-in for the host's API (Revit): the model file that a document is opened from and saved to.
'
' The model file (.rvt) is plain text, one record a line; a family file (.rfa) has the same form
' and holds one Family with its FamilySymbols (and the Materials they use).
'   Kind key=value key=value ...
' A value with spaces, quotes or backslashes is written in double quotes, with \" \\ and \n inside.
' Blank lines and lines starting with # are skipped. Lengths are in feet, angles in radians,
' material values in the host's internal units. Points are (x,y,z); curves are Line(p0)(p1) or
' Arc(p0)(p1)(a point on the arc between them); outlines are the corners of a closed loop, (p)(p)...
' Records may come in any order; elements refer to others by Id.
'   Document   Units=Metric|Imperial
'   Binding    Guid= Name= Type=Text Visible=1 Modifiable=1 Categories=OST_A,OST_B  (a shared parameter bound to categories)
'   Category   Name=OST_...  Material=<id>                      (a category's default material)
'   Level      Id= UniqueId= Name= Elevation=
'   Grid       Id= Name= Curve=Line(..)(..)|Arc(..)(..)(..)
'   BasePoint  Id= East= North= Elevation=
'   Material   Id= Name= Asset=<PropertySetElement id>
'   PropertySetElement Id= Name= Class=Metal|Concrete|Generic Behavior=Isotropic E= Nu= G= Density= Alpha= Damping= Fy= Fu= Fc=
'   Family     Id= Name= Category=OST_StructuralFraming|OST_StructuralColumns
'   FamilySymbol Id= Family=<id> Name= [Active=0]
'   FamilyInstance Id= Symbol=<id> Structural=Beam|Brace|Column Level=<id> Curve=..|Point=(..) [Rotation=]
'              [Material=<id>] [Offset0=(..) Offset1=(..)] [Link0=(..) Link1=(..)]   (analytical offsets, rigid links)
'   FloorType  Id= Name= P:FLOOR_ATTR_DEFAULT_THICKNESS_PARAM=
'   Floor      Id= Type=<id> Level=<id> Outline=(..)(..)(..) P:FLOOR_PARAM_IS_STRUCTURAL=1
'   WallType   Id= Name= Kind=Basic|Curtain|Stacked P:WALL_ATTR_WIDTH_PARAM=
'   Wall       Id= Type=<id> Level=<id> Curve=Line(..)(..) Height= Usage=NonBearing|Bearing
'   AreaLoad   Id= Outline=(..)(..)(..)
'   LineLoad   Id= Curve=Line(..)(..)
' Parameters of any element are "P:key=value", of its analytical model "A:key=value". The key is a
' BuiltInParameter name (e.g. P:ALL_MODEL_MARK, P:STRUCTURAL_MATERIAL_PARAM=<material id>,
' P:FAMILY_TOP_LEVEL_PARAM=<level id>, A:STRUCTURAL_START_RELEASE_ROTATION=1), a shared parameter
' GUID, or a family parameter name (P:b=0.5 P:h=1.0 P:GsaShape=R); a family parameter whose value
' is a number holds a Double, else text. UniqueId is made from the Id when it is left out.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Autodesk.Revit.DB

    ''' <summary>
    ''' One line of a model file: its kind and its fields in order.
    ''' </summary>
    Friend Class Record
        Public ReadOnly Kind As String
        Public ReadOnly Fields As New Dictionary(Of String, String)

        Public Sub New(ByVal kind As String)
            Me.Kind = kind
        End Sub

        ''' <summary>The field's text, Nothing when absent.</summary>
        Default Public Property Item(ByVal key As String) As String
            Get
                Dim v As String = Nothing
                Fields.TryGetValue(key, v)
                Return v
            End Get
            Set(ByVal value As String)
                Fields(key) = value
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Item("Name")
            End Get
        End Property

        Public Function Number(ByVal key As String) As Double
            Return If(Item(key) Is Nothing, 0.0, Double.Parse(Item(key), CultureInfo.InvariantCulture))
        End Function

        Public Function Point(ByVal key As String) As XYZ
            Return Curve.ParsePoints(Item(key))(0)
        End Function

        ''' <summary>A vector written as (x,y,z), or one number for all three.</summary>
        Public Function Vector(ByVal key As String) As XYZ
            If Item(key) IsNot Nothing AndAlso Item(key).StartsWith("(") Then Return Point(key)
            Dim n As Double = Number(key)
            Return New XYZ(n, n, n)
        End Function

        Public Sub SetVector(ByVal key As String, ByVal v As XYZ)
            Item(key) = If(v.X = v.Y AndAlso v.Y = v.Z, XYZ.Num(v.X), v.Format())
        End Sub

        ''' <summary>Reads "Kind key=value ..." into a record.</summary>
        Public Shared Function Parse(ByVal line As String) As Record
            Dim i As Integer = 0
            Dim r As New Record(ReadToken(line, i, " "c))
            Do
                While i < line.Length AndAlso Char.IsWhiteSpace(line(i))
                    i += 1
                End While
                If i >= line.Length Then Exit Do
                Dim key As String = ReadToken(line, i, "="c)
                If i >= line.Length Then Throw New InvalidDataException("No value for '" & key & "' in: " & line)
                i += 1
                r(key) = ReadToken(line, i, " "c)
            Loop
            Return r
        End Function

        ''' <summary>Reads a bare token up to stop or white space, or a quoted one.</summary>
        Private Shared Function ReadToken(ByVal line As String, ByRef i As Integer, ByVal stopChar As Char) As String
            Dim sb As New StringBuilder()
            If i < line.Length AndAlso line(i) = """"c Then
                i += 1
                While i < line.Length AndAlso line(i) <> """"c
                    If line(i) = "\"c AndAlso i + 1 < line.Length Then
                        i += 1
                        sb.Append(If(line(i) = "n"c, ControlChars.Lf, line(i)))
                    Else
                        sb.Append(line(i))
                    End If
                    i += 1
                End While
                i += 1
                Return sb.ToString()
            End If
            While i < line.Length AndAlso line(i) <> stopChar AndAlso Not Char.IsWhiteSpace(line(i))
                sb.Append(line(i))
                i += 1
            End While
            Return sb.ToString()
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder(Kind)
            For Each kv As KeyValuePair(Of String, String) In Fields
                sb.Append(" "c).Append(kv.Key).Append("="c)
                If kv.Value = "" OrElse kv.Value.IndexOfAny(New Char() {" "c, ControlChars.Tab, """"c, "\"c, ControlChars.Lf, ControlChars.Cr}) >= 0 Then
                    sb.Append(""""c).Append(kv.Value.Replace("\", "\\").Replace("""", "\""").Replace(ControlChars.Lf, "\n").Replace(ControlChars.Cr, "")).Append(""""c)
                Else
                    sb.Append(kv.Value)
                End If
            Next
            Return sb.ToString()
        End Function
    End Class

    Partial Public Class Document

        ''' <summary>Opens a document from its model file.</summary>
        Public Shared Function OpenModel(ByVal path As String) As Document
            Dim doc As New Document()
            doc.m_path = IO.Path.GetFullPath(path)
            doc.ReadLines(File.ReadAllLines(path))
            ' Every project has a base point; a model file that names none gets one at the origin.
            If Not doc.OfType(Of BasePoint)().Any() Then
                Dim bp As New BasePoint()
                doc.AddElement(bp)
                bp.Setup()
            End If
            Return doc
        End Function

        ''' <summary>Writes the document back to the model file it was opened from.</summary>
        Public Sub SaveModel()
            File.WriteAllLines(m_path, WriteLines())
        End Sub

        Friend Shared Function ReadRecords(ByVal path As String) As List(Of Record)
            Return ParseLines(File.ReadAllLines(path))
        End Function

        Private Shared Function ParseLines(ByVal lines As IEnumerable(Of String)) As List(Of Record)
            Return lines.Where(Function(l) l.Trim() <> "" AndAlso Not l.TrimStart().StartsWith("#")).Select(Function(l) Record.Parse(l.Trim())).ToList()
        End Function

        ''' <summary>The whole document as model-file lines.</summary>
        Friend Function WriteLines() As List(Of String)
            Dim records As New List(Of Record)
            Dim head As New Record("Document")
            head("Units") = If(m_units = DisplayUnit.IMPERIAL, "Imperial", "Metric")
            records.Add(head)
            For Each kv As KeyValuePair(Of ExternalDefinition, Binding) In m_bindings.m_items
                Dim b As New Record("Binding")
                b("Guid") = kv.Key.GUID.ToString()
                b("Name") = kv.Key.Name
                b("Type") = kv.Key.ParameterType.ToString()
                b("Visible") = If(kv.Key.m_visible, "1", "0")
                b("Modifiable") = If(kv.Key.m_modifiable, "1", "0")
                b("Categories") = String.Join(",", kv.Value.m_categories.m_items.Select(Function(c) c.BuiltIn.ToString()))
                records.Add(b)
            Next
            For Each c As Category In m_settings.Categories.Known.Where(Function(k) k.m_material IsNot Nothing)
                Dim cr As New Record("Category")
                cr("Name") = c.BuiltIn.ToString()
                cr("Material") = c.m_material.Id.ToString()
                records.Add(cr)
            Next
            records.AddRange(m_elements.Select(Function(e) e.ToRecord()))
            Return records.Select(Function(r) r.ToString()).ToList()
        End Function

        ''' <summary>Replaces the whole document by the one the lines describe.</summary>
        Friend Sub ReadLines(ByVal lines As IEnumerable(Of String))
            m_elements.Clear()
            m_byId.Clear()
            m_byUid.Clear()
            m_nextId = 1
            m_settings = New Settings()
            m_bindings = New BindingMap(Me)
            Dim records As List(Of Record) = ParseLines(lines)
            LoadRecords(records.Where(Function(r) Not {"Document", "Binding", "Category"}.Contains(r.Kind)).ToList(), Nothing)
            For Each r As Record In records
                Select Case r.Kind
                    Case "Document"
                        m_units = If(String.Equals(r("Units"), "Imperial", StringComparison.OrdinalIgnoreCase), DisplayUnit.IMPERIAL, DisplayUnit.METRIC)
                    Case "Binding"
                        Dim def As New ExternalDefinition(r.Name, CType([Enum].Parse(GetType(ParameterType), If(r("Type"), "Text")), ParameterType), New Guid(r("Guid")), r("Visible") <> "0", r("Modifiable") <> "0")
                        Dim cats As New CategorySet()
                        For Each c As String In r("Categories").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                            cats.Insert(m_settings.Categories.Item(CType([Enum].Parse(GetType(BuiltInCategory), c.Trim()), BuiltInCategory)))
                        Next
                        m_bindings.m_items.Add(New KeyValuePair(Of ExternalDefinition, Binding)(def, New InstanceBinding(cats)))
                    Case "Category"
                        m_settings.Categories.Item(CType([Enum].Parse(GetType(BuiltInCategory), r.Name), BuiltInCategory)).m_material = TryCast(GetElement(New ElementId(CInt(r("Material")))), Material)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Adds the elements of records. With no idMap they keep the ids of the file; otherwise each
        ''' gets a new id, and the file's ids are mapped to the new ones in idMap.
        ''' </summary>
        Friend Sub LoadRecords(ByVal records As List(Of Record), ByVal idMap As Dictionary(Of String, ElementId))
            Dim made As New List(Of KeyValuePair(Of Record, Element))
            ' Records with an id come first, so that those without one take ids left free.
            For Each r As Record In records.OrderBy(Function(x) If(x("Id") Is Nothing, 1, 0))
                Dim e As Element = Element.Make(r.Kind)
                If idMap Is Nothing Then
                    Dim id As Integer = If(r("Id") Is Nothing, 0, Integer.Parse(r("Id"), CultureInfo.InvariantCulture))
                    AddElement(e, id, If(r("UniqueId"), If(id > 0, "00000000-0000-0000-0000-" & id.ToString("x12"), Nothing)))
                Else
                    AddElement(e)
                    If r("Id") IsNot Nothing Then idMap(r("Id")) = e.Id
                End If
                made.Add(New KeyValuePair(Of Record, Element)(r, e))
            Next
            Dim resolve As Func(Of String, ElementId) =
                Function(text)
                    Dim id As ElementId = Nothing
                    If idMap Is Nothing Then Return New ElementId(Integer.Parse(text, CultureInfo.InvariantCulture))
                    If idMap.TryGetValue(text, id) Then Return id
                    Return ElementId.InvalidElementId
                End Function
            ' Types, levels and materials are set up before the elements placed with them.
            For Each kv As KeyValuePair(Of Record, Element) In made.OrderBy(Function(x) If(TypeOf x.Value Is FamilyInstance OrElse TypeOf x.Value Is HostObject, 1, 0))
                kv.Value.Load(kv.Key, resolve)
            Next
        End Sub
    End Class

End Namespace
