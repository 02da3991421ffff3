' Stand-in for the host's API (Revit): parameters, their definitions, the shared parameter file
' and parameter bindings.
Imports System.Globalization
Imports System.IO

Namespace Autodesk.Revit.DB

    ''' <summary>How a parameter holds its value.</summary>
    Public Enum StorageType
        None
        [Integer]
        [Double]
        [String]
        ElementId
    End Enum

    ''' <summary>The kind of value a parameter definition describes.</summary>
    Public Enum ParameterType
        Invalid
        Text
        Number
        Material
    End Enum

    ''' <summary>The group a parameter is shown under.</summary>
    Public Enum BuiltInParameterGroup
        INVALID = -1
        PG_MATERIALS
    End Enum

    ''' <summary>
    ''' The host's own parameters. Some names stand for the same value: the member-end release
    ''' names (STRUC_MEMBER_END_*, *_RELEASE_MX..MZ, COLUMN_*_RELEASE_*) read and write the start
    ''' and end releases of the analytical model.
    ''' </summary>
    Public Enum BuiltInParameter
        INVALID = -1
        ALL_MODEL_DESCRIPTION
        ALL_MODEL_INSTANCE_COMMENTS
        ALL_MODEL_MARK
        ALL_MODEL_TYPE_NAME
        BASEPOINT_EASTWEST_PARAM
        BASEPOINT_ELEVATION_PARAM
        BASEPOINT_NORTHSOUTH_PARAM
        FAMILY_BASE_LEVEL_OFFSET_PARAM
        FAMILY_BASE_LEVEL_PARAM
        FAMILY_TOP_LEVEL_OFFSET_PARAM
        FAMILY_TOP_LEVEL_PARAM
        FLOOR_ATTR_DEFAULT_THICKNESS_PARAM
        FLOOR_PARAM_IS_STRUCTURAL
        INSTANCE_REFERENCE_LEVEL_PARAM
        PHY_MATERIAL_PARAM_EXP_COEFF1
        PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS
        PHY_MATERIAL_PARAM_POISSON_MOD1
        PHY_MATERIAL_PARAM_SHEAR_MOD1
        PHY_MATERIAL_PARAM_UNIT_WEIGHT
        PHY_MATERIAL_PARAM_YOUNG_MOD1
        SLANTED_COLUMN_TYPE_PARAM
        STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE
        STRUCTURAL_ATTACHMENT_END_VALUE_ELEVATION
        STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE
        STRUCTURAL_ATTACHMENT_START_VALUE_ELEVATION
        STRUCTURAL_BEAM_END0_ELEVATION
        STRUCTURAL_BEAM_END1_ELEVATION
        STRUCTURAL_BEND_DIR_ANGLE
        STRUCTURAL_COLUMN_BOTTOM_RELEASE_TRANSLATION_Z
        STRUCTURAL_COLUMN_TOP_RELEASE_TRANSLATION_Z
        STRUCTURAL_END_RELEASE_MX
        STRUCTURAL_END_RELEASE_MY
        STRUCTURAL_END_RELEASE_MZ
        STRUCTURAL_END_RELEASE_ROTATION
        STRUCTURAL_END_RELEASE_ROTATION_Y
        STRUCTURAL_END_RELEASE_ROTATION_Z
        STRUCTURAL_END_RELEASE_TRANSLATION
        STRUCTURAL_END_RELEASE_TRANSLATION_Y
        STRUCTURAL_END_RELEASE_TRANSLATION_Z
        STRUCTURAL_END_RELEASE_TYPE
        STRUCTURAL_FRAME_MATERIAL_PARAM
        STRUCTURAL_MATERIAL_PARAM
        STRUCTURAL_START_RELEASE_MX
        STRUCTURAL_START_RELEASE_MY
        STRUCTURAL_START_RELEASE_MZ
        STRUCTURAL_START_RELEASE_ROTATION
        STRUCTURAL_START_RELEASE_ROTATION_Y
        STRUCTURAL_START_RELEASE_ROTATION_Z
        STRUCTURAL_START_RELEASE_TRANSLATION
        STRUCTURAL_START_RELEASE_TRANSLATION_Y
        STRUCTURAL_START_RELEASE_TRANSLATION_Z
        STRUCTURAL_START_RELEASE_TYPE
        STRUC_MEMBER_END_1_RELEASE_FORCE_X
        STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS
        STRUC_MEMBER_END_1_RELEASE_FORCE_Y
        STRUC_MEMBER_END_1_RELEASE_FORCE_Z
        STRUC_MEMBER_END_1_RELEASE_MOMENT_X
        STRUC_MEMBER_END_1_RELEASE_MOMENT_Y
        STRUC_MEMBER_END_1_RELEASE_MOMENT_Z
        STRUC_MEMBER_END_2_RELEASE_FORCE_X
        STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS
        STRUC_MEMBER_END_2_RELEASE_FORCE_Y
        STRUC_MEMBER_END_2_RELEASE_FORCE_Z
        STRUC_MEMBER_END_2_RELEASE_MOMENT_X
        STRUC_MEMBER_END_2_RELEASE_MOMENT_Y
        STRUC_MEMBER_END_2_RELEASE_MOMENT_Z
        WALL_ATTR_WIDTH_PARAM
    End Enum

    ''' <summary>Facts about the built-in parameters: the name that stands for aliases, and storage.</summary>
    Friend Module BuiltIns
        ''' <summary>Maps every alias of a release value to the one name it is kept under.</summary>
        Friend Function Canonical(ByVal bip As BuiltInParameter) As BuiltInParameter
            Select Case bip
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X : Return BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Y : Return BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Y
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Z, BuiltInParameter.STRUCTURAL_COLUMN_BOTTOM_RELEASE_TRANSLATION_Z : Return BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Z
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_X, BuiltInParameter.STRUCTURAL_START_RELEASE_MX : Return BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Y, BuiltInParameter.STRUCTURAL_START_RELEASE_MY : Return BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Y
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Z, BuiltInParameter.STRUCTURAL_START_RELEASE_MZ : Return BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Z
                Case BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS : Return BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X : Return BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Y : Return BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Y
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Z, BuiltInParameter.STRUCTURAL_COLUMN_TOP_RELEASE_TRANSLATION_Z : Return BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Z
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_X, BuiltInParameter.STRUCTURAL_END_RELEASE_MX : Return BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Y, BuiltInParameter.STRUCTURAL_END_RELEASE_MY : Return BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Y
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Z, BuiltInParameter.STRUCTURAL_END_RELEASE_MZ : Return BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Z
                Case BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS : Return BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE
            End Select
            Return bip
        End Function

        ''' <summary>Storage of a built-in parameter, told from its name.</summary>
        Friend Function StorageOf(ByVal bip As BuiltInParameter) As StorageType
            Dim name As String = bip.ToString()
            If name.StartsWith("ALL_MODEL") Then Return StorageType.String
            If name.Contains("RELEASE") OrElse bip = BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL OrElse bip = BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM Then Return StorageType.Integer
            If name.EndsWith("LEVEL_PARAM") OrElse name.EndsWith("LEVEL_REFERENCE") OrElse name.EndsWith("MATERIAL_PARAM") Then Return StorageType.ElementId
            Return StorageType.Double
        End Function

        ''' <summary>The definition the host gives a built-in parameter.</summary>
        Friend Function DefinitionOf(ByVal bip As BuiltInParameter) As Definition
            If bip.ToString().EndsWith("MATERIAL_PARAM") Then
                Return New Definition(bip.ToString(), BuiltInParameterGroup.PG_MATERIALS, ParameterType.Material)
            End If
            Return New Definition(bip.ToString(), BuiltInParameterGroup.INVALID, If(StorageOf(bip) = StorageType.String, ParameterType.Text, ParameterType.Number))
        End Function
    End Module

    ''' <summary>
    ''' One value of an element: built-in, shared (by GUID) or a family parameter (by name).
    ''' Setting it changes the model and needs an open transaction.
    ''' </summary>
    Public Class Parameter
        Private ReadOnly m_element As Element
        Private ReadOnly m_definition As Definition
        Private ReadOnly m_storage As StorageType
        Private ReadOnly m_readOnly As Boolean
        Private m_value As Object
        Private ReadOnly m_default As Object
        Private m_always As Boolean
        ' A derived parameter reads and writes state held elsewhere on its element.
        Private ReadOnly m_getter As Func(Of Object)
        Private ReadOnly m_setter As Action(Of Object)

        Friend Sub New(ByVal element As Element, ByVal definition As Definition, ByVal storage As StorageType, ByVal value As Object,
                       Optional ByVal isReadOnly As Boolean = False, Optional ByVal getter As Func(Of Object) = Nothing, Optional ByVal setter As Action(Of Object) = Nothing)
            m_element = element
            m_definition = definition
            m_storage = storage
            m_value = value
            m_default = value
            m_readOnly = isReadOnly
            m_getter = getter
            m_setter = setter
        End Sub

        Public ReadOnly Property Definition As Definition
            Get
                Return m_definition
            End Get
        End Property

        Public ReadOnly Property StorageType As StorageType
            Get
                Return m_storage
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return m_readOnly
            End Get
        End Property

        ''' <summary>True when the value lives elsewhere on the element and is not written on its own.</summary>
        Friend ReadOnly Property IsDerived As Boolean
            Get
                Return m_getter IsNot Nothing
            End Get
        End Property

        ''' <summary>Marks a value whose default depends on the element, so the model file always holds it.</summary>
        Friend Sub AlwaysWritten()
            m_always = True
        End Sub

        ''' <summary>True when the value is still the fixed default, which the model file leaves out.</summary>
        Friend ReadOnly Property IsDefault As Boolean
            Get
                Return Not m_always AndAlso Object.Equals(Value, m_default)
            End Get
        End Property

        ''' <summary>The value with no checks, as the model file reads and writes it.</summary>
        Friend Property Value As Object
            Get
                Return If(m_getter Is Nothing, m_value, m_getter())
            End Get
            Set(ByVal v As Object)
                If m_setter Is Nothing Then m_value = v Else m_setter(v)
            End Set
        End Property

        Public Function AsDouble() As Double
            Return If(m_storage = StorageType.Double AndAlso Value IsNot Nothing, CDbl(Value), 0.0)
        End Function

        Public Function AsInteger() As Integer
            Return If(m_storage = StorageType.Integer AndAlso Value IsNot Nothing, CInt(Value), 0)
        End Function

        ''' <summary>The text of a string parameter; Nothing when it was never set or is not text.</summary>
        Public Function AsString() As String
            Return If(m_storage = StorageType.String, CStr(Value), Nothing)
        End Function

        Public Function AsElementId() As ElementId
            Return If(m_storage = StorageType.ElementId AndAlso Value IsNot Nothing, CType(Value, ElementId), ElementId.InvalidElementId)
        End Function

        Public Function [Set](ByVal value As Double) As Boolean
            Return Assign(StorageType.Double, value)
        End Function

        Public Function [Set](ByVal value As Integer) As Boolean
            If m_storage = StorageType.Double Then Return Assign(StorageType.Double, CDbl(value))
            Return Assign(StorageType.Integer, value)
        End Function

        Public Function [Set](ByVal value As String) As Boolean
            Return Assign(StorageType.String, value)
        End Function

        Public Function [Set](ByVal value As ElementId) As Boolean
            Return Assign(StorageType.ElementId, value)
        End Function

        Private Function Assign(ByVal storage As StorageType, ByVal v As Object) As Boolean
            m_element.Document.CheckModifiable()
            If m_readOnly Then Throw New InvalidOperationException("The parameter '" & m_definition.Name & "' is read-only.")
            If storage <> m_storage Then Throw New InvalidOperationException("The parameter '" & m_definition.Name & "' does not hold a " & storage.ToString() & ".")
            Value = v
            Return True
        End Function

        ''' <summary>The value as the model file writes it; Nothing for an unset value.</summary>
        Friend Function Format() As String
            Dim v As Object = Value
            If v Is Nothing Then Return Nothing
            Select Case m_storage
                Case StorageType.Double : Return XYZ.Num(CDbl(v))
                Case StorageType.ElementId : Return CType(v, ElementId).IntegerValue.ToString(CultureInfo.InvariantCulture)
                Case Else : Return Convert.ToString(v, CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>Reads text written by Format into the value, ids through resolve.</summary>
        Friend Sub Parse(ByVal text As String, ByVal resolve As Func(Of String, ElementId))
            Select Case m_storage
                Case StorageType.Double : Value = Double.Parse(text, CultureInfo.InvariantCulture)
                Case StorageType.Integer : Value = Integer.Parse(text, CultureInfo.InvariantCulture)
                Case StorageType.ElementId : Value = resolve(text)
                Case Else : Value = text
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' The parameters of an element.
    ''' </summary>
    Public Class ParameterSet
        Implements IEnumerable
        Private ReadOnly m_items As List(Of Parameter)

        Friend Sub New(ByVal items As IEnumerable(Of Parameter))
            m_items = New List(Of Parameter)(items)
        End Sub

        Public Function ForwardIterator() As ParameterSetIterator
            Return New ParameterSetIterator(m_items)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ForwardIterator()
        End Function
    End Class

    ''' <summary>
    ''' Walks a parameter set from the start.
    ''' </summary>
    Public Class ParameterSetIterator
        Implements IEnumerator
        Private ReadOnly m_items As List(Of Parameter)
        Private m_index As Integer = -1

        Friend Sub New(ByVal items As List(Of Parameter))
            m_items = items
        End Sub

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return m_items(m_index)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_index += 1
            Return m_index < m_items.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_index = -1
        End Sub
    End Class

    ''' <summary>
    ''' What a parameter is: its name, group and kind of value.
    ''' </summary>
    Public Class Definition
        Private ReadOnly m_name As String
        Private ReadOnly m_group As BuiltInParameterGroup
        Private ReadOnly m_type As ParameterType

        Friend Sub New(ByVal name As String, ByVal group As BuiltInParameterGroup, ByVal type As ParameterType)
            m_name = name
            m_group = group
            m_type = type
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property ParameterGroup As BuiltInParameterGroup
            Get
                Return m_group
            End Get
        End Property

        Public ReadOnly Property ParameterType As ParameterType
            Get
                Return m_type
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A shared parameter definition, known by its GUID in every document.
    ''' </summary>
    Public Class ExternalDefinition
        Inherits Definition
        Private ReadOnly m_guid As Guid
        Friend ReadOnly m_visible As Boolean
        Friend ReadOnly m_modifiable As Boolean

        Friend Sub New(ByVal name As String, ByVal type As ParameterType, ByVal guid As Guid, ByVal visible As Boolean, ByVal modifiable As Boolean)
            MyBase.New(name, BuiltInParameterGroup.INVALID, type)
            m_guid = guid
            m_visible = visible
            m_modifiable = modifiable
        End Sub

        Public ReadOnly Property GUID As Guid
            Get
                Return m_guid
            End Get
        End Property
    End Class

    ''' <summary>
    ''' What a new shared parameter definition is to be.
    ''' </summary>
    Public Class ExternalDefinitonCreationOptions
        Public Sub New(ByVal name As String, ByVal type As ParameterType)
            Me.Name = name
            Me.Type = type
        End Sub

        Public Property Name As String
        Public Property Type As ParameterType
        Public Property Visible As Boolean = True
        Public Property GUID As Guid = Guid.NewGuid()
        Public Property UserModifiable As Boolean = True
    End Class

    ''' <summary>
    ''' The shared parameter file: groups of definitions, saved back to the file on every change.
    ''' Its lines are "GROUP&lt;tab&gt;name" and
    ''' "PARAM&lt;tab&gt;guid&lt;tab&gt;name&lt;tab&gt;type&lt;tab&gt;group&lt;tab&gt;visible&lt;tab&gt;modifiable".
    ''' </summary>
    Public Class DefinitionFile
        Private ReadOnly m_path As String
        Private ReadOnly m_groups As DefinitionGroups

        Friend Sub New(ByVal path As String)
            m_path = path
            m_groups = New DefinitionGroups(Me)
            For Each line As String In File.ReadAllLines(path)
                Dim f As String() = line.Split(ControlChars.Tab)
                If f(0) = "GROUP" AndAlso f.Length > 1 Then
                    m_groups.Add(f(1))
                ElseIf f(0) = "PARAM" AndAlso f.Length > 6 Then
                    Dim def As New ExternalDefinition(f(2), CType([Enum].Parse(GetType(ParameterType), f(3)), ParameterType), New Guid(f(1)), f(5) = "1", f(6) = "1")
                    m_groups.Add(f(4)).Definitions.m_items.Add(def)
                End If
            Next
        End Sub

        Public ReadOnly Property Groups As DefinitionGroups
            Get
                Return m_groups
            End Get
        End Property

        Friend Sub Save()
            Dim lines As New List(Of String) From {"# shared parameter file"}
            For Each g As DefinitionGroup In m_groups.m_items
                lines.Add("GROUP" & vbTab & g.Name)
                For Each d As ExternalDefinition In g.Definitions.m_items
                    lines.Add(String.Join(vbTab, "PARAM", d.GUID.ToString(), d.Name, d.ParameterType.ToString(), g.Name, If(d.m_visible, "1", "0"), If(d.m_modifiable, "1", "0")))
                Next
            Next
            File.WriteAllLines(m_path, lines)
        End Sub
    End Class

    ''' <summary>
    ''' The groups of a shared parameter file.
    ''' </summary>
    Public Class DefinitionGroups
        Friend ReadOnly m_file As DefinitionFile
        Friend ReadOnly m_items As New List(Of DefinitionGroup)

        Friend Sub New(ByVal file As DefinitionFile)
            m_file = file
        End Sub

        ''' <summary>The group of that name, or Nothing.</summary>
        Public Function Item(ByVal name As String) As DefinitionGroup
            Return m_items.Find(Function(g) g.Name = name)
        End Function

        ''' <summary>Adds a group and saves the file.</summary>
        Public Function Create(ByVal name As String) As DefinitionGroup
            Dim g As DefinitionGroup = Add(name)
            m_file.Save()
            Return g
        End Function

        Friend Function Add(ByVal name As String) As DefinitionGroup
            Dim g As DefinitionGroup = Item(name)
            If g Is Nothing Then
                g = New DefinitionGroup(name, Me)
                m_items.Add(g)
            End If
            Return g
        End Function
    End Class

    ''' <summary>
    ''' A named group of shared parameter definitions.
    ''' </summary>
    Public Class DefinitionGroup
        Private ReadOnly m_name As String
        Private ReadOnly m_definitions As Definitions

        Friend Sub New(ByVal name As String, ByVal groups As DefinitionGroups)
            m_name = name
            m_definitions = New Definitions(groups.m_file)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Definitions As Definitions
            Get
                Return m_definitions
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The definitions of a group.
    ''' </summary>
    Public Class Definitions
        Private ReadOnly m_file As DefinitionFile
        Friend ReadOnly m_items As New List(Of ExternalDefinition)

        Friend Sub New(ByVal file As DefinitionFile)
            m_file = file
        End Sub

        ''' <summary>The definition of that name, or Nothing.</summary>
        Public Function Item(ByVal name As String) As Definition
            Return m_items.Find(Function(d) d.Name = name)
        End Function

        ''' <summary>Adds a definition and saves the file; a name already in the group is refused.</summary>
        Public Function Create(ByVal options As ExternalDefinitonCreationOptions) As Definition
            If Item(options.Name) IsNot Nothing Then Throw New ArgumentException("A definition named '" & options.Name & "' exists already.")
            Dim def As New ExternalDefinition(options.Name, options.Type, options.GUID, options.Visible, options.UserModifiable)
            m_items.Add(def)
            m_file.Save()
            Return def
        End Function
    End Class

    ''' <summary>
    ''' A set of categories.
    ''' </summary>
    Public Class CategorySet
        Friend ReadOnly m_items As New List(Of Category)

        Public Function Insert(ByVal category As Category) As Boolean
            If category Is Nothing OrElse m_items.Contains(category) Then Return False
            m_items.Add(category)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' How a parameter is attached to elements.
    ''' </summary>
    Public MustInherit Class Binding
        Friend ReadOnly m_categories As CategorySet

        Friend Sub New(ByVal categories As CategorySet)
            m_categories = categories
        End Sub
    End Class

    ''' <summary>
    ''' Attaches a parameter to every element (not type) of the categories.
    ''' </summary>
    Public Class InstanceBinding
        Inherits Binding

        Friend Sub New(ByVal categories As CategorySet)
            MyBase.New(categories)
        End Sub
    End Class

    ''' <summary>
    ''' The parameter bindings of a document.
    ''' </summary>
    Public Class BindingMap
        Private ReadOnly m_doc As Document
        Friend ReadOnly m_items As New List(Of KeyValuePair(Of ExternalDefinition, Binding))

        Friend Sub New(ByVal doc As Document)
            m_doc = doc
        End Sub

        ''' <summary>Binds a shared definition; False when one of that GUID is bound already.</summary>
        Public Function Insert(ByVal key As Definition, ByVal item As Binding) As Boolean
            m_doc.CheckModifiable()
            Dim def As ExternalDefinition = TryCast(key, ExternalDefinition)
            If def Is Nothing Then Throw New ArgumentException("Only shared parameter definitions can be bound.")
            If Find(def.GUID) IsNot Nothing Then Return False
            m_items.Add(New KeyValuePair(Of ExternalDefinition, Binding)(def, item))
            Return True
        End Function

        ''' <summary>The bound definition with that GUID, or Nothing.</summary>
        Friend Function Find(ByVal guid As Guid) As ExternalDefinition
            For Each kv As KeyValuePair(Of ExternalDefinition, Binding) In m_items
                If kv.Key.GUID = guid Then Return kv.Key
            Next
            Return Nothing
        End Function

        ''' <summary>The bound definition with that GUID if it applies to elements of the category.</summary>
        Friend Function FindFor(ByVal guid As Guid, ByVal category As Category) As ExternalDefinition
            For Each kv As KeyValuePair(Of ExternalDefinition, Binding) In m_items
                If kv.Key.GUID = guid AndAlso kv.Value.m_categories.m_items.Contains(category) Then Return kv.Key
            Next
            Return Nothing
        End Function
    End Class

End Namespace
