' Shows a grid dialog in which the user maps each framing or column section of a shared section
' map to a number, a name and a description, and writes the choices back into that map. The
' constructor keeps the caller's map, element set and shared-parameter flag, then calls FillData
' at once, so the flag must be known before the form is built. FillData puts each row's map key in
' column 0. GetData runs only from the OK button and uses that key to find the entry to update, so
' Cancel leaves the map unchanged.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Public Class ExportMappingForm
#Region "Classwide Variables"
    ''' <summary>
    ''' Keyed by section reference, and the same list object the caller passed in, so GetData's
    ''' edits land in the caller's entries.
    ''' </summary>
    Dim m_SectionMap As SortedList(Of Integer, SymbolSection)
    Dim m_allElements As ElementSet
    ''' <summary>
    ''' When True, FillData offers descriptions read from the model's instances rather than only the
    ''' stored GsaDesc.
    ''' </summary>
    Dim m_bGsaSecFromRevitSharedParam As Boolean = False
#End Region 'Classwide Variables

#Region "Constructor"
    ' The constructor stores the input
    ' parameters and fills the grid
    ' of the form.
    Public Sub New(ByRef SectionMap As SortedList(Of Integer, SymbolSection), ByRef allElements As Autodesk.Revit.DB.ElementSet, ByRef bGsaSecFromRevitSharedParam As Boolean)
        InitializeComponent()
        m_SectionMap = SectionMap
        m_allElements = allElements
        m_bGsaSecFromRevitSharedParam = bGsaSecFromRevitSharedParam
        FillData()
    End Sub
#End Region 'Constructor

    ''' <summary>
    ''' Returns the distinct, non-empty descriptions that RevitUtil.FindGSASectionDesc gives for the
    ''' beam, brace or column family instances whose type's UniqueId equals symsec.uid, in
    ''' first-seen order. For example, three instances giving A, B and A yield [A, B]. No match
    ''' gives an empty list.
    ''' </summary>
    Public Function FamilyOfEqualSectionDescripInsharedParameter(ByRef symsec As SymbolSection) As List(Of String)
        Dim sOutput As List(Of String) = New List(Of String)
        Dim element As Element
        Dim nCount As Integer = 0
        Dim instance As FamilyInstance
        For Each element In m_allElements
            'check whether element is family instance
            If (TypeOf element Is FamilyInstance) Then
                instance = element
                If (StructuralType.Beam = instance.StructuralType Or
                StructuralType.Brace = instance.StructuralType Or
                StructuralType.Column = instance.StructuralType) Then
                    If (instance.Symbol.UniqueId.Equals(symsec.uid)) Then
                        Dim sec As String = RevitUtil.FindGSASectionDesc(instance)
                        If (String.IsNullOrEmpty(sec).Equals(False) AndAlso sOutput.Contains(sec) = False) Then
                            sOutput.Add(sec)
                        End If
                    End If
                End If
            End If
        Next
        Return sOutput
    End Function

