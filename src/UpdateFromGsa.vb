' Revit external command that asks the user to confirm, derives a GSA file path and a log path
' from the active document, and shows an options form that receives this command instance. It then
' copies the form's selections into public fields. Only if m_bDo is True after that form closes
' does it run a log form inside one transaction, committing on success and rolling back on any
' exception. The small classes hold section mapping data, 2D property mapping data and a list of
' line references per node.
Imports System.Collections
Imports System.Windows.Forms
Imports System.IO
Imports System.Linq
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Pellenex.Gsa.DotNetHelpers

Public Class SymbolSection

  ''' <summary>
  ''' secDesc defaults to an empty string, so a section can be built from its name alone while the
  ''' other fields keep their initializers.
  ''' </summary>
  Public Sub New(ByVal secName As String, Optional ByVal secDesc As String = "")
    GsaSecName = secName
    GsaDesc = secDesc
  End Sub

  Public Sub New()

  End Sub

  Public TypeName As String = ""
  Public SymbolName As String = ""
  Public FamilyName As String = ""
  Public uid As String = ""
  Public RevitSymboluid As String = ""
  Public RvtMatID As String = ""
  Public GsaSecName As String = ""
  Public GsaDesc As String = ""
  ''' <summary>
  ''' Usage has no initializer, so it starts at the enum's default zero value.
  ''' </summary>
  Public Usage As Pellenex.Gsa.DotNetHelpers.GsaComUtil.SectionUsage
  Public GsaSecNum As Integer = 0
  Public newlyImported As Boolean = False
End Class

Public Class Symbol2dProp

  Public SymName As String = ""
  Public GsaPropName As String = ""
  Public sid As String = ""
  Public GsaPropNum As Integer = 0
  Public symbol As ElementType = Nothing

End Class

Public Class NodeLines
  ''' <summary>
  ''' The list is created per instance, so each NodeLines starts with its own empty list.
  ''' </summary>
  Public lineRefs As ArrayList = New ArrayList
End Class

#Region "IFU Class"
''' <summary>
''' Top level class that builds the Revit model based on a GSA model
''' </summary>
''' <remarks></remarks>
<Regeneration(RegenerationOption.Manual), Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateFromGsa
  Implements Autodesk.Revit.UI.IExternalCommand

  ''' <summary>
  ''' Execute runs the update only when this is True after the options form closes.
  ''' </summary>
  Public m_bDo As Boolean = False
  Public m_bExportElem As Boolean = False
  Public m_strV As String
  Public m_strI As String
  Public m_strH As String
  Public m_bMemberType As Boolean
  Public m_sGsaFileName As String = ""
  Public m_sLogFileName As String = ""
  Public m_MapUsingSharedParam As Boolean = True
  Public m_bDelete As Boolean = True
  Public m_bSharedID As Boolean = True
  Public m_revitObj As UIApplication = Nothing
  Public m_bNoOffset As Boolean = True
  Public m_bAlign As Boolean = False
  Private Const CommandName As String = "Update from Pellenex GSA"


  Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
    m_revitObj = commandData.Application

    Dim res As DialogResult = MessageBox.Show("This operation will modify the GSA file to write " &
     "synchronisation data. Do you wish to continue?", "Warning", MessageBoxButtons.YesNo)

    If (res = Windows.Forms.DialogResult.No) Then
      'reply was no so don't continue
      Return Autodesk.Revit.UI.Result.Cancelled
    End If

    m_sGsaFileName = Utils.ChangeFileExt(m_revitObj.ActiveUIDocument.Document.PathName, "gwb")
    m_sLogFileName = Utils.ChangeFileExt(m_sGsaFileName, "rtf")

    Dim ufg As New UpdateFromGsaForm(Me)
    ' Without an existing GSA file the path box shows "*" and the tolerance and vertical element
    ' groups are disabled.
    If File.Exists(m_sGsaFileName) Then
      ufg.gsaFilenameTextBox.Text = m_sGsaFileName
    Else
      ufg.gsaFilenameTextBox.Text = "*"
      ufg.GroupBox_Tol.Enabled = False
      ufg.GroupBox_VerticalElems.Enabled = False
    End If

    Try
     ufg.ShowDialog()
    Catch ex As Exception
      message = ufg.Text & " - failed."
      Return Result.Failed
    End Try

    ' These reads must come before ufg.Dispose below.
    m_strV = ufg.cbVer.GetItemText(ufg.cbVer.SelectedItem)
    m_strH = ufg.cbHoz.GetItemText(ufg.cbHoz.SelectedItem)
    m_strI = ufg.cbInc.GetItemText(ufg.cbInc.SelectedItem)
    m_bMemberType = ufg.chkMemberType.Checked
    ufg.Dispose()
    If m_bDo Then

      Dim log As New UpdateFromGsaLogForm(Me, m_sLogFileName, True)

      log.Text = "Update from Pellenex GSA - Log: " & m_sLogFileName
      log.SetComparisonTolParams(ufg.m_TolCoorComparison, ufg.m_sTolUnits)
      ' The command is in manual transaction mode, so the update's model changes need their own.
      Dim trans As New Transaction(m_revitObj.ActiveUIDocument.Document, CommandName)
      trans.Start()
      Try
        log.ShowDialog()
      Catch ex As Exception
        ' Any exception from the log dialog undoes every change made in this transaction and
        ' reports Failed.
        trans.RollBack()
        MessageBox.Show("Update failed")
        message = ex.Message & ". " & log.Text & " - failed."
        Return Result.Failed
      Finally
        log.Dispose()
      End Try
      ' Reached only when the log dialog returned without throwing.
      trans.Commit()
    End If
    ' Succeeded is returned whether or not the update ran.
    Return Result.Succeeded

  End Function


End Class


#End Region
