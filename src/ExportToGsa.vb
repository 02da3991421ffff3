' Runs as a Revit external command that gathers export settings through ExportToGsaForm and then
' may perform the export through ExportToGsaLogForm. Execute derives default output and log file
' names from the active document's path and presets the dialog. After the dialog it copies the
' ordered option list and shared-parameter choice into the public fields. Both forms receive this
' command object, and Execute never sets m_bDo itself; it reads the flag after the first dialog to
' decide whether the log form runs.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Imports Pellenex.Gsa.DotNetHelpers

''' <summary>
''' Revit wraps Execute in a transaction automatically, and the model is not regenerated between API
''' calls unless requested.
''' </summary>
<Transaction(TransactionMode.Automatic)> _
<Journaling(JournalingMode.UsingCommandData)> _
<Regeneration(RegenerationOption.Manual)> _
Public Class ExportToGsa
  Implements IExternalCommand

#Region "Classwide Variables"
    Private Const CommandName As String = "Export to Pellenex GSA"
    Public m_bDo As Boolean = False
    Public m_bExportElem As Boolean = False
    Public m_bExportSel As Boolean = False
    Public m_bExportAllSec As Boolean = False
    Public m_bSyncExisting As Boolean = False
    Public m_bOpenGsa As Boolean = True
    Public m_sGsaFileName As String = ""
    Public m_sLogFileName As String = ""
    Public m_revitObj As UIApplication = Nothing
    Public m_bGsaSectionFromDescSharedParameter As Boolean = False
    Public m_bGsaSectionFromNameSharedParameter As Boolean = False
    Public m_bRevitArea As Boolean = False
    Public m_bRevitLine As Boolean = False
    Public m_sTypeName As String = ""
    Public m_bNoOffset As Boolean = True
    Public m_Priority As List(Of String)
    Public m_bCreateSharedParameter As Boolean
#End Region 'Classwide Variables

#Region "Implementation of IExternalCommand"
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        m_revitObj = commandData.Application
        Dim DocName As String = m_revitObj.ActiveUIDocument.Document.PathName
        m_sGsaFileName = Utils.ChangeFileExt(DocName, "gwb")
        m_sLogFileName = Utils.ChangeFileExt(m_sGsaFileName, "rtf")
        Dim resourceNames As IDictionary(Of String, String) = m_revitObj.Application.GetLibraryPaths()
        m_bCreateSharedParameter = False
        Dim exForm As New ExportToGsaForm(Me)
        ' A fresh list on each run, so priorities from an earlier run are not carried over.
        m_Priority = New List(Of String)
        With exForm
            .gsaFilenameTextBox.Text = m_sGsaFileName
            .membersLayerRadioButton.Checked = True
            ' With nothing selected, exporting the selection is disabled and all entities are
            ' chosen; otherwise the selection is the default.
            If m_revitObj.ActiveUIDocument.Selection.GetElementIds().Count < 1 Then
                .allEntitiesRadioButton.Checked = True
                .selectedEntitiesRadioButton.Enabled = False
            Else
                .selectedEntitiesRadioButton.Checked = True
                .selectedEntitiesRadioButton.Enabled = True
            End If
            .allSectionsRadioButton.Checked = True
            .openGsaSessionCheckBox.Checked = True

            Try
                .ShowDialog()
            Catch ex As Exception
                message = exForm.Text & " - failed."
                exForm.Dispose()
                Return Result.Failed
            End Try

            ' m_Priority keeps the items in the list box's order.
            For Each _Items As String In .lstExportOption.Items
                m_Priority.Add(_Items)
            Next _Items
            m_bCreateSharedParameter = .ChkShared.Checked
        End With
        ' Only the GSA object is used after this: the dialog itself is released.
        exForm.Dispose()

        If Me.m_bDo Then
            Dim exLogForm As LogForm = New GsRevit.ExportToGsaLogForm(Me, Me.m_sLogFileName, True, exForm.m_gsaObj)
            exLogForm.Text = "Export to Pellenex GSA - Log: " & m_sLogFileName
            ' On any exception the user is told, message carries the exception text and Failed is
            ' returned; Finally disposes the log form on both paths.
            Try
                exLogForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show("Export failed")
                message = ex.Message & ". " & exLogForm.Text & " - failed."
                Return Result.Failed
            Finally
                exLogForm.Dispose()
            End Try
        End If

        ' Also returned when m_bDo is False, that is, when no export ran.
        Return Result.Succeeded
    End Function

#End Region 'Implementation of IExternalCommand

End Class
