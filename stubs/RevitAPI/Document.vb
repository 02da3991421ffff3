' Stand-in for the host's API (Revit): the document held in memory, transactions, categories,
' element collectors and the creation of elements.
Imports System.IO
Imports Autodesk.Revit.DB.Structure

Namespace Autodesk.Revit.DB

    ''' <summary>The unit system the document shows.</summary>
    Public Enum DisplayUnit
        METRIC
        IMPERIAL
    End Enum

    ''' <summary>The state of a transaction.</summary>
    Public Enum TransactionStatus
        Uninitialized
        Started
        Committed
        RolledBack
    End Enum

    ''' <summary>Where a shared family is taken from when it is loaded again.</summary>
    Public Enum FamilySource
        Family
        Project
    End Enum

    ''' <summary>The host's categories of elements.</summary>
    Public Enum BuiltInCategory
        INVALID = -1
        OST_Levels
        OST_Grids
        OST_ProjectBasePoint
        OST_StructuralFraming
        OST_StructuralColumns
        OST_Floors
        OST_Walls
        OST_AreaLoads
        OST_LineLoads
    End Enum

    ''' <summary>
    ''' Decides what happens when a family that is loaded is in the document already.
    ''' </summary>
    Public Interface IFamilyLoadOptions
        ''' <summary>Return True to load the family again; set overwriteParameterValues to take the file's values.</summary>
        Function OnFamilyFound(ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean
        Function OnSharedFamilyFound(ByVal sharedFamily As Family, ByVal familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean
    End Interface

    ''' <summary>
    ''' The number of an element within its document.
    ''' </summary>
    Public Class ElementId
        Private Shared ReadOnly s_invalid As New ElementId(-1)
        Private ReadOnly m_value As Integer

        Public Sub New(ByVal id As Integer)
            m_value = id
        End Sub

        Public Shared ReadOnly Property InvalidElementId As ElementId
            Get
                Return s_invalid
            End Get
        End Property

        Public ReadOnly Property IntegerValue As Integer
            Get
                Return m_value
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As ElementId = TryCast(obj, ElementId)
            Return other IsNot Nothing AndAlso other.m_value = m_value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return m_value
        End Function

        Public Overrides Function ToString() As String
            Return m_value.ToString()
        End Function

        Public Shared Operator =(ByVal a As ElementId, ByVal b As ElementId) As Boolean
            Return If(a Is Nothing, b Is Nothing, a.Equals(b))
        End Operator

        Public Shared Operator <>(ByVal a As ElementId, ByVal b As ElementId) As Boolean
            Return Not a = b
        End Operator
    End Class

    ''' <summary>
    ''' The units of a document.
    ''' </summary>
    Public Class Units
    End Class

    ''' <summary>
    ''' A category of elements.
    ''' </summary>
    Public Class Category
        Private ReadOnly m_bic As BuiltInCategory
        Friend m_material As Material

        Friend Sub New(ByVal bic As BuiltInCategory)
            m_bic = bic
        End Sub

        Friend ReadOnly Property BuiltIn As BuiltInCategory
            Get
                Return m_bic
            End Get
        End Property

        Public ReadOnly Property Id As ElementId
            Get
                Return New ElementId(-1000 - CInt(m_bic))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Select Case m_bic
                    Case BuiltInCategory.OST_ProjectBasePoint : Return "Project Base Point"
                    Case BuiltInCategory.OST_StructuralFraming : Return "Structural Framing"
                    Case BuiltInCategory.OST_StructuralColumns : Return "Structural Columns"
                    Case BuiltInCategory.OST_AreaLoads : Return "Structural Area Loads"
                    Case BuiltInCategory.OST_LineLoads : Return "Structural Line Loads"
                End Select
                Return m_bic.ToString().Substring(4)
            End Get
        End Property

        ''' <summary>The material of elements of this category that have none of their own.</summary>
        Public ReadOnly Property Material As Material
            Get
                Return m_material
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The categories of a document.
    ''' </summary>
    Public Class Categories
        Private ReadOnly m_items As New Dictionary(Of BuiltInCategory, Category)

        Public Function Item(ByVal bic As BuiltInCategory) As Category
            If bic = BuiltInCategory.INVALID Then Return Nothing
            If Not m_items.ContainsKey(bic) Then m_items(bic) = New Category(bic)
            Return m_items(bic)
        End Function

        Friend ReadOnly Property Known As IEnumerable(Of Category)
            Get
                Return m_items.Values
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Document-wide settings.
    ''' </summary>
    Public Class Settings
        Private ReadOnly m_categories As New Categories()

        Public ReadOnly Property Categories As Categories
            Get
                Return m_categories
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A project held in memory, opened from and saved to a model file (see ModelFile.vb). Every
    ''' change of the model needs an open transaction.
    ''' </summary>
    Partial Public Class Document
        Private ReadOnly m_elements As New List(Of Element)
        Private ReadOnly m_byId As New Dictionary(Of Integer, Element)
        Private ReadOnly m_byUid As New Dictionary(Of String, Element)
        Private m_nextId As Integer = 1
        Private m_path As String = ""
        Private m_units As DisplayUnit = DisplayUnit.METRIC
        Private m_settings As New Settings()
        Private m_bindings As BindingMap
        Private ReadOnly m_create As Creation.Document
        Friend m_transaction As Transaction

        Friend Sub New()
            m_bindings = New BindingMap(Me)
            m_create = New Creation.Document(Me)
        End Sub

        ''' <summary>The model file the document was opened from.</summary>
        Public ReadOnly Property PathName As String
            Get
                Return m_path
            End Get
        End Property

        Public ReadOnly Property DisplayUnitSystem As DisplayUnit
            Get
                Return m_units
            End Get
        End Property

        Public ReadOnly Property Settings As Settings
            Get
                Return m_settings
            End Get
        End Property

        Public ReadOnly Property ParameterBindings As BindingMap
            Get
                Return m_bindings
            End Get
        End Property

        Public ReadOnly Property Create As Creation.Document
            Get
                Return m_create
            End Get
        End Property

        ''' <summary>True while a transaction is open.</summary>
        Public ReadOnly Property IsModifiable As Boolean
            Get
                Return m_transaction IsNot Nothing
            End Get
        End Property

        Public Function GetUnits() As Units
            Return New Units()
        End Function

        ''' <summary>The element with that id, or Nothing.</summary>
        Public Function GetElement(ByVal id As ElementId) As Element
            If id Is Nothing Then Throw New ArgumentNullException("id")
            Dim e As Element = Nothing
            m_byId.TryGetValue(id.IntegerValue, e)
            Return e
        End Function

        ''' <summary>The element with that UniqueId, or Nothing.</summary>
        Public Function GetElement(ByVal uniqueId As String) As Element
            Dim e As Element = Nothing
            If Not String.IsNullOrEmpty(uniqueId) Then m_byUid.TryGetValue(uniqueId, e)
            Return e
        End Function

        ''' <summary>
        ''' Deletes the element and those that depend on it: the elements on a level, the types of
        ''' a family and the instances of a type. Returns the ids deleted.
        ''' </summary>
        Public Function Delete(ByVal id As ElementId) As ICollection(Of ElementId)
            CheckModifiable()
            Dim e As Element = GetElement(id)
            If e Is Nothing Then Throw New ArgumentException("The element " & id.ToString() & " is not in the document.")
            Dim deleted As New List(Of ElementId)
            Remove(e, deleted)
            Return deleted
        End Function

        Private Sub Remove(ByVal e As Element, ByVal deleted As List(Of ElementId))
            If Not m_byId.ContainsKey(e.Id.IntegerValue) Then Return
            m_elements.Remove(e)
            m_byId.Remove(e.Id.IntegerValue)
            m_byUid.Remove(e.UniqueId)
            deleted.Add(e.Id)
            For Each d As Element In m_elements.ToArray()
                If d.DependsOn(e) Then Remove(d, deleted)
            Next
        End Sub

        ''' <summary>Brings derived values up to date; they are worked out when read, so nothing is left to do.</summary>
        Public Sub Regenerate()
        End Sub

        ''' <summary>Throws unless a transaction is open, as the host does for any change of the model.</summary>
        Friend Sub CheckModifiable()
            If m_transaction Is Nothing Then
                Throw New InvalidOperationException("Cannot modify the document: no transaction is open.")
            End If
        End Sub

        Friend ReadOnly Property Elements As IList(Of Element)
            Get
                Return m_elements
            End Get
        End Property

        ''' <summary>Adds an element under a given id (0 for the next free one) and UniqueId (Nothing for a new one).</summary>
        Friend Function AddElement(ByVal e As Element, Optional ByVal id As Integer = 0, Optional ByVal uniqueId As String = Nothing) As Element
            If id <= 0 Then id = m_nextId
            If m_byId.ContainsKey(id) Then Throw New InvalidDataException("The element id " & id & " is used twice.")
            m_nextId = Math.Max(m_nextId, id + 1)
            If String.IsNullOrEmpty(uniqueId) Then uniqueId = Guid.NewGuid().ToString() & "-" & id.ToString("x8")
            e.Attach(Me, New ElementId(id), uniqueId)
            m_elements.Add(e)
            m_byId(id) = e
            m_byUid(uniqueId) = e
            Return e
        End Function

        ''' <summary>Elements of a class, in id order.</summary>
        Friend Function OfType(Of T As Element)() As IEnumerable(Of T)
            Return m_elements.OfType(Of T)()
        End Function

        ''' <summary>Loads the family file and adds its family with all types; False when a family of that name is here already.</summary>
        Public Function LoadFamily(ByVal filename As String, ByRef family As Family) As Boolean
            CheckModifiable()
            family = Nothing
            Dim name As String = Path.GetFileNameWithoutExtension(filename)
            If OfType(Of Family)().Any(Function(f) f.Name = name) Then Return False
            Dim records As List(Of Record) = ReadRecords(filename)
            Dim idMap As Dictionary(Of String, ElementId) = LoadFamilyRecords(records, name, Nothing, Function(r) True)
            family = CType(GetElement(idMap(records.First(Function(r) r.Kind = "Family")("Id"))), Family)
            Return True
        End Function

        ''' <summary>Loads one type from the family file; False when it is here already.</summary>
        Public Function LoadFamilySymbol(ByVal filename As String, ByVal symbolName As String, ByRef symbol As FamilySymbol) As Boolean
            Return LoadFamilySymbol(filename, symbolName, Nothing, symbol)
        End Function

        ''' <summary>
        ''' Loads one type from the family file. When the type is here already, options decide
        ''' whether it is loaded again and whether the file's parameter values replace its own.
        ''' </summary>
        Public Function LoadFamilySymbol(ByVal filename As String, ByVal symbolName As String, ByVal options As IFamilyLoadOptions, ByRef symbol As FamilySymbol) As Boolean
            CheckModifiable()
            symbol = Nothing
            Dim name As String = Path.GetFileNameWithoutExtension(filename)
            Dim records As List(Of Record) = ReadRecords(filename)
            Dim typeRecord As Record = records.FirstOrDefault(Function(r) r.Kind = "FamilySymbol" AndAlso r.Name = symbolName)
            If typeRecord Is Nothing Then Return False
            Dim family As Family = OfType(Of Family)().FirstOrDefault(Function(f) f.Name = name)
            Dim existing As FamilySymbol = OfType(Of FamilySymbol)().FirstOrDefault(Function(s) family IsNot Nothing AndAlso s.Family Is family AndAlso s.Name = symbolName)
            If existing Is Nothing Then
                Dim idMap As Dictionary(Of String, ElementId) = LoadFamilyRecords(records, name, family, Function(r) r Is typeRecord)
                symbol = CType(GetElement(idMap(typeRecord("Id"))), FamilySymbol)
                Return True
            End If
            Dim overwrite As Boolean = False
            Dim inUse As Boolean = OfType(Of FamilyInstance)().Any(Function(i) i.Symbol.Family Is family)
            If options Is Nothing OrElse Not options.OnFamilyFound(inUse, overwrite) Then Return False
            If overwrite Then
                Dim materials As Dictionary(Of String, ElementId) = LoadFamilyRecords(records, name, family, Function(r) False)
                existing.ApplyParams(typeRecord, Function(t) If(materials.ContainsKey(t), materials(t), ElementId.InvalidElementId))
            End If
            symbol = existing
            Return True
        End Function

        ''' <summary>
        ''' Adds from a family file: the materials not here yet (matched by name) with their
        ''' assets, the family unless it is given, and the types that pick chooses (inactive).
        ''' Returns the file's ids mapped to the document's.
        ''' </summary>
        Private Function LoadFamilyRecords(ByVal records As List(Of Record), ByVal name As String, ByVal family As Family, ByVal pick As Func(Of Record, Boolean)) As Dictionary(Of String, ElementId)
            Dim idMap As New Dictionary(Of String, ElementId)
            Dim picked As New List(Of Record)
            For Each r As Record In records
                Select Case r.Kind
                    Case "Material"
                        Dim mat As Material = OfType(Of Material)().FirstOrDefault(Function(m) m.Name = r.Name)
                        If mat IsNot Nothing Then
                            idMap(r("Id")) = mat.Id
                        Else
                            picked.Add(r)
                            picked.AddRange(records.Where(Function(a) a.Kind = "PropertySetElement" AndAlso a("Id") = r("Asset")))
                        End If
                    Case "Family"
                        r("Name") = name
                        If family Is Nothing Then picked.Add(r) Else idMap(r("Id")) = family.Id
                    Case "FamilySymbol"
                        If pick(r) Then picked.Add(r)
                End Select
            Next
            LoadRecords(picked, idMap)
            For Each r As Record In picked.Where(Function(x) x.Kind = "FamilySymbol")
                CType(GetElement(idMap(r("Id"))), FamilySymbol).m_active = False
            Next
            Return idMap
        End Function
    End Class

    ''' <summary>
    ''' A group of model changes, made permanent by Commit or undone by RollBack.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly m_doc As Document
        Private ReadOnly m_name As String
        Private m_status As TransactionStatus = TransactionStatus.Uninitialized
        Private m_snapshot As List(Of String)

        Public Sub New(ByVal document As Document, ByVal name As String)
            m_doc = document
            m_name = name
        End Sub

        ''' <summary>Opens the transaction; only one may be open in a document.</summary>
        Public Function Start() As TransactionStatus
            If m_status <> TransactionStatus.Uninitialized Then Throw New InvalidOperationException("The transaction '" & m_name & "' was started already.")
            If m_doc.m_transaction IsNot Nothing Then Throw New InvalidOperationException("Another transaction is open in the document.")
            m_snapshot = m_doc.WriteLines()
            m_doc.m_transaction = Me
            m_status = TransactionStatus.Started
            Return m_status
        End Function

        Public Function Commit() As TransactionStatus
            Close()
            m_status = TransactionStatus.Committed
            Return m_status
        End Function

        ''' <summary>Undoes every change made since Start.</summary>
        Public Function RollBack() As TransactionStatus
            Close()
            m_doc.ReadLines(m_snapshot)
            m_status = TransactionStatus.RolledBack
            Return m_status
        End Function

        Public Function GetStatus() As TransactionStatus
            Return m_status
        End Function

        Private Sub Close()
            If m_status <> TransactionStatus.Started Then Throw New InvalidOperationException("The transaction '" & m_name & "' is not open.")
            m_doc.m_transaction = Nothing
        End Sub

        ''' <summary>A transaction still open is rolled back.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_status = TransactionStatus.Started Then RollBack()
        End Sub
    End Class

    ''' <summary>
    ''' Moves elements.
    ''' </summary>
    Public NotInheritable Class ElementTransformUtils
        Private Sub New()
        End Sub

        Public Shared Sub MoveElement(ByVal document As Document, ByVal elementToMove As ElementId, ByVal translation As XYZ)
            document.CheckModifiable()
            document.GetElement(elementToMove).MoveBy(translation)
        End Sub
    End Class

    ''' <summary>
    ''' A set of elements.
    ''' </summary>
    Public Class ElementSet
        Implements IEnumerable
        Private ReadOnly m_items As New List(Of Element)

        Public Function Insert(ByVal element As Element) As Boolean
            If element Is Nothing OrElse m_items.Contains(element) Then Return False
            m_items.Add(element)
            Return True
        End Function

        Public ReadOnly Property Size As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return m_items.Count = 0
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A test that elements pass or not.
    ''' </summary>
    Public MustInherit Class ElementFilter
        Friend MustOverride Function Passes(ByVal e As Element) As Boolean
    End Class

    ''' <summary>
    ''' Passes elements of a class or of classes derived from it.
    ''' </summary>
    Public Class ElementClassFilter
        Inherits ElementFilter
        Private ReadOnly m_type As Type

        Public Sub New(ByVal type As Type)
            m_type = type
        End Sub

        Friend Overrides Function Passes(ByVal e As Element) As Boolean
            Return m_type.IsInstanceOfType(e)
        End Function
    End Class

    ''' <summary>
    ''' Passes elements, instances and types alike, of a category.
    ''' </summary>
    Public Class ElementCategoryFilter
        Inherits ElementFilter
        Private ReadOnly m_category As BuiltInCategory

        Public Sub New(ByVal category As BuiltInCategory)
            m_category = category
        End Sub

        Friend Overrides Function Passes(ByVal e As Element) As Boolean
            Return e.CategoryKey = m_category
        End Function
    End Class

    ''' <summary>
    ''' Passes elements that pass any of its filters.
    ''' </summary>
    Public Class LogicalOrFilter
        Inherits ElementFilter
        Private ReadOnly m_filters As List(Of ElementFilter)

        Public Sub New(ByVal filters As IList(Of ElementFilter))
            m_filters = New List(Of ElementFilter)(filters)
        End Sub

        Public Sub New(ByVal filter1 As ElementFilter, ByVal filter2 As ElementFilter)
            m_filters = New List(Of ElementFilter) From {filter1, filter2}
        End Sub

        Friend Overrides Function Passes(ByVal e As Element) As Boolean
            Return m_filters.Any(Function(f) f.Passes(e))
        End Function
    End Class

    ''' <summary>
    ''' Collects the elements of a document that pass all of its filters, in id order.
    ''' </summary>
    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private ReadOnly m_doc As Document
        Private ReadOnly m_filters As New List(Of ElementFilter)

        Public Sub New(ByVal document As Document)
            m_doc = document
        End Sub

        Public Function OfClass(ByVal type As Type) As FilteredElementCollector
            Return WherePasses(New ElementClassFilter(type))
        End Function

        Public Function WherePasses(ByVal filter As ElementFilter) As FilteredElementCollector
            m_filters.Add(filter)
            Return Me
        End Function

        Public Function ToElements() As IList(Of Element)
            Return m_doc.Elements.Where(Function(e) m_filters.All(Function(f) f.Passes(e))).ToList()
        End Function

        Public Function GetElementIterator() As IEnumerator(Of Element)
            Return GetEnumerator()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return ToElements().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.Creation

    ''' <summary>
    ''' Creates elements in a document; each needs an open transaction.
    ''' </summary>
    Public Class Document
        Private ReadOnly m_doc As DB.Document

        Friend Sub New(ByVal doc As DB.Document)
            m_doc = doc
        End Sub

        ''' <summary>A level at the elevation, named "Level n" with the first free n.</summary>
        Public Function NewLevel(ByVal elevation As Double) As DB.Level
            m_doc.CheckModifiable()
            Dim level As New DB.Level() With {.m_elevation = elevation}
            level.m_name = FreeName(Of DB.Level)("Level ")
            m_doc.AddElement(level)
            Return level
        End Function

        Public Function NewGrid(ByVal line As DB.Line) As DB.Grid
            Return AddGrid(line)
        End Function

        Public Function NewGrid(ByVal arc As DB.Arc) As DB.Grid
            Return AddGrid(arc)
        End Function

        ''' <summary>A grid on a horizontal curve, named with the first free number.</summary>
        Private Function AddGrid(ByVal curve As DB.Curve) As DB.Grid
            m_doc.CheckModifiable()
            If Math.Abs(curve.GetEndPoint(0).Z - curve.GetEndPoint(1).Z) > 0.000001 Then Throw New ArgumentException("A grid must lie in a horizontal plane.")
            Dim grid As New DB.Grid()
            grid.m_name = FreeName(Of DB.Grid)("")
            m_doc.AddElement(grid)
            grid.m_location = New DB.LocationCurve(grid, curve)
            Return grid
        End Function

        Private Function FreeName(Of T As DB.Element)(ByVal prefix As String) As String
            Dim n As Integer = 1
            While m_doc.OfType(Of T)().Any(Function(e) e.Name = prefix & n)
                n += 1
            End While
            Return prefix & n
        End Function

        ''' <summary>An instance of an active type placed at a point on the level.</summary>
        Public Function NewFamilyInstance(ByVal location As DB.XYZ, ByVal symbol As DB.FamilySymbol, ByVal level As DB.Level, ByVal structuralType As DB.Structure.StructuralType) As DB.FamilyInstance
            Return AddInstance(symbol, level, structuralType, Function(fi) New DB.LocationPoint(fi, location))
        End Function

        ''' <summary>An instance of an active type placed along a curve, on the level.</summary>
        Public Function NewFamilyInstance(ByVal curve As DB.Curve, ByVal symbol As DB.FamilySymbol, ByVal level As DB.Level, ByVal structuralType As DB.Structure.StructuralType) As DB.FamilyInstance
            Return AddInstance(symbol, level, structuralType, Function(fi) New DB.LocationCurve(fi, curve))
        End Function

        Private Function AddInstance(ByVal symbol As DB.FamilySymbol, ByVal level As DB.Level, ByVal structuralType As DB.Structure.StructuralType, ByVal place As Func(Of DB.Element, DB.Location)) As DB.FamilyInstance
            m_doc.CheckModifiable()
            If symbol Is Nothing OrElse Not symbol.IsActive Then Throw New ArgumentException("The family type is not active.")
            Dim fi As New DB.FamilyInstance() With {.m_symbol = symbol, .m_structuralType = structuralType}
            fi.m_levelId = If(level Is Nothing, DB.ElementId.InvalidElementId, level.Id)
            fi.m_location = place(fi)
            m_doc.AddElement(fi)
            fi.Setup()
            Return fi
        End Function
    End Class

End Namespace
