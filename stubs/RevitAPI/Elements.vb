' Stand-in for the host's API (Revit): the kinds of element a structural model holds.
Imports System.Globalization
Imports Autodesk.Revit.DB.Structure

Namespace Autodesk.Revit.DB

    ''' <summary>The kind of a wall type.</summary>
    Public Enum WallKind
        Basic
        Curtain
        Stacked
    End Enum

    ''' <summary>How a structural material behaves.</summary>
    Public Enum StructuralBehavior
        Isotropic
        Orthotropic
    End Enum

    ''' <summary>The class of a structural material.</summary>
    Public Enum StructuralAssetClass
        Generic
        Metal
        Concrete
    End Enum

    ''' <summary>
    ''' Anything in a document: it has an id, a UniqueId, a name, maybe a category, a level, a
    ''' location and parameters. Changing it needs an open transaction.
    ''' </summary>
    Public Class Element
        Private m_doc As Document
        Private m_id As ElementId = ElementId.InvalidElementId
        Private m_uniqueId As String = ""
        Friend m_name As String = ""
        Friend m_levelId As ElementId = ElementId.InvalidElementId
        Friend m_location As Location
        Friend ReadOnly m_params As New Dictionary(Of String, DB.Parameter)

        Friend Sub New()
        End Sub

        Friend Sub Attach(ByVal doc As Document, ByVal id As ElementId, ByVal uniqueId As String)
            m_doc = doc
            m_id = id
            m_uniqueId = uniqueId
        End Sub

        Public Overridable ReadOnly Property Document As Document
            Get
                Return m_doc
            End Get
        End Property

        Public ReadOnly Property Id As ElementId
            Get
                Return m_id
            End Get
        End Property

        Public ReadOnly Property UniqueId As String
            Get
                Return m_uniqueId
            End Get
        End Property

        ''' <summary>The name; setting a name that its kind must keep unique and is taken throws.</summary>
        Public Overridable Property Name As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                Document.CheckModifiable()
                If Document.Elements.Any(Function(e) e IsNot Me AndAlso e.Name = value AndAlso SameNameSpace(e)) Then
                    Throw New ArgumentException("The name '" & value & "' is already in use.")
                End If
                m_name = value
            End Set
        End Property

        ''' <summary>True when the other element may not share this one's name.</summary>
        Friend Overridable Function SameNameSpace(ByVal other As Element) As Boolean
            Return False
        End Function

        Friend Overridable ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.INVALID
            End Get
        End Property

        Public ReadOnly Property Category As Category
            Get
                Return Document.Settings.Categories.Item(CategoryKey)
            End Get
        End Property

        Public ReadOnly Property Location As Location
            Get
                Return m_location
            End Get
        End Property

        Public ReadOnly Property LevelId As ElementId
            Get
                Return m_levelId
            End Get
        End Property

        ''' <summary>The built-in parameter, or Nothing when this element has none such.</summary>
        Public ReadOnly Property Parameter(ByVal parameterId As BuiltInParameter) As DB.Parameter
            Get
                Dim p As DB.Parameter = Nothing
                m_params.TryGetValue(BuiltIns.Canonical(parameterId).ToString(), p)
                Return p
            End Get
        End Property

        ''' <summary>The shared parameter, present when it is bound to this element's category or was given a value.</summary>
        Public ReadOnly Property Parameter(ByVal guid As Guid) As DB.Parameter
            Get
                Dim p As DB.Parameter = Nothing
                If m_params.TryGetValue(guid.ToString(), p) Then Return p
                If TypeOf Me Is ElementType OrElse Document Is Nothing Then Return Nothing
                Dim def As ExternalDefinition = Document.ParameterBindings.FindFor(guid, Category)
                If def Is Nothing Then Return Nothing
                Return AddParam(guid.ToString(), def, StorageType.String, Nothing)
            End Get
        End Property

        Public ReadOnly Property Parameters As ParameterSet
            Get
                If Document IsNot Nothing Then
                    For Each kv As KeyValuePair(Of ExternalDefinition, Binding) In Document.ParameterBindings.m_items
                        Dim p As DB.Parameter = Parameter(kv.Key.GUID)
                    Next
                End If
                Return New ParameterSet(m_params.Values)
            End Get
        End Property

        Public Overridable Function GetAnalyticalModel() As AnalyticalModel
            Return Nothing
        End Function

        ''' <summary>The elevation of a level, 0 when the id is not a level.</summary>
        Friend Function LevelElevation(ByVal id As ElementId) As Double
            Dim lvl As Level = TryCast(Document.GetElement(id), Level)
            Return If(lvl Is Nothing, 0.0, lvl.Elevation)
        End Function

        ''' <summary>True when deleting e must delete this element too.</summary>
        Friend Overridable Function DependsOn(ByVal e As Element) As Boolean
            Return m_levelId = e.Id
        End Function

        Friend Overridable Sub MoveBy(ByVal v As XYZ)
            If m_location IsNot Nothing Then m_location.Transform(Function(p) p + v, 0)
        End Sub

        Friend Function AddParam(ByVal bip As BuiltInParameter, ByVal value As Object, Optional ByVal isReadOnly As Boolean = False,
                                 Optional ByVal getter As Func(Of Object) = Nothing, Optional ByVal setter As Action(Of Object) = Nothing) As DB.Parameter
            Return AddParam(bip.ToString(), BuiltIns.DefinitionOf(bip), BuiltIns.StorageOf(bip), value, isReadOnly, getter, setter)
        End Function

        Friend Function AddParam(ByVal key As String, ByVal def As Definition, ByVal storage As StorageType, ByVal value As Object, Optional ByVal isReadOnly As Boolean = False,
                                 Optional ByVal getter As Func(Of Object) = Nothing, Optional ByVal setter As Action(Of Object) = Nothing) As DB.Parameter
            Dim p As New DB.Parameter(Me, def, storage, value, isReadOnly, getter, setter)
            m_params(key) = p
            Return p
        End Function

        ''' <summary>Declares the built-in parameters of this kind, once its fields are known.</summary>
        Friend Overridable Sub Setup()
        End Sub

        Friend Overridable Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
        End Sub

        Friend Overridable Sub WriteFields(ByVal r As Record)
        End Sub

        ''' <summary>The element a record's field refers to; throws when there is none of that kind.</summary>
        Friend Function Ref(Of T As Element)(ByVal r As Record, ByVal key As String, ByVal resolve As Func(Of String, ElementId)) As T
            Dim e As T = If(r(key) Is Nothing, Nothing, TryCast(Document.GetElement(resolve(r(key))), T))
            If e Is Nothing Then Throw New IO.InvalidDataException(r.Kind & " " & r("Id") & ": " & key & " must name a " & GetType(T).Name & ".")
            Return e
        End Function

        ''' <summary>Sets the element from a model-file record.</summary>
        Friend Sub Load(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            If r("Name") IsNot Nothing Then m_name = r("Name")
            If r("Level") IsNot Nothing Then m_levelId = resolve(r("Level"))
            ReadFields(r, resolve)
            Setup()
            ApplyParams(r, resolve)
        End Sub

        ''' <summary>Sets the parameter values of a record: "P:" on this element, "A:" on its analytical model.</summary>
        Friend Sub ApplyParams(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            For Each kv As KeyValuePair(Of String, String) In r.Fields
                If kv.Key.StartsWith("P:") Then
                    ParamFor(kv.Key.Substring(2), kv.Value).Parse(kv.Value, resolve)
                ElseIf kv.Key.StartsWith("A:") AndAlso GetAnalyticalModel() IsNot Nothing Then
                    GetAnalyticalModel().ParamFor(kv.Key.Substring(2), kv.Value).Parse(kv.Value, resolve)
                End If
            Next
        End Sub

        ''' <summary>The parameter a model-file key names (built-in name, GUID or family parameter name), added when missing.</summary>
        Friend Function ParamFor(ByVal key As String, ByVal value As String) As DB.Parameter
            Dim bip As BuiltInParameter
            Dim g As Guid
            Dim p As DB.Parameter
            If [Enum].TryParse(key, bip) AndAlso Not IsNumeric(key) Then
                p = Parameter(bip)
                If p Is Nothing Then p = AddParam(BuiltIns.Canonical(bip), Nothing)
            ElseIf Guid.TryParse(key, g) Then
                p = Parameter(g)
                If p Is Nothing Then p = AddParam(g.ToString(), New ExternalDefinition(key, ParameterType.Text, g, True, True), StorageType.String, Nothing)
            ElseIf Not m_params.TryGetValue(key, p) Then
                Dim d As Double
                Dim isNumber As Boolean = Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, d)
                p = AddParam(key, New Definition(key, BuiltInParameterGroup.INVALID, If(isNumber, ParameterType.Number, ParameterType.Text)), If(isNumber, StorageType.Double, StorageType.String), Nothing)
            End If
            Return p
        End Function

        ''' <summary>The model-file record of this element.</summary>
        Friend Function ToRecord() As Record
            Dim r As New Record(Me.GetType().Name)
            r("Id") = m_id.IntegerValue.ToString(CultureInfo.InvariantCulture)
            r("UniqueId") = m_uniqueId
            If m_name <> "" Then r("Name") = m_name
            If m_levelId <> ElementId.InvalidElementId Then r("Level") = m_levelId.ToString()
            WriteFields(r)
            WriteParams(r, "P:")
            If GetAnalyticalModel() IsNot Nothing Then GetAnalyticalModel().WriteParams(r, "A:")
            Return r
        End Function

        Private Sub WriteParams(ByVal r As Record, ByVal prefix As String)
            For Each kv As KeyValuePair(Of String, DB.Parameter) In m_params
                Dim text As String = kv.Value.Format()
                If Not kv.Value.IsDerived AndAlso text IsNot Nothing AndAlso Not kv.Value.IsDefault Then r(prefix & kv.Key) = text
            Next
        End Sub

        ''' <summary>A new, empty element of the kind a model-file record names.</summary>
        Friend Shared Function Make(ByVal kind As String) As Element
            Select Case kind
                Case "Level" : Return New Level()
                Case "Grid" : Return New Grid()
                Case "BasePoint" : Return New BasePoint()
                Case "Family" : Return New Family()
                Case "FamilySymbol" : Return New FamilySymbol()
                Case "FamilyInstance" : Return New FamilyInstance()
                Case "FloorType" : Return New FloorType()
                Case "Floor" : Return New Floor()
                Case "WallType" : Return New WallType()
                Case "Wall" : Return New Wall()
                Case "Material" : Return New Material()
                Case "PropertySetElement" : Return New PropertySetElement()
                Case "AreaLoad" : Return New AreaLoad()
                Case "LineLoad" : Return New LineLoad()
            End Select
            Throw New IO.InvalidDataException("Unknown kind of element '" & kind & "'.")
        End Function
    End Class

    ''' <summary>
    ''' A named horizontal plane at an elevation.
    ''' </summary>
    Public Class Level
        Inherits Element
        Friend m_elevation As Double

        Public ReadOnly Property Elevation As Double
            Get
                Return m_elevation
            End Get
        End Property

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Levels
            End Get
        End Property

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return TypeOf other Is Level
        End Function

        ''' <summary>Moves the level up or down; what is placed on it goes along, slanted columns by the ends attached to it.</summary>
        Friend Overrides Sub MoveBy(ByVal v As XYZ)
            m_elevation += v.Z
            Dim up As New XYZ(0, 0, v.Z)
            For Each e As Element In Document.Elements.ToList()
                Dim fi As FamilyInstance = TryCast(e, FamilyInstance)
                If fi IsNot Nothing AndAlso fi.IsSlantedColumn Then
                    fi.ShiftEnds(Id, up)
                ElseIf e.m_levelId = Id AndAlso Not (fi IsNot Nothing AndAlso fi.StructuralType = StructuralType.Column) Then
                    e.MoveBy(up)
                End If
            Next
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_elevation = r.Number("Elevation")
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Elevation") = XYZ.Num(m_elevation)
        End Sub
    End Class

    ''' <summary>
    ''' A grid line, straight or an arc, in plan.
    ''' </summary>
    Public Class Grid
        Inherits Element

        Public ReadOnly Property Curve As Curve
            Get
                Return CType(m_location, LocationCurve).Curve
            End Get
        End Property

        Public ReadOnly Property IsCurved As Boolean
            Get
                Return TypeOf Curve Is Arc
            End Get
        End Property

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Grids
            End Get
        End Property

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return TypeOf other Is Grid
        End Function

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_location = New LocationCurve(Me, DB.Curve.Parse(r("Curve")))
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Curve") = Curve.Format()
        End Sub
    End Class

    ''' <summary>
    ''' The project base point: its east-west, north-south and elevation values.
    ''' </summary>
    Public Class BasePoint
        Inherits Element
        Private ReadOnly m_values(2) As Double

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_ProjectBasePoint
            End Get
        End Property

        Friend Overrides Sub Setup()
            Dim bips As BuiltInParameter() = {BuiltInParameter.BASEPOINT_EASTWEST_PARAM, BuiltInParameter.BASEPOINT_NORTHSOUTH_PARAM, BuiltInParameter.BASEPOINT_ELEVATION_PARAM}
            For i As Integer = 0 To 2
                Dim k As Integer = i
                AddParam(bips(k), Nothing, False, Function() m_values(k), Sub(v) m_values(k) = CDbl(v))
            Next
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_values(0) = r.Number("East")
            m_values(1) = r.Number("North")
            m_values(2) = r.Number("Elevation")
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("East") = XYZ.Num(m_values(0))
            r("North") = XYZ.Num(m_values(1))
            r("Elevation") = XYZ.Num(m_values(2))
        End Sub
    End Class

    ''' <summary>
    ''' A loadable family: a named set of types of one category.
    ''' </summary>
    Public Class Family
        Inherits Element
        Friend m_familyCategory As BuiltInCategory = BuiltInCategory.INVALID

        ''' <summary>The ids of this family's types.</summary>
        Public Function GetFamilySymbolIds() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(Document.OfType(Of FamilySymbol)().Where(Function(s) s.Family Is Me).Select(Function(s) s.Id))
        End Function

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return TypeOf other Is Family
        End Function

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_familyCategory = CType([Enum].Parse(GetType(BuiltInCategory), r("Category")), BuiltInCategory)
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Category") = m_familyCategory.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' A type of element: a family type, floor type or wall type.
    ''' </summary>
    Public Class ElementType
        Inherits Element

        Friend Overrides Sub Setup()
            AddParam(BuiltInParameter.ALL_MODEL_TYPE_NAME, Nothing, True, Function() Name)
            AddParam(BuiltInParameter.ALL_MODEL_MARK, Nothing)
            AddParam(BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS, Nothing)
            AddParam(BuiltInParameter.ALL_MODEL_DESCRIPTION, Nothing)
        End Sub

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return other.GetType() Is Me.GetType()
        End Function

        ''' <summary>A copy of this type under a new name, with the same parameter values.</summary>
        Public Function Duplicate(ByVal name As String) As ElementType
            Document.CheckModifiable()
            Dim r As Record = ToRecord()
            r.Fields.Remove("UniqueId")
            r("Name") = name
            Dim copy As Element = Make(r.Kind)
            copy.m_name = name
            CType(copy, ElementType).CopyOwner(Me)
            If Document.Elements.Any(Function(e) e.Name = name AndAlso copy.SameNameSpace(e)) Then
                Throw New ArgumentException("The name '" & name & "' is already in use.")
            End If
            Document.AddElement(copy)
            copy.Load(r, Function(t) New ElementId(Integer.Parse(t, CultureInfo.InvariantCulture)))
            Return CType(copy, ElementType)
        End Function

        Friend Overridable Sub CopyOwner(ByVal source As ElementType)
        End Sub
    End Class

    ''' <summary>
    ''' A type of a family, with the family's parameters (section dimensions and the like).
    ''' </summary>
    Public Class FamilySymbol
        Inherits ElementType
        Friend m_family As Family
        Friend m_active As Boolean = True

        Public ReadOnly Property Family As Family
            Get
                Return m_family
            End Get
        End Property

        Public ReadOnly Property FamilyName As String
            Get
                Return m_family.Name
            End Get
        End Property

        ''' <summary>Only active types can be placed.</summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                Return m_active
            End Get
        End Property

        Public Sub Activate()
            Document.CheckModifiable()
            m_active = True
        End Sub

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return If(m_family Is Nothing, BuiltInCategory.INVALID, m_family.m_familyCategory)
            End Get
        End Property

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return TypeOf other Is FamilySymbol AndAlso CType(other, FamilySymbol).m_family Is m_family
        End Function

        Friend Overrides Function DependsOn(ByVal e As Element) As Boolean
            Return e Is m_family
        End Function

        Friend Overrides Sub CopyOwner(ByVal source As ElementType)
            m_family = CType(source, FamilySymbol).m_family
        End Sub

        Friend Overrides Sub Setup()
            MyBase.Setup()
            AddParam(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM, ElementId.InvalidElementId)
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_family = Ref(Of Family)(r, "Family", resolve)
            m_active = r("Active") <> "0"
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Family") = m_family.Id.ToString()
            If Not m_active Then r("Active") = "0"
        End Sub
    End Class

    ''' <summary>
    ''' A placed family type: a beam, brace or column, by a point or along a curve, with its
    ''' analytical model.
    ''' </summary>
    Public Class FamilyInstance
        Inherits Element
        Friend m_symbol As FamilySymbol
        Friend m_structuralType As StructuralType = StructuralType.NonStructural
        Friend m_materialId As ElementId = ElementId.InvalidElementId
        Friend m_analytical As AnalyticalModel
        ''' <summary>Analytical offsets and rigid-link vectors at the start (0) and end (1).</summary>
        Friend ReadOnly m_offsets() As XYZ = {New XYZ(), New XYZ()}
        Friend ReadOnly m_links() As XYZ = {New XYZ(), New XYZ()}

        Public Property Symbol As FamilySymbol
            Get
                Return m_symbol
            End Get
            Set(ByVal value As FamilySymbol)
                Document.CheckModifiable()
                If value.CategoryKey <> m_symbol.CategoryKey Then Throw New ArgumentException("The type is not of the instance's category.")
                m_symbol = value
            End Set
        End Property

        Public Overrides Property Name As String
            Get
                Return m_symbol.Name
            End Get
            Set(ByVal value As String)
                Throw New InvalidOperationException("An instance takes its type's name.")
            End Set
        End Property

        Public ReadOnly Property StructuralType As StructuralType
            Get
                Return m_structuralType
            End Get
        End Property

        ''' <summary>A column placed along a curve.</summary>
        Public ReadOnly Property IsSlantedColumn As Boolean
            Get
                Return m_structuralType = StructuralType.Column AndAlso TypeOf m_location Is LocationCurve
            End Get
        End Property

        ''' <summary>The instance's own structural material, else its type's.</summary>
        Public ReadOnly Property StructuralMaterialId As ElementId
            Get
                If m_materialId <> ElementId.InvalidElementId Then Return m_materialId
                Return m_symbol.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM).AsElementId()
            End Get
        End Property

        ''' <summary>Told from the class of the structural material's asset.</summary>
        Public ReadOnly Property StructuralMaterialType As StructuralMaterialType
            Get
                Dim mat As Material = TryCast(Document.GetElement(StructuralMaterialId), Material)
                Dim asset As StructuralAsset = If(mat Is Nothing, Nothing, mat.Asset)
                If asset Is Nothing Then Return StructuralMaterialType.Undefined
                Select Case asset.StructuralAssetClass
                    Case StructuralAssetClass.Metal : Return StructuralMaterialType.Steel
                    Case StructuralAssetClass.Concrete : Return StructuralMaterialType.Concrete
                End Select
                Return StructuralMaterialType.Other
            End Get
        End Property

        Public Overrides Function GetAnalyticalModel() As AnalyticalModel
            Return m_analytical
        End Function

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return If(m_symbol Is Nothing, BuiltInCategory.INVALID, m_symbol.CategoryKey)
            End Get
        End Property

        Friend Overrides Function DependsOn(ByVal e As Element) As Boolean
            Return e Is m_symbol OrElse MyBase.DependsOn(e)
        End Function

        ''' <summary>
        ''' The analytical curve: the location curve, or for a column placed by a point the
        ''' vertical line from base level plus base offset to top level plus top offset.
        ''' </summary>
        Friend Function AnalyticalCurve() As Curve
            Dim lc As LocationCurve = TryCast(m_location, LocationCurve)
            If lc IsNot Nothing Then Return lc.Curve
            Dim p As XYZ = CType(m_location, LocationPoint).Point
            Dim bottom As Double = LevelElevation(m_levelId) + Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM).AsDouble()
            Dim top As Double = LevelElevation(Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).AsElementId()) + Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM).AsDouble()
            Try
                Return Line.CreateBound(New XYZ(p.X, p.Y, bottom), New XYZ(p.X, p.Y, top))
            Catch ex As ArgumentException
                Return Nothing
            End Try
        End Function

        Friend Overrides Sub Setup()
            AddParam(BuiltInParameter.ALL_MODEL_MARK, Nothing)
            AddParam(BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS, Nothing)
            AddParam(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM, Nothing, False, Function() StructuralMaterialId, Sub(v) m_materialId = CType(v, ElementId))
            If m_structuralType = StructuralType.NonStructural Then Return
            m_analytical = New AnalyticalModel(Me)
            AddParam(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE, 0.0)
            Dim onCurve As Boolean = TypeOf m_location Is LocationCurve
            Dim levelOf As Func(Of BuiltInParameter, Func(Of ElementId)) = Function(b) Function() Parameter(b).AsElementId()
            If m_structuralType = StructuralType.Column Then
                AddParam(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, Nothing, False, Function() m_levelId, Sub(v) m_levelId = CType(v, ElementId))
                AddParam(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, m_levelId).AlwaysWritten()
                AddParam(BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, If(onCurve, 2, 0))
                If onCurve Then
                    EndParam(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, 0, levelOf(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM))
                    EndParam(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, 1, levelOf(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM))
                Else
                    Dim baseOffset As Double = CType(m_location, LocationPoint).Point.Z - LevelElevation(m_levelId)
                    AddParam(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, baseOffset).AlwaysWritten()
                    AddParam(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, baseOffset + 10.0).AlwaysWritten()
                End If
            ElseIf onCurve Then
                AddParam(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, Nothing, False, Function() m_levelId, Sub(v) m_levelId = CType(v, ElementId))
                If m_structuralType = StructuralType.Brace Then
                    AddParam(BuiltInParameter.STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE, m_levelId).AlwaysWritten()
                    AddParam(BuiltInParameter.STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE, m_levelId).AlwaysWritten()
                    EndParam(BuiltInParameter.STRUCTURAL_ATTACHMENT_START_VALUE_ELEVATION, 0, levelOf(BuiltInParameter.STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE))
                    EndParam(BuiltInParameter.STRUCTURAL_ATTACHMENT_END_VALUE_ELEVATION, 1, levelOf(BuiltInParameter.STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE))
                Else
                    EndParam(BuiltInParameter.STRUCTURAL_BEAM_END0_ELEVATION, 0, levelOf(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM))
                    EndParam(BuiltInParameter.STRUCTURAL_BEAM_END1_ELEVATION, 1, levelOf(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM))
                End If
            End If
        End Sub

        ''' <summary>A height of a curve end above a level; setting it moves that end up or down.</summary>
        Private Sub EndParam(ByVal bip As BuiltInParameter, ByVal index As Integer, ByVal level As Func(Of ElementId))
            Dim lc As LocationCurve = CType(m_location, LocationCurve)
            AddParam(bip, Nothing, False,
                     Function() lc.m_curve.GetEndPoint(index).Z - LevelElevation(level()),
                     Sub(v)
                         Dim p As XYZ = lc.m_curve.GetEndPoint(index)
                         lc.m_curve = lc.m_curve.WithEnd(index, New XYZ(p.X, p.Y, LevelElevation(level()) + CDbl(v)))
                     End Sub)
        End Sub

        ''' <summary>Moves the ends of a slanted column that are attached to the level.</summary>
        Friend Sub ShiftEnds(ByVal levelId As ElementId, ByVal up As XYZ)
            Dim lc As LocationCurve = CType(m_location, LocationCurve)
            If m_levelId = levelId Then lc.m_curve = lc.m_curve.WithEnd(0, lc.m_curve.GetEndPoint(0) + up)
            If Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).AsElementId() = levelId Then lc.m_curve = lc.m_curve.WithEnd(1, lc.m_curve.GetEndPoint(1) + up)
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_symbol = Ref(Of FamilySymbol)(r, "Symbol", resolve)
            If r("Structural") IsNot Nothing Then m_structuralType = CType([Enum].Parse(GetType(StructuralType), r("Structural")), StructuralType)
            If r("Material") IsNot Nothing Then m_materialId = resolve(r("Material"))
            If r("Curve") IsNot Nothing Then
                m_location = New LocationCurve(Me, Curve.Parse(r("Curve")))
            Else
                m_location = New LocationPoint(Me, r.Point("Point")) With {.m_rotation = r.Number("Rotation")}
            End If
            Dim keys As String() = {"Offset0", "Offset1", "Link0", "Link1"}
            For i As Integer = 0 To 3
                If r(keys(i)) IsNot Nothing Then
                    If i < 2 Then m_offsets(i) = r.Point(keys(i)) Else m_links(i - 2) = r.Point(keys(i))
                End If
            Next
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Symbol") = m_symbol.Id.ToString()
            r("Structural") = m_structuralType.ToString()
            If m_materialId <> ElementId.InvalidElementId Then r("Material") = m_materialId.ToString()
            Dim lp As LocationPoint = TryCast(m_location, LocationPoint)
            If lp Is Nothing Then
                r("Curve") = CType(m_location, LocationCurve).Curve.Format()
            Else
                r("Point") = lp.Point.Format()
                If lp.Rotation <> 0 Then r("Rotation") = XYZ.Num(lp.Rotation)
            End If
            Dim vectors As XYZ() = {m_offsets(0), m_offsets(1), m_links(0), m_links(1)}
            Dim keys As String() = {"Offset0", "Offset1", "Link0", "Link1"}
            For i As Integer = 0 To 3
                If vectors(i).GetLength() > 0 Then r(keys(i)) = vectors(i).Format()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' An element that hosts others: floors and walls.
    ''' </summary>
    Public MustInherit Class HostObject
        Inherits Element
        Friend m_type As ElementType
        Friend m_analytical As AnalyticalModel

        Public Overrides Property Name As String
            Get
                Return m_type.Name
            End Get
            Set(ByVal value As String)
                Throw New InvalidOperationException("A floor or wall takes its type's name.")
            End Set
        End Property

        ''' <summary>The closed outline of the analytical model, corner by corner.</summary>
        Friend MustOverride Function Outline() As IList(Of XYZ)

        Friend Overrides Function DependsOn(ByVal e As Element) As Boolean
            Return e Is m_type OrElse MyBase.DependsOn(e)
        End Function

        Friend Overrides Sub Setup()
            m_analytical = New AnalyticalModel(Me)
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_type = Ref(Of ElementType)(r, "Type", resolve)
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Type") = m_type.Id.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' A floor or slab with a closed outline; structural when FLOOR_PARAM_IS_STRUCTURAL is 1.
    ''' </summary>
    Public Class Floor
        Inherits HostObject
        Friend m_outline As New List(Of XYZ)

        Public ReadOnly Property FloorType As FloorType
            Get
                Return CType(m_type, FloorType)
            End Get
        End Property

        ''' <summary>Only structural floors have an analytical model.</summary>
        Public Overrides Function GetAnalyticalModel() As AnalyticalModel
            Return If(Parameter(BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL).AsInteger() = 1, m_analytical, Nothing)
        End Function

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Floors
            End Get
        End Property

        Friend Overrides Function Outline() As IList(Of XYZ)
            Return m_outline
        End Function

        Friend Overrides Sub MoveBy(ByVal v As XYZ)
            m_outline = m_outline.Select(Function(p) p + v).ToList()
        End Sub

        Friend Overrides Sub Setup()
            MyBase.Setup()
            AddParam(BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL, 0)
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            MyBase.ReadFields(r, resolve)
            m_outline = Curve.ParsePoints(r("Outline"))
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            MyBase.WriteFields(r)
            r("Outline") = String.Concat(m_outline.Select(Function(p) p.Format()))
        End Sub
    End Class

    ''' <summary>
    ''' A wall along a base curve with a height; structural unless its usage is NonBearing.
    ''' </summary>
    Public Class Wall
        Inherits HostObject
        Friend m_height As Double
        Friend m_usage As StructuralWallUsage = StructuralWallUsage.NonBearing

        Public ReadOnly Property WallType As WallType
            Get
                Return CType(m_type, WallType)
            End Get
        End Property

        Public ReadOnly Property StructuralUsage As StructuralWallUsage
            Get
                Return m_usage
            End Get
        End Property

        ''' <summary>Only structural walls have an analytical model.</summary>
        Public Overrides Function GetAnalyticalModel() As AnalyticalModel
            Return If(m_usage = StructuralWallUsage.NonBearing, Nothing, m_analytical)
        End Function

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Walls
            End Get
        End Property

        Friend Overrides Function Outline() As IList(Of XYZ)
            Dim c As Curve = CType(m_location, LocationCurve).Curve
            Dim up As New XYZ(0, 0, m_height)
            Return New List(Of XYZ) From {c.GetEndPoint(0), c.GetEndPoint(1), c.GetEndPoint(1) + up, c.GetEndPoint(0) + up}
        End Function

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            MyBase.ReadFields(r, resolve)
            m_location = New LocationCurve(Me, Curve.Parse(r("Curve")))
            m_height = r.Number("Height")
            If r("Usage") IsNot Nothing Then m_usage = CType([Enum].Parse(GetType(StructuralWallUsage), r("Usage")), StructuralWallUsage)
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            MyBase.WriteFields(r)
            r("Curve") = CType(m_location, LocationCurve).Curve.Format()
            r("Height") = XYZ.Num(m_height)
            r("Usage") = m_usage.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' A floor type; its thickness is FLOOR_ATTR_DEFAULT_THICKNESS_PARAM.
    ''' </summary>
    Public Class FloorType
        Inherits ElementType

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Floors
            End Get
        End Property

        Friend Overrides Sub Setup()
            MyBase.Setup()
            AddParam(BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM, 0.0, True)
        End Sub
    End Class

    ''' <summary>
    ''' A wall type; its width is WALL_ATTR_WIDTH_PARAM.
    ''' </summary>
    Public Class WallType
        Inherits ElementType
        Friend m_kind As WallKind = WallKind.Basic

        Public ReadOnly Property Kind As WallKind
            Get
                Return m_kind
            End Get
        End Property

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_Walls
            End Get
        End Property

        Friend Overrides Sub Setup()
            MyBase.Setup()
            AddParam(BuiltInParameter.WALL_ATTR_WIDTH_PARAM, 0.0, True)
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            If r("Kind") IsNot Nothing Then m_kind = CType([Enum].Parse(GetType(WallKind), r("Kind")), WallKind)
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Kind") = m_kind.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' A material; its physical parameters read and write its structural asset.
    ''' </summary>
    Public Class Material
        Inherits Element
        Friend m_assetId As ElementId = ElementId.InvalidElementId

        ''' <summary>The id of the PropertySetElement holding the structural asset.</summary>
        Public ReadOnly Property StructuralAssetId As ElementId
            Get
                Return m_assetId
            End Get
        End Property

        Friend ReadOnly Property Asset As StructuralAsset
            Get
                Dim pse As PropertySetElement = TryCast(Document.GetElement(m_assetId), PropertySetElement)
                Return If(pse Is Nothing, Nothing, pse.GetStructuralAsset())
            End Get
        End Property

        Friend Overrides Function SameNameSpace(ByVal other As Element) As Boolean
            Return TypeOf other Is Material
        End Function

        Friend Overrides Sub Setup()
            If m_assetId = ElementId.InvalidElementId Then Return
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1, Nothing, False, Function() Asset.YoungModulus.X, Sub(v) Asset.YoungModulus = Asset.Scaled(CDbl(v)))
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1, Nothing, False, Function() Asset.PoissonRatio.X, Sub(v) Asset.PoissonRatio = Asset.Scaled(CDbl(v)))
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1, Nothing, False, Function() Asset.ShearModulus.X, Sub(v) Asset.ShearModulus = Asset.Scaled(CDbl(v)))
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1, Nothing, False, Function() Asset.ThermalExpansionCoefficient.X, Sub(v) Asset.ThermalExpansionCoefficient = Asset.Scaled(CDbl(v)))
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT, Nothing, False, Function() Asset.Density, Sub(v) Asset.Density = CDbl(v))
            AddParam(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS, Nothing, False, Function() Asset.MinimumYieldStress, Sub(v) Asset.MinimumYieldStress = CDbl(v))
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            If r("Asset") IsNot Nothing Then m_assetId = resolve(r("Asset"))
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            If m_assetId <> ElementId.InvalidElementId Then r("Asset") = m_assetId.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' Holds a structural asset.
    ''' </summary>
    Public Class PropertySetElement
        Inherits Element
        Private ReadOnly m_asset As New StructuralAsset()

        Public Function GetStructuralAsset() As StructuralAsset
            Return m_asset
        End Function

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            With m_asset
                If r("Class") IsNot Nothing Then .StructuralAssetClass = CType([Enum].Parse(GetType(StructuralAssetClass), r("Class")), StructuralAssetClass)
                If r("Behavior") IsNot Nothing Then .Behavior = CType([Enum].Parse(GetType(StructuralBehavior), r("Behavior")), StructuralBehavior)
                .YoungModulus = r.Vector("E")
                .PoissonRatio = r.Vector("Nu")
                .ShearModulus = r.Vector("G")
                .ThermalExpansionCoefficient = r.Vector("Alpha")
                .Density = r.Number("Density")
                .DampingRatio = r.Number("Damping")
                .MinimumYieldStress = r.Number("Fy")
                .MinimumTensileStrength = r.Number("Fu")
                .ConcreteCompression = r.Number("Fc")
            End With
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            With m_asset
                r("Class") = .StructuralAssetClass.ToString()
                r("Behavior") = .Behavior.ToString()
                r.SetVector("E", .YoungModulus)
                r.SetVector("Nu", .PoissonRatio)
                r.SetVector("G", .ShearModulus)
                r.SetVector("Alpha", .ThermalExpansionCoefficient)
                r("Density") = XYZ.Num(.Density)
                r("Damping") = XYZ.Num(.DampingRatio)
                r("Fy") = XYZ.Num(.MinimumYieldStress)
                r("Fu") = XYZ.Num(.MinimumTensileStrength)
                r("Fc") = XYZ.Num(.ConcreteCompression)
            End With
        End Sub
    End Class

    ''' <summary>
    ''' The structural values of a material, in the host's internal units; direction-dependent
    ''' values are vectors (equal components for an isotropic material).
    ''' </summary>
    Public Class StructuralAsset
        Public Property Behavior As StructuralBehavior = StructuralBehavior.Isotropic
        Public Property StructuralAssetClass As StructuralAssetClass = StructuralAssetClass.Generic
        Public Property YoungModulus As New XYZ()
        Public Property PoissonRatio As New XYZ()
        Public Property ShearModulus As New XYZ()
        Public Property ThermalExpansionCoefficient As New XYZ()
        Public Property Density As Double
        Public Property DampingRatio As Double
        Public Property MinimumYieldStress As Double
        Public Property MinimumTensileStrength As Double
        Public Property ConcreteCompression As Double

        ''' <summary>The vector of a value: all three components for an isotropic material.</summary>
        Friend Function Scaled(ByVal v As Double) As XYZ
            Return New XYZ(v, v, v)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Structure

    ''' <summary>The structural role of a family instance.</summary>
    Public Enum StructuralType
        NonStructural
        Beam
        Brace
        Column
    End Enum

    ''' <summary>The material kind of a structural member.</summary>
    Public Enum StructuralMaterialType
        Undefined
        Steel
        Concrete
        PrecastConcrete
        Other
    End Enum

    ''' <summary>The structural usage of a wall.</summary>
    Public Enum StructuralWallUsage
        NonBearing
        Bearing
    End Enum

    ''' <summary>Which analytical curves are asked for.</summary>
    Public Enum AnalyticalCurveType
        ActiveCurves
    End Enum

    ''' <summary>An end of an analytical element.</summary>
    Public Enum AnalyticalElementSelector
        StartOrBottom
        EndOrTop
    End Enum

    ''' <summary>A part of an analytical curve.</summary>
    Public Enum AnalyticalCurveSelector
        WholeCurve
        StartPoint
        EndPoint
    End Enum

    ''' <summary>
    ''' Picks a curve of an analytical model and a part of it.
    ''' </summary>
    Public Class AnalyticalModelSelector
        Public Sub New(ByVal curve As Curve)
            Me.Curve = curve
        End Sub

        Public Property Curve As Curve
        Public Property CurveSelector As AnalyticalCurveSelector = AnalyticalCurveSelector.WholeCurve
    End Class

    ''' <summary>
    ''' The analytical model of a member (one curve, with end offsets, rigid links and end
    ''' releases) or of a floor or wall (its closed outline).
    ''' </summary>
    Public Class AnalyticalModel
        Inherits Element
        Private ReadOnly m_host As Element

        Friend Sub New(ByVal host As Element)
            m_host = host
            If Not TypeOf host Is FamilyInstance Then Return
            For Each bip As BuiltInParameter In {BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE, BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE,
                    BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION, BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Y, BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Z,
                    BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION, BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Y, BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Z,
                    BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION, BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Y, BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Z,
                    BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION, BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Y, BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Z}
                AddParam(bip, 0)
            Next
        End Sub

        Public Overrides ReadOnly Property Document As Document
            Get
                Return m_host.Document
            End Get
        End Property

        Private ReadOnly Property Member As FamilyInstance
            Get
                Return TryCast(m_host, FamilyInstance)
            End Get
        End Property

        ''' <summary>True for a member, False for a floor or wall.</summary>
        Public Function IsSingleCurve() As Boolean
            Return Member IsNot Nothing
        End Function

        Public Function GetCurve() As Curve
            If Member Is Nothing Then Throw New InvalidOperationException("The analytical model has more than one curve.")
            Return Member.AnalyticalCurve()
        End Function

        ''' <summary>The member's curve, or the outline edges of a floor or wall.</summary>
        Public Function GetCurves(ByVal curveType As AnalyticalCurveType) As IList(Of Curve)
            ' The curve type is ignored here, so every call gives the same curves; in Revit the
            ' argument chooses which kind of analytical curves is returned.
            Dim curves As New List(Of Curve)
            If Member IsNot Nothing Then
                If Member.AnalyticalCurve() IsNot Nothing Then curves.Add(Member.AnalyticalCurve())
                Return curves
            End If
            Dim pts As IList(Of XYZ) = CType(m_host, HostObject).Outline()
            For i As Integer = 0 To pts.Count - 1
                curves.Add(Line.CreateBound(pts(i), pts((i + 1) Mod pts.Count)))
            Next
            Return curves
        End Function

        Public Function GetOffset(ByVal selector As AnalyticalElementSelector) As XYZ
            Return If(Member Is Nothing, New XYZ(), Member.m_offsets(CInt(selector)))
        End Function

        Public Sub SetOffset(ByVal selector As AnalyticalElementSelector, ByVal offset As XYZ)
            Document.CheckModifiable()
            If Member Is Nothing Then Throw New InvalidOperationException("Only members have end offsets.")
            Member.m_offsets(CInt(selector)) = offset
        End Sub

        Public Function CanHaveRigidLinks() As Boolean
            Return Member IsNot Nothing
        End Function

        ''' <summary>The rigid link at the selected end, from the curve end along the link vector; Nothing when there is none.</summary>
        Public Function GetRigidLink(ByVal selector As AnalyticalModelSelector) As Curve
            Dim i As Integer = If(selector.CurveSelector = AnalyticalCurveSelector.EndPoint, 1, 0)
            If Member Is Nothing OrElse Member.m_links(i).GetLength() = 0 Then Return Nothing
            Dim p As XYZ = GetCurve().GetEndPoint(i)
            Return Line.CreateBound(p, p + Member.m_links(i))
        End Function
    End Class

    ''' <summary>
    ''' A structural load.
    ''' </summary>
    Public MustInherit Class LoadBase
        Inherits Element
    End Class

    ''' <summary>
    ''' A load over an area bounded by one closed loop of lines.
    ''' </summary>
    Public Class AreaLoad
        Inherits LoadBase
        Private m_outline As New List(Of XYZ)

        Public ReadOnly Property NumLoops As Integer
            Get
                Return If(m_outline.Count > 2, 1, 0)
            End Get
        End Property

        Public ReadOnly Property NumCurves(ByVal loopIndex As Integer) As Integer
            Get
                ' The loop index is ignored, and every index gives the count of the one outline
                ' this stub holds; in Revit an area load can have several loops, and the index
                ' picks the loop whose curves are counted.
                Return m_outline.Count
            End Get
        End Property

        ''' <summary>The edge from corner index to the next one.</summary>
        Public ReadOnly Property Curve(ByVal loopIndex As Integer, ByVal index As Integer) As DB.Curve
            Get
                ' The loop index is ignored here, and every index reads the single outline, with
                ' the last corner joined back to the first; in Revit the index picks one of the
                ' area load's loops.
                Return Line.CreateBound(m_outline(index), m_outline((index + 1) Mod m_outline.Count))
            End Get
        End Property

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_AreaLoads
            End Get
        End Property

        Friend Overrides Sub MoveBy(ByVal v As XYZ)
            m_outline = m_outline.Select(Function(p) p + v).ToList()
        End Sub

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_outline = DB.Curve.ParsePoints(r("Outline"))
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Outline") = String.Concat(m_outline.Select(Function(p) p.Format()))
        End Sub
    End Class

    ''' <summary>
    ''' A load along a straight line.
    ''' </summary>
    Public Class LineLoad
        Inherits LoadBase

        Public ReadOnly Property StartPoint As XYZ
            Get
                Return CType(m_location, LocationCurve).Curve.GetEndPoint(0)
            End Get
        End Property

        Public ReadOnly Property EndPoint As XYZ
            Get
                Return CType(m_location, LocationCurve).Curve.GetEndPoint(1)
            End Get
        End Property

        Friend Overrides ReadOnly Property CategoryKey As BuiltInCategory
            Get
                Return BuiltInCategory.OST_LineLoads
            End Get
        End Property

        Friend Overrides Sub ReadFields(ByVal r As Record, ByVal resolve As Func(Of String, ElementId))
            m_location = New LocationCurve(Me, DB.Curve.Parse(r("Curve")))
        End Sub

        Friend Overrides Sub WriteFields(ByVal r As Record)
            r("Curve") = CType(m_location, LocationCurve).Curve.Format()
        End Sub
    End Class

End Namespace