#Region "Accessor/Mutator"
    Public Sub GetData()
        ' retrieve the data from the grid
        ' and populate the section map with it.
        Dim idxRow As Integer
        Dim usedId As Integer
        For idxRow = 0 To Me.grdExportMapping.Rows.Count - 1
            ' Only rows with all four cells filled are read; a row with any empty cell is passed
            ' over and its map entry keeps its old values.
            If Me.grdExportMapping.Rows(idxRow).Cells(0).Value IsNot Nothing AndAlso Me.grdExportMapping.Rows(idxRow).Cells(1).Value IsNot Nothing AndAlso Me.grdExportMapping.Rows(idxRow).Cells(2).Value IsNot Nothing AndAlso Me.grdExportMapping.Rows(idxRow).Cells(3).Value IsNot Nothing Then
                ' If the number does not convert to an integer or the key is not in the map, the
                ' exception is caught, that row is skipped and the remaining rows are still read.
                Try
                    ' Column 0 holds the section map key that FillData wrote.
                    usedId = Convert.ToInt32(Me.grdExportMapping.Rows(idxRow).Cells(0).Value)
                    m_SectionMap(usedId).GsaSecNum = Convert.ToInt32(Me.grdExportMapping.Rows(idxRow).Cells(1).Value.ToString)
                    m_SectionMap(usedId).GsaSecName = Me.grdExportMapping.Rows(idxRow).Cells(2).Value.ToString
                    m_SectionMap(usedId).GsaDesc = Me.grdExportMapping.Rows(idxRow).Cells(3).Value.ToString
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' A map entry gets no row if it is null, has slab or unknown usage, or has an empty GsaDesc.
    ''' idxRow counts added rows apart from the map index: with keys 3, 7 and 9 where 7 is a slab,
    ''' key 3 goes to row 0 and key 9 to row 1.
    ''' </summary>
    Public Sub FillData()
        ' Update the grid with section map information
        Dim nCount As Integer = 0
        Dim idxRevitSecMap As Integer = 0
        Dim idxRow As Integer = 0
        Dim Value As Integer = 0
        Dim i As Integer = 0
        For idxRevitSecMap = 0 To (Me.m_SectionMap.Count - 1)
            Dim secRef As Integer
            secRef = Me.m_SectionMap.Keys(idxRevitSecMap)
            Dim section As SymbolSection = m_SectionMap(secRef)
            If section IsNot Nothing Then
                If (section.Usage.Equals(Pellenex.Gsa.DotNetHelpers.GsaComUtil.SectionUsage.SectionUsage_Slab)) Then
                    Continue For
                End If
                If (section.Usage.Equals(Pellenex.Gsa.DotNetHelpers.GsaComUtil.SectionUsage.SectionUsage_Unknown)) Then
                    Continue For
                End If
                If (String.IsNullOrEmpty(section.GsaDesc).Equals(False)) Then
                    Dim sSectionDescriptionList As List(Of String) = Nothing
                    ' With the flag set, the choices come from this type's instances, and the
                    ' stored GsaDesc is used only when none carries a description. A stored X with
                    ' instances giving Y therefore offers only Y.
                    If (m_bGsaSecFromRevitSharedParam.Equals(True)) Then
                        sSectionDescriptionList = FamilyOfEqualSectionDescripInsharedParameter(section)
                        If (sSectionDescriptionList.Count.Equals(0)) Then
                            sSectionDescriptionList.Add(section.GsaDesc)
                        End If
                    Else
                        sSectionDescriptionList = New List(Of String)
                        sSectionDescriptionList.Add(section.GsaDesc)
                    End If

                    If (sSectionDescriptionList.Count > 0) Then
                        grdExportMapping.Rows.Add()
                        Me.grdExportMapping.Rows(idxRow).Cells(0).Value = secRef.ToString
                        Dim comboBoxCellSecRef As DataGridViewComboBoxCell = Me.grdExportMapping.Rows(idxRow).Cells(1)
                        comboBoxCellSecRef.Items.Clear()
                        ' Offers 1 through the map's size, e.g. "1" to "5" for five entries, and
                        ' starts at the row's own key.
                        For Value = 1 To Me.m_SectionMap.Count
                            comboBoxCellSecRef.Items.Add(Value.ToString)
                        Next
                        comboBoxCellSecRef.Value = secRef.ToString
                        Me.grdExportMapping.Rows(idxRow).Cells(2).Value = section.GsaSecName
                        Dim GsaDesComboBox As DataGridViewComboBoxCell = Me.grdExportMapping.Rows(idxRow).Cells(3)
                        ' Bound to the list with its first entry preselected, which is what
                        ' GetData reads back if left unchanged.
                        GsaDesComboBox.DataSource = sSectionDescriptionList
                        GsaDesComboBox.Value = sSectionDescriptionList(0)
                        If (section.Usage.Equals(Pellenex.Gsa.DotNetHelpers.GsaComUtil.SectionUsage.SectionUsage_Column)) Then
                            Me.grdExportMapping.Rows(idxRow).Cells(4).Value = "Column"
                        Else
                            Me.grdExportMapping.Rows(idxRow).Cells(4).Value = "Framing"
                        End If
                        Me.grdExportMapping.EndEdit()
                        idxRow = idxRow + 1
                    End If
                End If
            End If
        Next

    End Sub
#End Region 'Accessors & Mutators

#Region "Event Handlers"
    ' Event handler for OK button
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The grid is copied into the section map before the result is set, so the caller already
        ' sees the edits when the modal dialog returns OK.
        GetData()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ' Event handler for Cancel button
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The help file is expected in this assembly's folder, and the path is cut at the last
        ' separator (\ or /).
        Dim strhelpFilePath As String = Me.GetType.Assembly.Location
        strhelpFilePath = strhelpFilePath.Substring(0, strhelpFilePath.LastIndexOfAny("\/".ToCharArray()))
        strhelpFilePath = strhelpFilePath & "\gsa.chm"
        System.Windows.Forms.Help.ShowHelp(Me, strhelpFilePath, "gsa.chm::/gsrevit_exporttogsa.html")
    End Sub
#End Region 'Event Handlers
End Class
