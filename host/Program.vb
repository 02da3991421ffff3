' The start: a short program that does the host's part for the add-in. It reads the add-in
' manifest, opens a model file with the host stand-in, creates the named command and calls Execute.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Runs one command of the add-in on a model file: GsRevitHost COMMAND MODEL.rvt [LIBRARY_FOLDER ...]
''' [--select=ID,...], the selection naming elements by Id or UniqueId.
''' </summary>
Public Module Program

    ''' <summary>The argument that names the selection: --select=ID,...</summary>
    Private Const SelectOption As String = "--select="

    ''' <summary>
    ''' Starts the command named on the command line and prints its result and message.
    ''' </summary>
    <STAThread>
    Public Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: GsRevitHost ExportToGsa|ImportFromGsa|UpdateFromGsa MODEL.rvt [LIBRARY_FOLDER ...] [--select=ID,...]")
            Return 2
        End If
        Dim message As String = ""
        Dim selected As String = args.Skip(2).LastOrDefault(Function(a) a.StartsWith(SelectOption))
        Dim selection As String() = If(selected Is Nothing, Nothing, selected.Substring(SelectOption.Length).Split(","c))
        Dim res As Result = RunCommand(args(0), args(1), args.Skip(2).Where(Function(a) Not a.StartsWith(SelectOption)).ToList(), selection, message)
        Console.WriteLine("Result: " & res.ToString() & If(message = "", "", " - " & message))
        Return If(res = Result.Succeeded, 0, 1)
    End Function

    ''' <summary>
    ''' Finds the command in the manifest beside the add-in, runs it on the model file inside a
    ''' transaction when its Transaction attribute asks for one, and saves the model when changes
    ''' were committed. The selection, when given, holds the Ids or UniqueIds of selected elements.
    ''' </summary>
    Public Function RunCommand(ByVal command As String, ByVal modelPath As String, ByVal libraries As IList(Of String),
                               ByVal selection As IEnumerable(Of String), ByRef message As String) As Result
        Dim manifest As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PellenexGsaGsRevit.addin")
        Dim addIn As XElement = XDocument.Load(manifest).Descendants("AddIn").FirstOrDefault(
            Function(a) a.Element("FullClassName").Value.EndsWith("." & command) OrElse a.Element("Text").Value = command)
        If addIn Is Nothing Then Throw New ArgumentException("No command " & command & " in " & manifest)
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(manifest), addIn.Element("Assembly").Value))
        Dim cmdType As Type = asm.GetType(addIn.Element("FullClassName").Value, True)
        Dim cmd As IExternalCommand = CType(Activator.CreateInstance(cmdType), IExternalCommand)

        Dim doc As Document = Document.OpenModel(Path.GetFullPath(modelPath))
        Dim uiApp As New UIApplication(New Application(libraries.Select(Function(l) Path.GetFullPath(l)).ToList()), doc)
        If selection IsNot Nothing Then
            uiApp.ActiveUIDocument.Selection.SetElementIds(selection.Select(Function(u) If(doc.GetElement(u), doc.GetElement(New ElementId(CInt(u)))).Id).ToList())
        End If
        Dim attr As TransactionAttribute = CType(cmdType.GetCustomAttributes(GetType(TransactionAttribute), True).FirstOrDefault(), TransactionAttribute)
        Dim automatic As Boolean = attr IsNot Nothing AndAlso attr.Mode = TransactionMode.Automatic
        Dim trans As Transaction = Nothing
        If automatic Then
            trans = New Transaction(doc, command)
            trans.Start()
        End If
        Dim res As Result = cmd.Execute(New ExternalCommandData(uiApp), message, New ElementSet())
        If automatic Then
            If res = Result.Succeeded Then trans.Commit() Else trans.RollBack()
        End If
        If res = Result.Succeeded Then doc.SaveModel()
        Return res
    End Function
End Module
