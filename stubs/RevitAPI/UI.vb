' Stand-in for the host's API (Revit): the command frame, the application and its user interface.
Imports System.IO
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.Attributes

    ''' <summary>Whether the host wraps a command in a transaction.</summary>
    Public Enum TransactionMode
        Automatic
        Manual
    End Enum

    ''' <summary>Whether the host regenerates the document after each change.</summary>
    Public Enum RegenerationOption
        Automatic
        Manual
    End Enum

    ''' <summary>What the host's journal records of a command.</summary>
    Public Enum JournalingMode
        UsingCommandData
        NoCommandData
    End Enum

    ''' <summary>
    ''' How the host runs a command with respect to transactions.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute
        Private ReadOnly m_mode As TransactionMode

        Public Sub New(ByVal mode As TransactionMode)
            m_mode = mode
        End Sub

        Public ReadOnly Property Mode As TransactionMode
            Get
                Return m_mode
            End Get
        End Property
    End Class

    ''' <summary>
    ''' How the host regenerates during a command.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class RegenerationAttribute
        Inherits Attribute

        Public Sub New(ByVal [option] As RegenerationOption)
        End Sub
    End Class

    ''' <summary>
    ''' What the host journals of a command.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class JournalingAttribute
        Inherits Attribute

        Public Sub New(ByVal mode As JournalingMode)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices

    ''' <summary>
    ''' The host application: its library folders and its shared parameter file.
    ''' </summary>
    Public Class Application
        Private ReadOnly m_libraryPaths As New Dictionary(Of String, String)
        Private ReadOnly m_create As New Creation.Application()
        Private m_sharedParametersFilename As String = ""

        ''' <summary>Starts the application with the folders where families are looked for.</summary>
        Public Sub New(ByVal libraryPaths As IList(Of String))
            For i As Integer = 0 To libraryPaths.Count - 1
                m_libraryPaths("Library " & (i + 1)) = libraryPaths(i)
            Next
        End Sub

        ''' <summary>The library folders by name.</summary>
        Public Function GetLibraryPaths() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String)(m_libraryPaths)
        End Function

        Public Property SharedParametersFilename As String
            Get
                Return m_sharedParametersFilename
            End Get
            Set(ByVal value As String)
                m_sharedParametersFilename = value
            End Set
        End Property

        ''' <summary>The shared parameter file named by SharedParametersFilename, or Nothing when there is none.</summary>
        Public Function OpenSharedParameterFile() As DefinitionFile
            If String.IsNullOrEmpty(m_sharedParametersFilename) OrElse Not File.Exists(m_sharedParametersFilename) Then Return Nothing
            Return New DefinitionFile(m_sharedParametersFilename)
        End Function

        Public ReadOnly Property Create As Creation.Application
            Get
                Return m_create
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.Creation

    ''' <summary>
    ''' Makes the objects that are not elements.
    ''' </summary>
    Public Class Application
        Public Function NewCategorySet() As CategorySet
            Return New CategorySet()
        End Function

        Public Function NewInstanceBinding(ByVal categories As CategorySet) As InstanceBinding
            Return New InstanceBinding(categories)
        End Function

        Public Function NewGeometryOptions() As Options
            Return New Options()
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.UI

    ''' <summary>How a command ended.</summary>
    Public Enum Result
        Failed = -1
        Succeeded = 0
        Cancelled = 1
    End Enum

    ''' <summary>
    ''' A command the host runs.
    ''' </summary>
    Public Interface IExternalCommand
        Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result
    End Interface

    ''' <summary>
    ''' What the host hands a command.
    ''' </summary>
    Public Class ExternalCommandData
        Private ReadOnly m_application As UIApplication

        Public Sub New(ByVal application As UIApplication)
            m_application = application
        End Sub

        Public ReadOnly Property Application As UIApplication
            Get
                Return m_application
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The running application with its active document.
    ''' </summary>
    Public Class UIApplication
        Private ReadOnly m_application As ApplicationServices.Application
        Private ReadOnly m_active As UIDocument

        Public Sub New(ByVal application As ApplicationServices.Application, ByVal document As Document)
            m_application = application
            m_active = New UIDocument(document)
        End Sub

        Public ReadOnly Property Application As ApplicationServices.Application
            Get
                Return m_application
            End Get
        End Property

        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Return m_active
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A document as the user sees it, with what is selected.
    ''' </summary>
    Public Class UIDocument
        Private ReadOnly m_document As Document
        Private ReadOnly m_selection As New Selection.Selection()

        Public Sub New(ByVal document As Document)
            m_document = document
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return m_document
            End Get
        End Property

        Public ReadOnly Property Selection As Selection.Selection
            Get
                Return m_selection
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Selection

    ''' <summary>
    ''' The elements the user has selected; empty unless set.
    ''' </summary>
    Public Class Selection
        Private m_ids As New List(Of ElementId)

        Public Function GetElementIds() As ICollection(Of ElementId)
            Return New List(Of ElementId)(m_ids)
        End Function

        Public Sub SetElementIds(ByVal elementIds As ICollection(Of ElementId))
            m_ids = New List(Of ElementId)(elementIds)
        End Sub
    End Class

End Namespace
