Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports System.Collections.Generic
Imports Pellenex.Gsa.DotNetHelpers

''' <summary>
''' This form runs the whole update from a GSA file once shown. It updates materials, sections,
''' levels, grids and framing in the active Revit document, writes new SIDs back to the file,
''' and logs progress as RTF.
''' </summary>
Public Class UpdateFromGsaLogForm
    Inherits LogForm

    'string and coordinate data types used for API
    Private Origin As XYZ = Nothing

    'publilc variables as the class is supposed to handle all
    'the operations of the export process
    Private m_dataBuffer As UpdateFromGsa = Nothing

    Private m_revitObj As Autodesk.Revit.UI.UIApplication = Nothing

    Private m_gsaObj As New GsaComUtil


    Private m_sEnt As String
    Private m_sBeamKey As String
    Private m_iPosnGrpNum As Integer
    Private m_iPosnNode1 As Integer
    Private m_iPosnNode2 As Integer

    'Tolerance used for all coordinate comparisons
    Private m_TolCoorComparison As Double
    Private m_bDone As Boolean
    'Flag to indicate whether to select beams or braces on import
    Private m_framingTypeChoice As FramingType = FramingType.HorizontalBeam_NonHorizontalBrace

    'Members created as beams
    'When ImportNewSections function returns, this variable (of type map)
    'will hold all new Revit beam family types created on the fly.
    'Or family types for Beams selected by the user (from Revit
    'model) in the manual selection process 
    Dim newSections As New SortedList(Of Integer, SymbolSection)   'GSA section index against Revit family type (name+id)

    Private m_numBeamsUpdated As Integer
    Private m_numColsUpdated As Integer
    Private m_numBracesUpdated As Integer
    Private m_numSymbolChanges As Integer

    Private m_elemIDList As List(Of Integer)               'List of all the elements being updated
    Private m_bColumnOrnChanged As Boolean
    Private m_bCurvedMembers As Boolean
    Private m_newFraming As Integer
    Private m_newColumns As Integer

    Private m_numGridLineUpdated As Integer

    Private m_sModifiedElemsList As String
    Private m_sDeletedElemsList As String
    Private m_sDeletedLevelsList As String
    Private m_sDeletedGridList As String

    Private m_MaterialMap As SortedList(Of Integer, String)           'UID Mapping between GSA and Revit
    Private m_SectionMap As SortedList(Of Integer, SymbolSection)           'UID Mapping between GSA and Revit
    Private m_FamilyMap As SortedList(Of Integer, FamilyInstance)
    Private m_FamilyMapGsa As SortedList(Of Integer, String)
    Private m_LevelMap As SortedList(Of Integer, Level)             'UID Mapping between GSA and Revit
    Private m_GridMap As SortedList(Of Integer, Grid)              'UID Mapping between GSA and Revit

    Private m_listLoadedFramingSymbols As SortedList(Of String, String)
    Private m_listLoadedColumnSymbols As SortedList(Of String, String)

    Private m_listLoadedFramingSymbolsName As SortedList(Of String, String)
    Private m_listLoadedColumnSymbolsName As SortedList(Of String, String)

    Private m_listLoadedFramingSymbolsDesc As SortedList(Of String, String)
    Private m_listLoadedColumnSymbolsDesc As SortedList(Of String, String)

    Private m_listLoadedFramingSymbolsNameUID As SortedList(Of String, String)
    Private m_listLoadedColumnSymbolsNameUID As SortedList(Of String, String)

    Private m_listLoadedFramingSymbolsDescUID As SortedList(Of String, String)
    Private m_listLoadedColumnSymbolsDescUID As SortedList(Of String, String)

    Private m_mapLevels As SortedList(Of Double, String)
    Private m_allElements As ElementSet                                ' To get all the element

    Private m_selection As ElementSet                                  'A set of user selected elements
    Private m_bNameMap As Boolean
    Private m_bDescMap As Boolean

    Private m_units As GsaComUtil.Units

    Private GridPlaneCount As Integer
    Private GridLineCount As Integer
    Private FramCount As Integer
    Private ColCount As Integer
    Private strParam As String

    Public Sub New(ByVal dataBuffer As UpdateFromGsa, ByVal sLogFilename As String, ByVal bAutoSave As Boolean)

        MyBase.New(sLogFilename, bAutoSave)

        InitializeComponent()

        m_dataBuffer = dataBuffer
        m_revitObj = dataBuffer.m_revitObj
        m_bNameMap = False
        m_bDescMap = False

        'initialisations
        m_sEnt = "MEMBER"
        m_sBeamKey = "MEMBER"
        m_iPosnGrpNum = 5
        m_iPosnNode1 = 6
        m_iPosnNode2 = 7
        ' Coordinate comparisons use 0 until SetComparisonTolParams is called.
        m_TolCoorComparison = 0
        m_bDone = False
        m_numBeamsUpdated = 0
        m_numColsUpdated = 0
        m_numBracesUpdated = 0
        m_numSymbolChanges = 0

        m_elemIDList = New List(Of Integer)
        m_sModifiedElemsList = ""
        m_sDeletedElemsList = ""
        m_sDeletedLevelsList = ""
        m_sDeletedGridList = ""

        m_bColumnOrnChanged = False
        m_bCurvedMembers = False
        m_newFraming = 0
        m_newColumns = 0
        m_numGridLineUpdated = 0

        m_allElements = New ElementSet
        m_MaterialMap = New SortedList(Of Integer, String)

        m_SectionMap = New SortedList(Of Integer, SymbolSection)
        m_FamilyMap = New SortedList(Of Integer, FamilyInstance)
        m_FamilyMapGsa = New SortedList(Of Integer, String)

        m_LevelMap = New SortedList(Of Integer, Level)
        m_GridMap = New SortedList(Of Integer, Grid)

        m_listLoadedFramingSymbols = New SortedList(Of String, String)
        m_listLoadedColumnSymbols = New SortedList(Of String, String)

        m_listLoadedFramingSymbolsName = New SortedList(Of String, String)
        m_listLoadedColumnSymbolsName = New SortedList(Of String, String)

        m_listLoadedFramingSymbolsDesc = New SortedList(Of String, String)
        m_listLoadedColumnSymbolsDesc = New SortedList(Of String, String)

        m_listLoadedFramingSymbolsNameUID = New SortedList(Of String, String)
        m_listLoadedColumnSymbolsNameUID = New SortedList(Of String, String)

        m_listLoadedFramingSymbolsDescUID = New SortedList(Of String, String)
        m_listLoadedColumnSymbolsDescUID = New SortedList(Of String, String)

        ' Level elevations are keyed through ElevationComparer, so the comparer decides which
        ' elevations count as one level.
        m_mapLevels = New SortedList(Of Double, String)(RevitUtil.ElevationComparer())

        GridPlaneCount = 0
        GridLineCount = 0
        FramCount = 0
        ColCount = 0
        strParam = ""

    End Sub

    ''' <summary>
    ''' Runs the update only once, on the first activation. m_bDone is set before DoWork starts,
    ''' so a later activation cannot begin a second pass over the same file while DoWork is
    ''' still running. That can happen when the modal section mapping dialog closes and focus
    ''' comes back to this form.
    ''' </summary>
    Private Sub UpdateFromGsaLogForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        If Not m_bDone Then
            m_bDone = True

            saveLogButton.Enabled = False
            closeButton.Enabled = False

            DoWork()

            saveLogButton.Enabled = True
            closeButton.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Builds the entire selection set for the collection 
    ''' The elements collected are FloorInstance,FamilyInstance, Wall,Levels and Grids
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSelection()
        Dim iCountElements As Integer = 0

        ' Only elements with category information are collected.
        Dim typeFilterStb As New ElementClassFilter(GetType(HostObject))
        Dim typeFilterFam As New ElementClassFilter(GetType(FamilyInstance))
        Dim typeFilterGrid As New ElementClassFilter(GetType(Grid))
        Dim typeFilterLevel As New ElementClassFilter(GetType(Level))

        Dim typeFilters As New List(Of ElementFilter)()


        typeFilters.Add(typeFilterStb)
        typeFilters.Add(typeFilterFam)
        typeFilters.Add(typeFilterGrid)
        typeFilters.Add(typeFilterLevel)

        Dim multiTypeFilter As New LogicalOrFilter(typeFilters)


        Dim fec As New FilteredElementCollector(m_dataBuffer.m_revitObj.ActiveUIDocument.Document)
        fec.WherePasses(multiTypeFilter)

        Dim fecIterator As Collections.IEnumerator = fec.GetElementIterator()
        fecIterator.Reset()

        ' Among family instances, only beams, braces and columns are collected. Floors are
        ' collected only when structural, and walls only when bearing, not curtain, and with
        ' an analytical model. All levels and grids are collected.
        Do While fecIterator.MoveNext()
            If (TypeOf fecIterator.Current Is FamilyInstance) Then

                Dim fi As FamilyInstance = CType(fecIterator.Current, FamilyInstance)
                If StructuralType.Beam = fi.StructuralType Or StructuralType.Brace = fi.StructuralType Or StructuralType.Column = fi.StructuralType Then
                    m_allElements.Insert(fi)
                End If
            ElseIf (TypeOf fecIterator.Current Is Floor) Then

                Dim fr As Floor = CType(fecIterator.Current, Floor)
                If fr.Category Is Nothing Then
                    Continue Do
                End If
                Dim param As Parameter = fr.Parameter(BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL)
                If param Is Nothing = False Then
                    ' FLOOR_PARAM_IS_STRUCTURAL is 1 for structural floors.
                    If param.AsInteger = 1 Then
                        m_allElements.Insert(fr)
                    End If
                End If
            ElseIf (TypeOf fecIterator.Current Is Wall) Then

                Dim wall As Wall = CType(fecIterator.Current, Wall)
                If wall.Category Is Nothing Then
                    Continue Do
                End If
                If wall.GetAnalyticalModel Is Nothing Then
                    Continue Do
                End If
                If Autodesk.Revit.DB.Structure.StructuralWallUsage.NonBearing = wall.StructuralUsage Then
                    Continue Do
                End If
                If Autodesk.Revit.DB.WallKind.Curtain = wall.WallType.Kind Then
                    Continue Do
                End If
                m_allElements.Insert(wall)

            ElseIf (TypeOf fecIterator.Current Is Level) Then

                Dim lvl As Level = CType(fecIterator.Current, Level)
                m_allElements.Insert(lvl)
            ElseIf (TypeOf fecIterator.Current Is Grid) Then

                Dim grid As Grid = CType(fecIterator.Current, Grid)
                m_allElements.Insert(grid)
            End If

        Loop

        ' These maps are looked up by GSA number. They are the fallback when a stored SID no
        ' longer resolves, and the Delete methods use them to decide what to keep.
        m_FamilyMap = RevitUtil.GetFamilyInstanceMap(m_allElements)
        m_LevelMap = RevitUtil.GetLevelInstanceMap(m_allElements)
        m_GridMap = RevitUtil.GetGridInstanceMap(m_allElements)
    End Sub

    Public Sub SetComparisonTolParams(ByVal tol As Double, ByVal unit_string As String)

        ' The tolerance is converted into feet, the unit of all Revit coordinates. Example: 5
        ' mm gives 5 × 0.00328 = 0.0164 ft, and 6 in gives 0.5 ft. Any other unit string
        ' leaves the tolerance at its previous value, which is 0 after construction.
        Select Case unit_string
            Case "mm"
                m_TolCoorComparison = tol * 0.00328
            Case "ft"
                m_TolCoorComparison = tol
            Case "in"
                m_TolCoorComparison = tol / 12.0
        End Select

    End Sub

    Public Sub SetFramingElemsOption(ByVal framingType As FramingType)
        m_framingTypeChoice = framingType
    End Sub

    Public Sub DoWork()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'check for log file (already created by the main create geometry class)
        'if the file is present, then its content are loaded in the RTF control
        If System.IO.File.Exists(m_sLogFilename) Then
            logRichTextBox.LoadFile(m_sLogFilename)
            AppendRtf("________________________________________________________________________\par\par")
        End If

        AppendRtf("\b Started\b0  " & DateTime.Now.ToString() & _
                  "    - running " & Me.GetType().Assembly.GetName().Name & _
                  " " & Me.GetType().Assembly.GetName().Version.ToString() & "\par")

        'Open GSA file
        Dim sGsaFilename As String = m_dataBuffer.m_sGsaFileName.Replace("\", "\\")
        ' Only sGsaFilename, which is used in the RTF log, has its backslashes doubled,
        ' because a single backslash starts an RTF control word. The file itself is opened
        ' with the plain path.
        m_gsaObj.GsaOpenFile(m_dataBuffer.m_sGsaFileName)

        'Load all the model parameters stored in the file
        Dim params As New SortedList(Of String, String)
        Dim bOpen As Boolean = m_gsaObj.ParseModelSid(params)

        ' Without model parameters there is nothing to match against, so the run stops before
        ' any Revit change.
        If bOpen = False Or params.Count = 0 Then
            AppendRtf("\par\b Invalid File OR model was not exported from a GsRevit session")
            Return
        End If

        'GSA file name appended to RTF
        AppendRtf("\b Update from \b0 " & sGsaFilename)

        ' With alignment on, GSA coordinates are offset by the project base point, for new and
        ' existing instances, levels and grids alike; otherwise the offset is zero.
        If m_dataBuffer.m_bAlign = True Then
            Dim oPoint As IList(Of XYZ)
            oPoint = RevitUtil.GetProjectBasePoint(m_revitObj)
            Origin = New XYZ(oPoint(0).X, oPoint(0).Y, oPoint(0).Z)
        Else
            Origin = New XYZ(0, 0, 0)
        End If

        Dim layer As String = ""
        params.TryGetValue("layer", layer)

        ' The analysis layer is held in the element tables (EL and EL_BEAM) and the design
        ' layer in members. m_sEnt selects which table the whole run reads.
        If String.Equals(layer, "analysis") Then
            AppendRtf(" - ANALYSIS LAYER\par")
            m_sEnt = "EL"
            m_sBeamKey = "EL_BEAM"
            m_gsaObj.SelType = (GsaComUtil.EntType.eType_ELEMENT)
        Else
            AppendRtf(" - DESIGN LAYER\par")
            m_gsaObj.SelType = (GsaComUtil.EntType.eType_MEMBER)
        End If

        'Get the current selection from the Revit model
        SetSelection()

        'Update units 
        CheckUnits(params)

        'Update materials
        CheckMaterials()

        'mapping here gets the selected beams and braces with their revit
        'symbol type in a map <key, value> pair which can be used later
        'and cross referred from the user defined GSA section file while
        ' creating new geometry
        MapSections()

        'Delete grid, level and the elements
        If m_dataBuffer.m_bDelete Then
            ' Deletion runs after SetSelection, which built the shared-parameter maps it
            ' checks, and before any creation, so those maps hold only elements that existed
            ' before this run. Grid lines go first, then levels, then instances.
            DeleteGridLine()
            DeleteLevel()
            DeleteInstance()
        End If

        'Update grid, level and the elements
        CheckGridPlanes()
        ' Grid planes are checked before this so that m_mapLevels is filled before
        ' CheckElements places columns and framing against levels.
        CheckGridLines()
        CheckElements()

        ' Saving writes back the SIDs set during the run for new levels, grids, sections and
        ' instances. Later updates use them to match by UID.
        m_gsaObj.GsaSaveFile("")
        m_gsaObj.GsaCloseFile()

        AppendRtf("\par Support:  mailto:support@helpdesk.example")
        AppendRtf("\par")

        AppendRtf("\b Completed\b0  " & DateTime.Now.ToString() & "\par")

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub CheckUnits(ByRef params As SortedList(Of String, String))

        If params.ContainsKey("units") Then
            Dim units As String = params.Item("units")

            ' Imperial units are used only when the file says imperial and the Revit document
            ' also displays imperial units. "metric" always selects millimetres, and any other
            ' value leaves m_units unchanged.
            If String.Equals(units, "imperial") And DisplayUnit.IMPERIAL = m_revitObj.ActiveUIDocument.Document.DisplayUnitSystem Then
                m_units = (GsaComUtil.Units.eUnitsim)
            ElseIf String.Equals(units, "metric") Then
                m_units = (GsaComUtil.Units.eUnitsmm)
            End If
        End If

        ' Conversion factors such as m_cfLength are assigned whatever the units entry says,
        ' before any coordinate is read.
        m_gsaObj.RevitUnits = m_units
        m_gsaObj.AssignUnitsCF()

    End Sub

    'check materials in GSA model vs materials in Revit model, and update
    'accordingly
    Private Sub CheckMaterials()

        Dim sUid As String
        Dim iNumMat As Integer = m_gsaObj.HighestMaterial()
        Dim iMat As Integer

        AppendRtf("\par \b Checking Materials... \b0 \par")

        ' Material numbers run from 1 to the highest, and gaps are skipped. Only isotropic
        ' materials are updated and mapped, and m_MaterialMap gets an entry even when the SID
        ' is empty.
        For iMat = 1 To iNumMat

            'if entity not defined, skip to next
            If Me.m_gsaObj.MaterialExists(iMat) = False Then
                Continue For
            End If

            'else, is it isotropic
            If m_gsaObj.MaterialIsIsotropic(iMat) Then

                'load the SID and try to find it in Revit model
                sUid = m_gsaObj.MaterialSid(iMat)
                UpdateMaterial(sUid, iMat)
                m_MaterialMap(iMat) = sUid

            End If
        Next

        AppendRtf("\b Done. \b0 \par")
    End Sub

    ''' <summary>
    ''' Updates Revit material (material defined in GSA could already exist) 
    ''' from information in GSA model
    ''' </summary>
    ''' <param name="uidMat">UID of Revit material, or Nothing if non-existent</param>
    ''' <param name="iMat"></param>
    ''' <remarks></remarks>
    Private Sub UpdateMaterial(ByVal uidMat As String, ByVal iMat As Integer)

        ' An empty SID means the material has no Revit counterpart; nothing is created here.
        If String.IsNullOrEmpty(uidMat) Then
            Exit Sub
        End If

        Dim mat As Material = CType(m_revitObj.ActiveUIDocument.Document.GetElement(uidMat), Autodesk.Revit.DB.Material)

        'update material attributes
        UpdateMaterialAttributes(mat, iMat)

    End Sub

    Private Function UpdateMaterialAttributes(ByRef matObj As Autodesk.Revit.DB.Material, ByVal iMat As Integer) As Boolean
        Dim bRet As Boolean = True

        Dim sMatName As String = ""
        Dim sCodeName As String = ""
        Dim sMatType As String = ""
        Dim dE As Double = 0
        Dim dNu As Double = 0
        Dim dG As Double = 0
        Dim dRho As Double = 0
        Dim dAlF As Double = 0
        Dim dUlt As Double = 0
        Dim dFatTCd As Double = 0
        Dim dFatThr As Double = 0
        Dim dFatSlope As Double = 0
        Dim dYld As Double = 0

        'are these material attributes being used?
        bRet = m_gsaObj.Material(iMat, sMatName, sCodeName, sMatType, dE, dNu, dG, dRho, _
                           dAlF, dYld, dFatTCd, dFatThr, dFatSlope, dUlt)

        ' GSA values are read before the Try, so a failed read returns False without touching
        ' the Revit material.
        If bRet = False Then Return False

        Try

            'conversion to be done for units [m/mm] to [ft/in]
            '[either from GSA or from custom units Imperial/Metric]

            ' Youngs Modulus
            dE *= 0.3048
            ' Each property is written only when it differs by more than its tolerance, so
            ' unchanged materials are not modified. Stresses are read in N/m² and become
            ' Revit's kg/(ft·s²) (× 0.3048), the density kg/m³ becomes kg/ft³ (÷ 35.31).
            If Utils.IsApproxEqual(dE, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1).AsDouble, 1) = False Then
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1).Set(dE)
            End If

            ' Poisson Ratio
            If Utils.IsApproxEqual(dNu, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1).AsDouble, 0.001) = False Then
                ' Poisson's ratio is dimensionless and small, so it uses a tolerance of 0.001
                ' instead of 1.
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1).Set(dNu)
            End If

            'Shear Modulus
            dG *= 0.3048
            If Utils.IsApproxEqual(dG, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1).AsDouble, 1) = False Then
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1).Set(dG)
            End If

            'Density
            dRho /= 35.31
            If Utils.IsApproxEqual(dRho, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT).AsDouble, 1) = False Then
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT).Set(dRho)
            End If

            ' Thermal Expansion Coefficient
            If Utils.IsApproxEqual(dAlF, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1).AsDouble, 1) = False Then
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1).Set(dAlF)
            End If

            'Minimum Yield Stress 
            dYld *= 0.3048
            If Utils.IsApproxEqual(dYld, matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS).AsDouble, 1) = False Then
                matObj.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS).Set(dYld)
            End If

        Catch ex As Exception
            ' Any exception, including a Nothing material or a missing parameter, stops the
            ' remaining writes, and those already made stay.
            bRet = False
        End Try

        Return bRet
    End Function

    'Retrieve sectional information from the GSA model and updates Revit
    Private Sub MapSections()

        AppendRtf("\par \b Checking Families... \b0 \par")

        Dim sUNameGsa As String = ""
        Dim sDescGsa As String = ""
        Dim sUIdGsa As String = ""
        Dim usage As GsaComUtil.SectionUsage = GsaComUtil.SectionUsage.eBoth
        Dim shape As Integer

        Dim framingCategory As New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
        Dim columnCategory As New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)
        Dim multiCategories As LogicalOrFilter
        multiCategories = New LogicalOrFilter(columnCategory, framingCategory)

        Dim uidSection As String = ""
        Dim fam As FamilyInstance
        Dim symName As String

        Dim FamName As String
        Dim descRevit As String
        Dim symIdRevit As String
        Dim symNameRevit As String
        Dim uidKey As String = ""
        Dim symbolUid As String = ""
        Dim bGood As Boolean

        Dim framingCollector As FilteredElementCollector =
                 New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
        framingCollector.WherePasses(multiCategories)

        Dim retElements As System.Collections.Generic.IEnumerator(Of Element) = framingCollector.GetEnumerator()

        ' The first section in number order that carries a "DESC" or "NAME" key sets the
        ' matching mode for the whole run; later sections cannot change it. With neither key,
        ' sections are matched by family type UniqueId.
        For i As Integer = 1 To m_gsaObj.HighestSection()
            m_gsaObj.Section(i, sUNameGsa, sUIdGsa, usage, shape, sDescGsa, uidKey)

            'If section SET by Name/Desc, then create mapping for shared parameter "GSA_ID_FAMILY_INSTANCE_PART"
            If uidKey.Equals("DESC") Then
                m_bDescMap = True
                Exit For
            ElseIf uidKey.Equals("NAME") Then
                m_bNameMap = True
                Exit For
            End If
        Next

        If m_bDescMap Then
            retElements.Reset()
            While (retElements.MoveNext)
                'Get all instances in the model
                If TypeOf (retElements.Current) Is FamilyInstance Then
                    fam = DirectCast(retElements.Current, FamilyInstance)

                    'Get all Family Types in the model
                    Dim symbol As FamilySymbol = fam.Symbol
                    If symbol Is Nothing Then Continue While
                    If symbol.Category Is Nothing Then Continue While
                    If String.IsNullOrEmpty(symbol.Category.Name) Then
                        Continue While
                    End If

                    FamName = symbol.Family.Name + ">" + symbol.Name
                    descRevit = RevitUtil.FindGSASectionDesc(fam)

                    'If shared parameters exist for ALL the instances of the given class, 
                    'then create mapping for shared parameter "GSA_ID_FAMILY_INSTANCE_PART"
                    If String.IsNullOrEmpty(descRevit) Then
                        Continue While
                    End If
                    If (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category)) Then
                        ' Keys combine a prefix from the instance (KeyForMap) with the
                        ' description and are formatted by FormatMapKey. GSA sections below
                        ' build the same shape from usage and description, and only identical
                        ' keys match. Instances with the same key overwrite each other, so the
                        ' last one enumerated wins.
                        descRevit = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(fam) + descRevit)
                        m_listLoadedFramingSymbolsDesc.Item(descRevit) = FamName
                        m_listLoadedFramingSymbolsDescUID.Item(descRevit) = symbol.UniqueId
                    ElseIf (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category)) Then
                        descRevit = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(fam) + descRevit)
                        m_listLoadedColumnSymbolsDesc.Item(descRevit) = FamName
                        m_listLoadedColumnSymbolsDescUID.Item(descRevit) = symbol.UniqueId
                    End If

                End If
            End While

        ElseIf m_bNameMap Then
            retElements.Reset()
            While (retElements.MoveNext)
                'Get all instances in the model
                If TypeOf (retElements.Current) Is FamilyInstance Then
                    fam = DirectCast(retElements.Current, FamilyInstance)

                    'Get all Family Types in the model
                    Dim symbol As FamilySymbol = fam.Symbol
                    If symbol Is Nothing Then Continue While
                    If symbol.Category Is Nothing Then Continue While
                    If String.IsNullOrEmpty(symbol.Category.Name) Then
                        Continue While
                    End If

                    FamName = symbol.Family.Name + ">" + symbol.Name
                    symNameRevit = RevitUtil.FindGSASectionName(fam)

                    'If shared parameters exist for ALL the instances of the given class, 
                    'then create mapping for shared parameter "GSA_ID_FAMILY_INSTANCE_PART"
                    If String.IsNullOrEmpty(symNameRevit) Then
                        Continue While
                    End If
                    If (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category)) Then
                        ' Name keys follow the same rule as description keys: an
                        ' instance-based prefix plus the section name, formatted by
                        ' FormatMapKey, with the last instance enumerated winning.
                        symNameRevit = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(fam) + symNameRevit)
                        m_listLoadedFramingSymbolsName.Item(symNameRevit) = FamName
                        m_listLoadedFramingSymbolsNameUID.Item(symNameRevit) = symbol.UniqueId
                    ElseIf (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category)) Then
                        symNameRevit = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(fam) + symNameRevit)
                        m_listLoadedColumnSymbolsName.Item(symNameRevit) = FamName
                        m_listLoadedColumnSymbolsNameUID.Item(symNameRevit) = symbol.UniqueId
                    End If
                End If
            End While

        Else
            retElements.Reset()
            While (retElements.MoveNext)
                'Get all instances in the model
                If TypeOf (retElements.Current) Is FamilyInstance Then
                    fam = DirectCast(retElements.Current, FamilyInstance)

                    'Get all Family Types in the model
                    symIdRevit = fam.Symbol.UniqueId()
                    Dim symbol As FamilySymbol = fam.Symbol
                    If symbol Is Nothing Then Continue While
                    If symbol.Category Is Nothing Then Continue While
                    If String.IsNullOrEmpty(symbol.Category.Name) Then
                        Continue While
                    End If

                    symName = symbol.Family.Name + ">" + symbol.Name
                    uidSection = symbol.UniqueId

                    If RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category) Then
                        ' Entries are keyed by family type UniqueId, so many instances of one
                        ' type rewrite the same entry.
                        m_listLoadedFramingSymbols.Item(uidSection) = symName
                    ElseIf RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category) Then
                        m_listLoadedColumnSymbols.Item(uidSection) = symName
                    End If
                End If
            End While
        End If

        For i As Integer = 1 To m_gsaObj.HighestSection()

            ' Sections with an empty description are skipped: they are neither mapped nor
            ' offered for import.
            If m_gsaObj.Section(i, sUNameGsa, sUIdGsa, usage, shape, sDescGsa, "") _
                AndAlso String.IsNullOrEmpty(sDescGsa) = False Then

                ' A "%" in a GSA description is replaced by a space and the result is trimmed,
                ' so "A%B " becomes "A B".
                Dim section As New SymbolSection(sUNameGsa, sDescGsa) With {.GsaDesc = sDescGsa.Replace("%", " ").Trim}
                section.GsaSecNum = i
                section.Usage = usage
                section.GsaSecName = sUNameGsa.Trim

                section.uid = RevitUtil.FormatMapKey(sUIdGsa)
                uidKey = ""
                symbolUid = ""

                If m_bDescMap Then
                    uidKey = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(usage) + section.GsaDesc)
                    section.uid = RevitUtil.FormatMapKey(uidKey)
                End If

                If m_bNameMap Then
                    uidKey = RevitUtil.FormatMapKey(RevitUtil.KeyForMap(usage) + section.GsaSecName)
                    section.uid = RevitUtil.FormatMapKey(uidKey)
                End If

                'If section defined in GSA contains a unique id, check if unique Id contained within
                'list of symbols loaded into Revit project
                If String.IsNullOrEmpty(sUIdGsa) = False Then
                    ' Only sections with a SID are matched against loaded types, in every
                    ' mode. Usage must be exactly beam or column, so a section used for both
                    ' never matches here and goes to newSections.
                    bGood = False
                    If m_bDescMap Then
                        If GsaComUtil.SectionUsage.eBeam = usage Then
                            If m_listLoadedFramingSymbolsDesc.ContainsKey(uidKey) Then
                                m_listLoadedFramingSymbolsDescUID.TryGetValue(uidKey, symbolUid)
                                section.RevitSymboluid = symbolUid
                                section.uid = uidKey.Trim
                                bGood = True
                            End If
                        End If

                        If GsaComUtil.SectionUsage.eColumn = usage Then
                            If m_listLoadedColumnSymbolsDesc.ContainsKey(uidKey) Then
                                m_listLoadedColumnSymbolsDescUID.TryGetValue(uidKey, symbolUid)
                                section.RevitSymboluid = symbolUid
                                section.uid = RevitUtil.FormatMapKey(uidKey)
                                bGood = True
                            End If
                        End If
                    ElseIf m_bNameMap Then
                        If GsaComUtil.SectionUsage.eBeam = usage Then
                            If m_listLoadedFramingSymbolsName.ContainsKey(uidKey) Then
                                m_listLoadedFramingSymbolsNameUID.TryGetValue(uidKey, symbolUid)
                                section.RevitSymboluid = symbolUid
                                section.uid = RevitUtil.FormatMapKey(uidKey)
                                bGood = True
                            End If
                        End If

                        If GsaComUtil.SectionUsage.eColumn = usage Then
                            If m_listLoadedColumnSymbolsName.ContainsKey(uidKey) Then
                                m_listLoadedColumnSymbolsNameUID.TryGetValue(uidKey, symbolUid)
                                section.RevitSymboluid = symbolUid
                                section.uid = RevitUtil.FormatMapKey(uidKey)
                                bGood = True
                            End If
                        End If
                    Else
                        If GsaComUtil.SectionUsage.eBeam = usage Then
                            If m_listLoadedFramingSymbols.ContainsKey(sUIdGsa) Then
                                section.uid = RevitUtil.FormatMapKey(sUIdGsa)
                                section.RevitSymboluid = sUIdGsa
                                bGood = True
                            End If
                        End If

                        If GsaComUtil.SectionUsage.eColumn = usage Then
                            If m_listLoadedColumnSymbols.ContainsKey(sUIdGsa) Then
                                section.uid = RevitUtil.FormatMapKey(sUIdGsa)
                                section.RevitSymboluid = sUIdGsa
                                bGood = True
                            End If
                        End If
                    End If

                    ' Matched sections go straight into m_SectionMap, and all others are
                    ' collected in newSections for the mapping dialog.
                    If bGood Then
                        'List of family types present in the Revit model
                        m_SectionMap(i) = section
                        Continue For
                    End If

                End If

                'Section did NOT come with a unique Id defined in the GSA model  OR
                'Unique id defined in GSA section NOT present in the Revit project
                'In all these cases, a new section is created defined as a 
                'SymbolSection object with only "sectionNumber" and "sectionDescr" valid
                newSections.Item(i) = section

            End If
        Next

        ' The dialog opens only when at least one section is unmatched. newSections is a
        ' field, so entries from an earlier call are offered again.
        If newSections.Count > 0 Then

            AppendRtf("\cf2 Importing new families... \cf0 \par")

            'New Revit sections need to be CREATED as a family type or ASSIGNED to
            'existing family types in the Revit project
            'newSections after processing in the function ImportNewSections() will
            'contain the list, mapping GSA section number to Revit
            'section (UID + name)
            ImportNewSections(newSections)
        End If

        AppendRtf("\b Done. \b0 \par")

    End Sub

    Private Sub MapAndCheckSections()

        AppendRtf("\par \b Checking Families... \b0 \par")

        Dim framingCategory As New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
        Dim columnCategory As New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)
        Dim multiCategories As LogicalOrFilter
        multiCategories = New LogicalOrFilter(columnCategory, framingCategory)

        Dim framingCollector As FilteredElementCollector =
                 New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
        framingCollector.WherePasses(multiCategories)

        Dim retElements As System.Collections.Generic.IEnumerator(Of Element) = framingCollector.GetEnumerator()
        retElements.Reset()

        ' Unlike MapSections, this indexes family types of the two categories rather than
        ' placed instances, so types without instances are found too. Matching here is by
        ' UniqueId only.
        While (retElements.MoveNext)
            'Get all family types in the model
            If TypeOf (retElements.Current) Is FamilySymbol Then
                Dim symbol As FamilySymbol = DirectCast(retElements.Current, FamilySymbol)
                If symbol Is Nothing Then Continue While
                If symbol.Category Is Nothing Then Continue While
                If String.IsNullOrEmpty(symbol.Category.Name) Then
                    Continue While
                End If

                Dim symName As String = symbol.Family.Name + ">" + symbol.Name
                Dim symId As String = symbol.UniqueId

                If RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category) Then
                    m_listLoadedFramingSymbols.Item(symId) = symName
                ElseIf RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category) Then
                    m_listLoadedColumnSymbols.Item(symId) = symName
                End If
            End If
        End While

        Dim iNumSec As Integer = m_gsaObj.HighestSection()  'gets highest section in the model

        For i As Integer = 1 To iNumSec

            Dim sUName As String = ""
            Dim sDesc As String = ""
            Dim dicLoadedFamilies As New SortedList(Of String, String)
            Dim sUid As String = ""
            Dim usage As GsaComUtil.SectionUsage = GsaComUtil.SectionUsage.eBoth
            Dim shape As Integer

            If m_gsaObj.Section(i, sUName, sUid, usage, shape, sDesc, "") _
                AndAlso String.IsNullOrEmpty(sDesc) = False Then

                Dim section As New SymbolSection(sUName, sDesc) With {.GsaDesc = sDesc.Replace("%", " ")}
                section.GsaSecNum = i

                'If section defined in GSA contains a unique id, check if unique Id contained within
                'list of symbols loaded into Revit project
                If String.IsNullOrEmpty(sUid) = False Then

                    Dim bGood As Boolean = False

                    If GsaComUtil.SectionUsage.eBeam = usage Then
                        If m_listLoadedFramingSymbols.ContainsKey(sUid) Then
                            section.uid = RevitUtil.FormatMapKey(sUid)
                            bGood = True
                        End If
                    End If

                    If GsaComUtil.SectionUsage.eColumn = usage Then
                        If m_listLoadedColumnSymbols.ContainsKey(sUid) Then
                            section.uid = RevitUtil.FormatMapKey(sUid)
                            bGood = True
                        End If
                    End If

                    If bGood Then
                        'List of family types present in the Revit model
                        m_SectionMap(i) = section
                        Continue For
                    End If

                End If

                'Section did NOT come with a unique Id defined in the GSA model  OR
                'Unique id defined in GSA section NOT present in the Revit project
                'In all these cases, a new section is created defined as a 
                'SymbolSection object with only "sectionNumber" and "sectionDescr" valid
                newSections.Item(i) = section
            End If
        Next

        If newSections.Count > 0 Then
            AppendRtf("\cf2 Importing new families... \cf0 \par")

            'New Revit sections need to be CREATED as a family type or ASSIGNED to
            'existing family types in the Revit project
            'The global variable "newSections" after processing in the function ImportNewSections() will
            'contain the list, mapping GSA section number to Revit
            'section (UID + name)
            ImportNewSections(newSections)
        End If

        AppendRtf("\b Done. \b0 \par")
    End Sub

    ''' <summary>
    ''' Imports new sections (from the input GSA model) as family types into Revit
    ''' </summary>
    ''' <param name="newSections">[In & Out] For section data in GSA model which are NOT 
    ''' defined / mapped with existing Revit family type. After processing
    ''' this map basically holds all * new Revit family types being created
    ''' for the first time or provides an interface to assign family types
    ''' available in the current Revit project</param>
    ''' <returns>Operation Success Status = TRUE; Else FALSE in case of error or EXIT</returns>
    Private Function ImportNewSections(ByRef newSections As SortedList(Of Integer, SymbolSection)) As Boolean
        Dim bRet As Boolean = True

        Dim map As New SectionMappingForm(newSections, m_revitObj, m_gsaObj, m_dataBuffer, m_sEnt)
        ' The dialog is modal, so the update waits here. On Cancel, newSections keeps its
        ' unmatched entries, and they are still passed to LogAndMapImportedSymbols below.
        Dim diagRes As Windows.Forms.DialogResult = map.ShowDialog()

        'If user clicks OK on exit from the above form, 
        'the user mapping of GSA sections to Revit family types is read back
        If Windows.Forms.DialogResult.OK = diagRes Then
            'get a map containing GSA section, revit section (UID only) <K,V> pairs. where the
            ' SECTION needs to be imported
            newSections = map.GetUserMapping()
            bRet = True

        Else
            bRet = False
        End If


        ' In UID mode, the chosen family type UniqueId becomes uid, which ImportGsaEntity and
        ' UpdateEntity resolve with GetElement. In name or description mode, uid keeps the key
        ' and the type is taken from RevitSymboluid.
        If m_bDescMap.Equals(False) AndAlso m_bNameMap.Equals(False) Then
            Dim i As Integer = 0
            Dim iSecNum As Integer
            Dim secSym As SymbolSection
            ' The loop walks by index. Replacing a value under an existing key does not change
            ' the key order, so the index stays valid. Writing back through the key keeps the
            ' change whether SymbolSection is a class or a structure.
            While i <= (newSections.Count - 1)
                iSecNum = newSections.Keys.Item(i)
                secSym = newSections.Item(iSecNum)
                secSym.uid = secSym.RevitSymboluid
                newSections.Item(iSecNum) = secSym
                i = i + 1
            End While
        End If

        'update m_SectionMap and Log result on success
        LogAndMapImportedSymbols(newSections)
        Return bRet

    End Function

    Private Function LogAndMapImportedSymbols(ByRef symsecs As SortedList(Of Integer, SymbolSection)) As Boolean
        Dim bRet As Boolean
        Dim pair As KeyValuePair(Of Integer, SymbolSection)
        Dim symSec As SymbolSection

        For Each pair In symsecs


            'Add to GSA section to Revit symbol map
            symSec = pair.Value

            'Is GSA section already mapped?
            If m_SectionMap.ContainsKey(pair.Key).Equals(False) Then
                m_SectionMap.Add(pair.Key, symSec)
            End If
            'only log if successful
            Dim sNewSymbolUID As String = ""

            If String.IsNullOrEmpty(symSec.uid) = False Then

                AppendRtf("GSA section " & symSec.GsaSecNum.ToString() & " - '" & symSec.GsaSecName _
                   & "'" & " translated to " & symSec.SymbolName & "\par")
            End If

            'Store the Revit symbol against the GSA section; in UID mode a section left without a
            'family type (the mapping cancelled) keeps the SID it has
            If String.IsNullOrEmpty(symSec.uid) = False OrElse m_bNameMap OrElse m_bDescMap Then
                m_gsaObj.SetSectionSid(pair.Key, symSec.uid, symSec.Usage, m_bNameMap, m_bDescMap)
            End If

        Next

        Return bRet
    End Function

    'check grid planes
    Private Sub CheckGridPlanes()

        AppendRtf("\par \b Checking Grid Planes... \b0 \par")

        Dim iMaxGridPlane As Integer = m_gsaObj.HighestGridPlane()

        GridPlaneCount = 0
        ' LevelUniqueName looks up the names of the levels already in the model.
        MapLevels()

        For iGrid As Integer = 1 To iMaxGridPlane

            'does grid plane exist?
            If False = m_gsaObj.GridPlaneExists(iGrid) Then Continue For

            Dim sGrPlName As String = ""
            Dim sGrPlUid As String = ""
            Dim elev As Double = 0

            'grid plane (assume cartesian grid plane for now)
            If False = m_gsaObj.GridPlane(iGrid, sGrPlName, sGrPlUid, elev) Then Continue For

            'convert to metric or keep Imperial since Revit API uses FEET for length, then shift
            'by the origin as the import does
            elev = Math.Round(elev * m_gsaObj.m_cfLength, 4) + Origin.Z

            'find Grid Plane in Revit (and therefore find the level)
            Dim level As Autodesk.Revit.DB.Level = CType(m_revitObj.ActiveUIDocument.Document.GetElement(sGrPlUid), Autodesk.Revit.DB.Level)

            'if not there, create it
            If (String.IsNullOrEmpty(sGrPlUid)) OrElse (level Is Nothing) Then

                ' elev has already been scaled by the length factor and rounded to 4 decimals;
                ' with a factor of 3.28084, a grid plane at 3.0 gives 9.8425 ft. When the
                ' stored UID does not resolve, a level carrying this grid plane number in its
                ' shared parameter is updated instead of creating a second level.
                If m_dataBuffer.m_MapUsingSharedParam Then
                    If m_LevelMap.TryGetValue(iGrid, level) Then
                        UpdateLevel(sGrPlName, sGrPlUid, elev, iGrid)
                    Else
                        CreateLevel(iGrid, sGrPlName, elev)
                    End If
                Else
                    CreateLevel(iGrid, sGrPlName, elev)
                End If

            Else
                'update grid plane affected
                UpdateLevel(sGrPlName, sGrPlUid, elev, iGrid)
            End If

        Next

        ' This runs after all creates and moves, so m_mapLevels holds the final level
        ' elevations. Column and framing placement later reads them, including
        ' GetNearestLevel.
        MapLevels()

        AppendRtf("\b Done. \b0 \par")

    End Sub


    Private Sub MapLevels()

        m_mapLevels.Clear()
        Dim retElements As Autodesk.Revit.DB.FilteredElementCollector =
                 New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
        retElements.OfClass(GetType(Level))
        Dim encLvlRet As System.Collections.Generic.IEnumerator(Of Element) = retElements.GetEnumerator()
        Dim lvl As Level
        encLvlRet.Reset()

        While (encLvlRet.MoveNext())

            If Not TypeOf encLvlRet.Current Is Level Then
                Continue While
            End If

            lvl = CType(encLvlRet.Current, Level)

            If lvl Is Nothing Then
                Continue While
            End If
            ' Levels are keyed by elevation through ElevationComparer. Levels the comparer
            ' treats as equal share one entry, and the last one enumerated wins.
            m_mapLevels(lvl.Elevation) = lvl.UniqueId
        End While
    End Sub

    ''' <summary>
    ''' Updating modified/changed GSA grid planes into Revit project
    ''' </summary>
    ''' <param name="grPlaneName"></param>
    ''' <param name="uid">UID of Revit level for the corresponding grid plane</param>
    ''' <param name="elevation"></param>
    ''' <param name="iGrid">GSA grid plane index (used to find the level by shared parameter)</param>
    Private Sub UpdateLevel(ByVal grPlaneName As String, ByVal uid As String, ByVal elevation As Double, _
                            ByVal iGrid As Integer)

        Try

            Dim level As Autodesk.Revit.DB.Level = CType(m_revitObj.ActiveUIDocument.Document.GetElement(uid), Autodesk.Revit.DB.Level)

            If level Is Nothing Then
                If m_dataBuffer.m_MapUsingSharedParam Then

                    m_LevelMap.TryGetValue(iGrid, level)
                    If level Is Nothing Then
                        AppendRtf("Error updating from Grid Plane " & grPlaneName & "\par")
                        Exit Sub
                    End If
                Else

                    If level Is Nothing Then
                        AppendRtf("Error updating from Grid Plane " & grPlaneName & "\par")
                        Exit Sub
                    End If
                End If

            End If


            Dim id As ElementId = level.Id

            ' Only the elevation is compared, so a renamed grid plane does not rename the
            ' level. Example: a level at 10.0 ft with GSA at 10.5 ft gives a move of +0.5 ft
            ' in Z.
            If Utils.IsApproxEqual(level.Elevation, elevation, m_TolCoorComparison) = False Then
                Dim offset As Double = elevation - level.Elevation
                Dim translation As XYZ = New XYZ(0, 0, offset)
                ElementTransformUtils.MoveElement(m_revitObj.ActiveUIDocument.Document, id, translation)


                AppendRtf(level.Name & " has been updated\par")
            End If

        Catch ex As Exception
            AppendRtf("Error updating from Grid Plane " & grPlaneName & "\par")
        End Try
    End Sub

    'GSA grid plane needs to be created in Revit as a level
    Private Sub CreateLevel(ByVal iGrid As Integer, ByVal gridName As String, ByVal elevation As Double)
        Try


            Dim level As Autodesk.Revit.DB.Level = m_revitObj.ActiveUIDocument.Document.Create.NewLevel(elevation)
            Dim sGrName As String

            If level Is Nothing Then
                Exit Sub
            End If
            sGrName = LevelUniqueName(gridName, iGrid)
            level.Name = sGrName

            ' Writing the new UniqueId into the GSA file lets the next update match this level
            ' by UID.
            Me.m_gsaObj.SetSid("GRID_PLANE", iGrid, level.UniqueId)

            If level IsNot Nothing Then
                ' The shared parameter definition is created once per run, since
                ' GridPlaneCount is reset in CheckGridPlanes. Only then is the grid plane
                ' number stored on the level for shared-parameter matching.
                If GridPlaneCount < 1 Then
                    RevitUtil.CreateSharedParameterGridPlane(m_revitObj)
                    GridPlaneCount += 1
                End If
                RevitUtil.SetParameter(level, RevitUtil.GSAParameter.GSA_Grid_Plane, iGrid)
            End If

            AppendRtf("GSA Grid Plane '" & gridName & "' imported \par")

        Catch ex As Exception
            AppendRtf("\cf6 Error creating Level from Grid Plane " & iGrid.ToString() & "\cf0 \par")
        End Try

    End Sub

    ''' <summary>
    ''' Set a level Name as Grid plane Name, if grid plane Name exist already in the model
    ''' set a name as "Copy of  GridPlaneName" like as revit does while copying a levels
    ''' </summary>
    ''' <param name="gridName">Grid plane Name</param>
    ''' <param name="gridRef">Grid plane stored shared parameter value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LevelUniqueName(ByVal gridName As String, ByVal gridRef As Integer) As String

        Dim levelName As String

        If String.IsNullOrEmpty(gridName) Then
            levelName = "Grid Plane " & gridRef.ToString()
        Else
            levelName = gridName
        End If

        ' Each level whose name equals the current candidate adds one more "Copy of " prefix,
        ' in elevation order, so the result depends on that order. With "L1" and "Copy of L1"
        ' both present, "L1" becomes "Copy of Copy of L1" only if "L1" is met first. An empty
        ' grid plane name becomes "Grid Plane " plus its number, for example "Grid Plane 7".
        For Each levelId As String In m_mapLevels.Values
            Dim level As Level = CType(m_revitObj.ActiveUIDocument.Document.GetElement(levelId), Level)

            If String.Equals(level.Name, levelName) Then

                levelName = "Copy of " + level.Name

            End If

        Next

        Return levelName

    End Function


    'check grid lines
    Private Sub CheckGridLines()

        Dim sEnt As String = ""

        Dim iMaxGridLine As Integer = m_gsaObj.HighestGridLine()

        AppendRtf("\par \b Checking Grid Lines... \b0 \par")

        For iGrid As Integer = 1 To iMaxGridLine

            'does grid line exist?
            If m_gsaObj.GridLineExists(iGrid) Then

                'find in Revit
                Dim sGridLineUid As String = m_gsaObj.GridLineSid(iGrid)

                Dim grid As Autodesk.Revit.DB.Grid = CType(m_revitObj.ActiveUIDocument.Document.GetElement(sGridLineUid), Autodesk.Revit.DB.Grid)


                'if missing (because you changed the level grid UID), attempt to fix it
                'with map or recreate
                If (String.IsNullOrEmpty(sGridLineUid)) OrElse (grid Is Nothing) Then

                    ' When the stored UID does not resolve, a grid carrying this grid line
                    ' number in its shared parameter is updated; otherwise a new grid is
                    ' created.
                    If m_dataBuffer.m_MapUsingSharedParam Then
                        m_GridMap.TryGetValue(iGrid, grid)
                        If grid IsNot Nothing Then
                            UpdateGridLine(iGrid)
                        Else
                            CreateGrid(iGrid)
                        End If
                    Else
                        CreateGrid(iGrid)
                    End If

                Else
                    UpdateGridLine(iGrid)
                End If

            End If
        Next

        AppendRtf("\b Done. \b0 \par")

    End Sub


    ''' <summary>
    ''' Updating modified/changed gsa grid line into revit porject
    ''' </summary>
    ''' <param name="iGridGSA">The grid line GSA id/number</param>
    ''' <returns></returns>
    ''' <remarks>If level grid deleted and then using undo command if that levels created 
    ''' with old reference like grid and it will updated grid based on shared parameter</remarks>
    Private Function UpdateGridLine(ByRef iGridGSA As Integer) As Boolean
        Dim bRet As Boolean

        Dim bOK As Boolean
        Dim bIsArc As Boolean

        'find row of data that represents the node beginning the current grid line
        'in the GSA grid line table
        Dim sRevitGridName As String = ""
        Dim sGridName As String = ""
        Dim x0 As Double = 0
        Dim y0 As Double = 0
        Dim theta1 As Double = 0
        Dim theta2 As Double = 0
        Dim rad As Double = 0

        'get grid line data
        bOK = m_gsaObj.GridLine(iGridGSA, sGridName, bIsArc, sRevitGridName, x0, y0, rad, theta1, theta2)
        If False = bOK Then

            Return False

        End If
        theta1 *= Math.PI / 180.0
        theta2 *= Math.PI / 180.0
        ' The start is shifted by the origin in GSA length, as the import places grid lines.
        x0 += Origin.X / m_gsaObj.m_cfLength
        y0 += Origin.Y / m_gsaObj.m_cfLength

        'find grid line by UID
        Dim grid As Autodesk.Revit.DB.Grid = CType(m_revitObj.ActiveUIDocument.Document.GetElement(sRevitGridName), Autodesk.Revit.DB.Grid)

        'if element does not exist
        If (grid Is Nothing) Then

            If m_dataBuffer.m_MapUsingSharedParam = True Then
                m_GridMap.TryGetValue(iGridGSA, grid)

                If grid Is Nothing Then
                    AppendRtf("Error updating from Grid Line " & iGridGSA.ToString() & "\par")
                    Return bRet
                End If

            Else
                'error, if element doesn't exist
                AppendRtf("Error updating from Grid Line " & iGridGSA.ToString() & "\par")
                Return bRet
            End If
        End If

        'confirm types are the same (line and arc)
        If grid.IsCurved <> bIsArc Then

            ' A grid cannot change between line and arc in place, so such a change is only
            ' logged.
            AppendRtf("\cf6 Cannot update from Grid Line " & iGridGSA.ToString & "\cf0 \par")

            Return False

        End If

        Dim iUpdated As Integer = m_numGridLineUpdated

        ' For straight lines, the value read into rad is passed as the line length, as in
        ' CreateGrid.
        If TypeOf grid.Curve Is Line Then
            UpdateGridLine_Line(x0, y0, theta1, rad, grid)
        ElseIf TypeOf grid.Curve Is Arc Then
            UpdateGridLine_Arc(x0, y0, theta1, theta2, rad, grid)
        End If
        Dim bModified As Boolean = m_numGridLineUpdated > iUpdated

        If bModified = True Then
            AppendRtf("Grid " & grid.Name & " has been updated. \par")
        End If

        Return bRet

    End Function
    ''' <summary>
    ''' Create a new Grid line if gsa grid entity not exist inside a model
    ''' </summary>
    ''' <param name="iGrid">The GSA Grid number/id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateGrid(ByRef iGrid As Integer) As Boolean

        Dim bOK As Boolean
        Dim bIsArc As Boolean

        'find row of data that represents the node beginning the current grid line
        'in the GSA grid line table
        Dim sRevitGridName As String = ""
        Dim sGridName As String = ""
        Dim x0 As Double = 0
        Dim y0 As Double = 0
        Dim theta1 As Double = 0
        Dim theta2 As Double = 0
        Dim radius As Double = 0

        'get grid line data
        bOK = m_gsaObj.GridLine(iGrid, sGridName, bIsArc, sRevitGridName, x0, y0, radius, theta1, theta2)

        If bOK = False Then
            Return False
        End If

        'theta in radian conversion
        theta1 *= Math.PI / 180.0
        ' Both angles are read in degrees and converted to radians, so 90 becomes about
        ' 1.5708.
        theta2 *= Math.PI / 180.0
        x0 += Origin.X / m_gsaObj.m_cfLength
        y0 += Origin.Y / m_gsaObj.m_cfLength
        'grid line type (arc or line)
        Dim grid As Autodesk.Revit.DB.Grid = Nothing


        If bIsArc = True Then
            'create Grid (either Arc or Line)
            grid = RevitUtil.CreateGridLine_Arc(x0, y0, theta1, theta2, radius, m_revitObj, m_gsaObj)

        Else
            ' For a straight grid line, the radius field carries the line length, measured
            ' from (x0, y0) along theta1.
            grid = RevitUtil.CreateGridLine_Line(x0, y0, radius, theta1, m_revitObj, m_gsaObj)

        End If

        'inform the user that grid line has been created
        If (grid IsNot Nothing) Then
            'save grid line mapping, to gsa number, 

            Me.m_gsaObj.SetSid("GRID_LINE", iGrid, grid.UniqueId)

            ' The new UniqueId has just been stored in the GSA file for UID matching next
            ' time. The grid line number is stored on the grid below for shared-parameter
            ' matching, after its definition has been created once per run.
            AppendRtf("Imported GSA Grid Line " & sGridName & " as  Grid " & grid.Name & "\par")

            If GridLineCount < 1 Then
                RevitUtil.CreateSharedParameterGridLine(m_revitObj)
                GridLineCount += 1
            End If

            RevitUtil.SetParameter(grid, RevitUtil.GSAParameter.GSA_Grid_Line, iGrid)

            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Update gsa grid line to revit line
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="theta"></param>
    ''' <param name="len"></param>
    ''' <param name="grid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateGridLine_Line(ByRef X As Double, ByRef Y As Double, _
                                         ByRef theta As Double, ByRef len As Double, _
                           ByRef grid As Autodesk.Revit.DB.Grid) As Boolean

        ' The end point is built from start, length and angle before scaling. Example: start
        ' (2, 0), len 10 and theta 0 give an end at (12, 0). Cos and Sin take theta in
        ' radians.
        Dim Xo As Double = X + len * Math.Cos(theta)
        Dim Yo As Double = Y + len * Math.Sin(theta)

        Dim pstart As New XYZ(X, Y, 0)
        Dim pEnd As New XYZ(Xo, Yo, 0)

        'convert to metric or keep Imperial - since Revit API uses FEET for length
        pstart = pstart * m_gsaObj.m_cfLength
        pEnd = pEnd * m_gsaObj.m_cfLength


        ' Only the start point is compared, and the grid is only translated. A change of
        ' direction or length alone leaves the grid as it is.
        Dim line As Autodesk.Revit.DB.Line = CType(grid.Curve, Autodesk.Revit.DB.Line)


        'determine if start points match
        If False = RevitUtil.CompareXYZ(pstart, line.GetEndPoint(0), m_TolCoorComparison) Then

            Try

                Dim vector As New XYZ()
                vector = pstart - line.GetEndPoint(0)

                grid.Location.Move(vector)
                m_numGridLineUpdated = m_numGridLineUpdated + 1

            Catch ex As Exception

                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Update the existing Arc curve type into gsa grid to revit arc curve revit 
    ''' </summary>
    ''' <param name="X_center">Center of the grid arc</param>
    ''' <param name="Y_center">Center of the grid arc</param>
    ''' <param name="theta1">Start location angle</param>
    ''' <param name="theta2">End location angle</param>
    ''' <param name="radius">Radius of the grid arc</param>
    ''' <param name="grid">The grid which radius and arc has been changed and need to update on the model</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateGridLine_Arc(ByRef X_center As Double, ByRef Y_center As Double, _
                                        ByRef theta1 As Double, ByRef theta2 As Double, _
                                        ByRef radius As Double, ByRef grid As Autodesk.Revit.DB.Grid) As Boolean
        Dim intX1 As Double = 0
        Dim intY1 As Double = 0
        Dim intX2 As Double = 0
        Dim intY2 As Double = 0

        ' Example: centre (0, 0), radius 5 and theta1 0 give a start point at (5, 0).
        intX1 = X_center + radius * Math.Cos(theta1)
        intY1 = Y_center + radius * Math.Sin(theta1)
        intX2 = X_center + radius * Math.Cos(theta2)
        intY2 = Y_center + radius * Math.Sin(theta2)

        Dim comparisonTol As Double = Me.m_TolCoorComparison

        'convert to metric or keep Imperial - since Revit API uses FEET for length
        Dim pointStart As New XYZ(intX1, intY1, 0)
        pointStart = pointStart * m_gsaObj.m_cfLength

        Dim pointEnd As New XYZ(intX2, intY2, 0)
        pointEnd = pointEnd * m_gsaObj.m_cfLength

        ' As for straight grids, only the start point is compared and the arc is only
        ' translated, so a changed radius or sweep is not applied.
        Dim arc As Autodesk.Revit.DB.Arc = CType(grid.Curve, Autodesk.Revit.DB.Arc)


        'determine if start points match
        If False = RevitUtil.CompareXYZ(pointStart, arc.GetEndPoint(0), comparisonTol) Then

            Try

                Dim vector As New XYZ()
                vector = pointStart - arc.GetEndPoint(0)
                grid.Location.Move(vector)

                m_numGridLineUpdated = m_numGridLineUpdated + 1

            Catch ex As Exception
                Return False
            End Try

        End If

        Return True

    End Function


    ''' <summary>
    ''' Delete method checks elements explicit members
    ''' </summary>
    ''' <param name="strList">explicit memebers list</param>
    ''' <param name="GsaId">Current instance id</param>
    ''' <param name="instance">Instance which getting delete</param>
    ''' <returns>If it need to delete then true to delete or otherwise false</returns>
    ''' <remarks></remarks>
    Private Function DeleteExplicitListInstance(strList As String, GsaId As Integer, instance As FamilyInstance) As Boolean

        'Explicit member check
        Dim list As String() = strList.Split(New Char() {" "c})

        'Check Element members Existence
        Dim bNeedToDelete = True
        ' Tokens are separated by single spaces, and a token that is not an integer is logged
        ' and skipped. The instance is kept when any listed element that exists has its
        ' UniqueId as SID. With shared-parameter mapping, it is also kept when an element
        ' number equals the negated GsaId.
        Dim iEntId_Exp As Integer
        Dim sEntity As String = m_sEnt
        Dim sGsaUid As String
        Dim ent As String

        'if we are updating member members and the elements constituting the member have changed from 1d to 2d, as a family instance element can only
        'have one uid, where the uid on the element is referenced by the member, therefore the uid of the element needs to be null. It has to be set
        'to a different value so that the element will not get deleted at a later stage
        If sEntity.Equals("MEMBER") Then
            ' The elements of an explicit member are read from the element table, so m_sEnt is
            ' switched to "EL" for this loop, and EntExists and EntSid below depend on it. The
            ' saved value is restored after the loop. Each token is parsed inside its own Try,
            ' so a bad token cannot skip the restore.
            m_sEnt = "EL"
        End If

        For Each ent In list
            Try
                iEntId_Exp = Int32.Parse(ent)
                If (m_gsaObj.EntExists(m_sEnt, iEntId_Exp)) Then
                    sGsaUid = m_gsaObj.EntSid(m_sEnt, iEntId_Exp)
                    If sGsaUid.Equals(instance.UniqueId()) Then
                        bNeedToDelete = False
                        Exit For
                    Else
                        If (m_dataBuffer.m_MapUsingSharedParam.Equals(True)) Then
                            'Compare GSA id with revit shared parameter value
                            If iEntId_Exp.Equals(0 - GsaId) Then
                                bNeedToDelete = False
                                Exit For
                            End If
                        End If
                    End If
                Else
                    Continue For
                End If

            Catch ex As Exception
                AppendRtf("\cf6 Error importing Explicit member " + iEntId_Exp.ToString() + "\par")

            End Try
        Next
        'Restore the earlier value 
        m_sEnt = sEntity
        Return bNeedToDelete

    End Function

    Private Sub DeleteInstance()

        Dim iMaxEnt As Integer

        Dim sEntity As String = ""
        iMaxEnt = m_gsaObj.HighestEnt(m_sEnt)

        For i As Integer = 1 To iMaxEnt

            If False = m_gsaObj.EntExists(m_sEnt, i) Then Continue For
            If m_gsaObj.IsExplicit(i) Then
                Dim EntFram As String = m_sEnt

                If EntFram.Equals("MEMBER") Then
                    ' This is the same switch as in DeleteExplicitListInstance. While the
                    ' constituent elements are read, member tables give way to the element
                    ' table, and EntFram restores m_sEnt at the end of this branch. Exceptions
                    ' in the inner loop are swallowed, so the restore is always reached.
                    m_sEnt = "EL"
                End If
                Dim nEnumEle As Integer = m_gsaObj.NumElementInMember(i)

                For ielem As Integer = 0 To nEnumEle - 1
                    Dim iEntId_Exp As Integer
                    Try
                        iEntId_Exp = m_gsaObj.ElementNumber(i, ielem)
                        If Not (m_gsaObj.EntExists(m_sEnt, iEntId_Exp)) Then
                            Continue For
                        End If
                        sEntity = m_gsaObj.EntSid(m_sEnt, iEntId_Exp)
                        Dim bMapExists = m_FamilyMapGsa.ContainsKey(0 - iEntId_Exp)

                        ' Elements of explicit members are stored under their negated number,
                        ' so element 12 becomes -12 and never collides with a member number in
                        ' the same map. The ContainsKey check keeps the first SID when an
                        ' element belongs to several explicit members.
                        If bMapExists.Equals(False) Then
                            'Add the explicit element id with negative value
                            m_FamilyMapGsa.Add(0 - iEntId_Exp, sEntity)
                        End If
                    Catch ex As Exception

                    End Try
                Next
                m_sEnt = EntFram
            Else
                sEntity = m_gsaObj.EntSid(m_sEnt, i)

                Dim bMapExists = m_FamilyMapGsa.ContainsKey(i)

                If bMapExists.Equals(False) Then
                    m_FamilyMapGsa.Add(i, sEntity)
                End If

            End If
        Next

        ' A Revit beam, brace or column collected by SetSelection survives in two cases.
        ' Either its UniqueId equals a SID read from the GSA file, or shared-parameter mapping
        ' is on and its key in m_FamilyMap equals a key in m_FamilyMapGsa. Both maps must use
        ' the same sign convention, negative for elements of explicit members. Every other
        ' collected instance is deleted. Each instance scans the whole of m_FamilyMapGsa, so
        ' cost grows with the product of the two counts.
        For Each pair As KeyValuePair(Of Integer, FamilyInstance) In m_FamilyMap
            Dim bRevitId_Found As Boolean = True

            For Each pair1 As KeyValuePair(Of Integer, String) In m_FamilyMapGsa

                Dim strIdFOund As String = pair.Value.UniqueId
                Dim strGsaid As String = pair1.Value


                If strIdFOund.Equals(strGsaid) Then

                    'Id found for the element so we mark not to delete
                    bRevitId_Found = False
                    Exit For

                End If
                If m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then
                    'Compare GSA id with revit shared parameter value
                    If pair.Key.Equals(pair1.Key) Then

                        'Id found for the element so we mark not to delete
                        bRevitId_Found = False
                        Exit For

                    End If
                End If

            Next

            If bRevitId_Found Then

                ' The instance is looked up again in the document and deleted only if it still
                ' resolves to a FamilyInstance. A failed Delete is swallowed, and its number
                ' is then not added to the deleted list.
                Dim oInstance = TryCast(m_revitObj.ActiveUIDocument.Document.GetElement(pair.Value.Id()), Autodesk.Revit.DB.FamilyInstance)
                If oInstance IsNot Nothing Then
                    Try
                        m_revitObj.ActiveUIDocument.Document.Delete(pair.Value.Id())
                        ' Keys of explicit elements are negative, so the minus sign is
                        ' stripped for the log: -12 is reported as 12.
                        m_sDeletedElemsList += (" " + pair.Key.ToString.Replace("-", ""))

                    Catch ex As Exception

                    End Try

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Check Gsa gridPlane with revit level entity 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteLevel()

        Dim iMaxGridPlane As Integer = m_gsaObj.HighestGridPlane()


        For Each pair As KeyValuePair(Of Integer, Level) In m_LevelMap
            Dim gridId As Integer = pair.Key
            Dim level As Level = pair.Value
            Dim MatchFound As Boolean = True

            ' A level is kept when any existing GSA grid plane still carries its UniqueId as
            ' SID.
            For i As Integer = 1 To iMaxGridPlane

                'does grid plane exist?
                If Not m_gsaObj.GridPlaneExists(i) Then Continue For

                Dim sGrPlName As String = ""
                Dim sGrPlUid As String = ""
                Dim elev As Double = 0

                'grid plane (assume cartesian grid plane for now)
                If Not m_gsaObj.GridPlane(i, sGrPlName, sGrPlUid, elev) Then Continue For

                'Compare Level Id
                If sGrPlUid.Equals(level.UniqueId) Then
                    MatchFound = False
                    Exit For

                End If
            Next
            If MatchFound.Equals(True) Then
                Dim resultLevel As Level = Nothing

                ' With shared-parameter mapping, a level is also kept when the grid plane
                ' number stored in its shared parameter still exists in GSA.
                If m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then
                    If m_gsaObj.GridPlaneExists(gridId) AndAlso m_LevelMap.TryGetValue(gridId, resultLevel) Then
                        Continue For
                    End If
                End If

                Dim oLevel = TryCast(m_revitObj.ActiveUIDocument.Document.GetElement(level.Id()), Level)
                If oLevel IsNot Nothing Then

                    m_revitObj.ActiveUIDocument.Document.Delete(level.Id())
                    ' The log records the grid plane number from the level's shared parameter,
                    ' not the level name.
                    m_sDeletedLevelsList += (" " + gridId.ToString())
                End If
            End If
        Next

        'Reprocess map: the set and its maps are collected again, without the elements deleted
        'with these levels
        m_allElements = New ElementSet
        SetSelection()
    End Sub

    ''' <summary>
    ''' Checks Gsa gridline entity with revit grid line entity
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteGridLine()
        Dim iMaxGridLine As Integer = m_gsaObj.HighestGridLine()

        For Each pair As KeyValuePair(Of Integer, Grid) In m_GridMap
            Dim gridId As Integer = pair.Key
            Dim grid As Grid = pair.Value
            Dim MatchFound As Boolean = True

            ' A grid is kept when any existing GSA grid line still carries its UniqueId as
            ' SID.
            For i As Integer = 1 To iMaxGridLine

                'does grid line exist?
                If Not m_gsaObj.GridLineExists(i) Then Continue For

                Dim sGridUid As String = m_gsaObj.GridLineSid(i)

                'Compare grid Id
                If sGridUid.Equals(grid.UniqueId) Then

                    MatchFound = False
                    Exit For

                End If

            Next

            If MatchFound.Equals(True) Then
                Dim resultGrid As Grid = Nothing

                ' With shared-parameter mapping, a grid is also kept when the grid line number
                ' stored in its shared parameter still exists in GSA.
                If m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then
                    If m_gsaObj.GridLineExists(gridId) AndAlso m_GridMap.TryGetValue(gridId, resultGrid) Then
                        Continue For
                    End If
                End If
                Dim oGrid = TryCast(m_revitObj.ActiveUIDocument.Document.GetElement(grid.Id()), Grid)

                If oGrid IsNot Nothing Then

                    m_revitObj.ActiveUIDocument.Document.Delete(grid.Id())
                    m_sDeletedGridList += (" " + gridId.ToString())
                End If
            End If
        Next

        'Reprocess map
        m_allElements = New ElementSet
        SetSelection()

    End Sub

    Private Sub CheckElements()

        AppendRtf("\par \b Checking Elements/members \b0 \par")

        Dim bOK As Boolean = True
        Dim iMaxEnt As Integer
        Dim revitUid As String = ""

        iMaxEnt = m_gsaObj.HighestEnt(m_sEnt)

        For i As Integer = 1 To iMaxEnt

            bOK = True

            'if element is not defined or deleted, continue
            If Not m_gsaObj.EntExists(m_sEnt, i) Then Continue For

            'if member is defined as being created from explicitly declared elements, update
            'them if they are already mapped by shared parameter, otherwise import them

            If m_gsaObj.IsExplicit(i) Then

                ' An explicit member whose number is already found in a shared parameter is
                ' updated element by element; otherwise all its elements are imported.
                If RevitUtil.IsExplicitInSharedParameter(m_revitObj, i) = True Then
                    UpdateExplicitElement(i)
                Else
                    ImportGsaEntity(i)
                End If
            Else
                revitUid = m_gsaObj.EntSid(m_sEnt, i)

                Dim instance As Autodesk.Revit.DB.FamilyInstance = CType(m_revitObj.ActiveUIDocument.Document.GetElement(revitUid), Autodesk.Revit.DB.FamilyInstance)

                'if element is not found (because the Revit object has changed), then re-create the element
                If (String.IsNullOrEmpty(revitUid)) OrElse (instance Is Nothing) Then

                    ' With shared-parameter mapping, an instance carrying this GSA number is
                    ' updated instead of being imported a second time.
                    If m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then

                        If m_FamilyMap.TryGetValue(i, instance) Then
                            UpdateEntity(i)
                        Else
                            ImportGsaEntity(i)
                        End If
                    Else
                        ImportGsaEntity(i)
                    End If

                Else
                    'Update element if not nothing
                    UpdateEntity(i)
                End If

            End If
        Next

        ' The summary covers all updates and imports of this run, as well as the deletions
        ' made earlier in DoWork.
        GenerateSummaryReport()

        AppendRtf("\b Done. \b0 \par")

    End Sub

    ''' <summary>
    ''' Import all the explicit elements inside a member
    ''' </summary>
    ''' <param name="iElem">Explicit member group number</param>
    ''' <param name="iParentProp">Id of the "PROP_SEC" record in the "MEMB.2" sub-record. Also gets this from parent member if the element does not have this record.
    ''' This is used for determining the family type which should be assigned to this element, when the 
    ''' elements type is not defined in the model.
    ''' </param>
    Private Sub ImportExplicitElement(ByVal iElem As Integer, Optional ByVal iParentProp As Integer = -1)
        'get the number of elements in the group
        Dim iNumElemInGrp As Integer = m_gsaObj.NumElementInMember(iElem)
        Dim iEntId As Integer
        Dim sEntity As String = m_sEnt

        'if we are importing member members and the elements constituting the member are 1d elements, we need to set m_sEnt to EL as importing is delegated
        'to another function that expects an 1d/2d element
        If (sEntity.Equals("MEMBER")) Then
            ' As in the Delete methods, m_sEnt is switched to "EL" so ImportGsaEntity reads
            ' each element with Elem1d. Each element is imported in its own Try, so one
            ' failure does not stop the group, and m_sEnt is restored after the loop. The element
            ' table is also the one StructureType reads.
            m_sEnt = "EL"
            m_gsaObj.SelType = GsaComUtil.EntType.eType_ELEMENT
        End If
        'import each element in the group
        For iElem_2 As Integer = 0 To iNumElemInGrp - 1

            iEntId = m_gsaObj.ElementNumber(iElem, iElem_2)

            Try

                If (m_gsaObj.EntExists(m_sEnt, iEntId) = False) Then
                    Continue For
                End If

                ' When iParentProp is above 0, every element uses that section instead of its
                ' own.
                ImportGsaEntity(iEntId, True, iElem, iParentProp)

            Catch ex As Exception
                AppendRtf("\cf6 Error importing Explicit member " + iElem.ToString() + "\par")
                'ignore error and continue
            End Try

        Next
        'restore the previous value
        m_sEnt = sEntity
        If (sEntity.Equals("MEMBER")) Then m_gsaObj.SelType = GsaComUtil.EntType.eType_MEMBER
    End Sub

    ''' <summary>
    ''' Import information about elemnets from the input GSA model and 
    ''' create them in the current Revit project
    ''' </summary>
    ''' <param name="iElem">GSA element id</param>
    ''' <param name="IsExplict">true if the element is defined explicitly, otherwise false (default value - false)</param>
    ''' <param name="iActualMemberIndex">Member id is passed for explicitly/linearly defined members (default value - 0)</param>
    ''' <param name="iParentProp">Id of the "PROP_SEC" record in the "MEMB.2" sub-record. Also gets this from parent member if the element does not have this record.
    ''' This is used for determining the family type which should be assigned to this element, when the 
    ''' elements type is not defined in the model</param>
    Private Sub ImportGsaEntity(ByVal iElem As Integer, Optional ByVal IsExplict As Boolean = False, _
                                Optional ByVal iActualMemberIndex As Integer = 0, Optional ByVal iParentProp As Integer = -1)

        Dim bCurved As Boolean
        Dim sMemberName As String = ""
        Dim iSecNum As Integer = 1
        Dim szType As String = ""
        Dim iProp As Integer = 0
        Dim dAngleRad As Double = 0
        Dim sStartRel As String = ""
        Dim sEndRel As String = ""
        Dim oFamInst As FamilyInstance

        Dim pStartOffset() As Double = New Double(2) {0, 0, 0}
        Dim pEndOffset() As Double = New Double(2) {0, 0, 0}
        Dim plumb As Boolean = False
        Dim bleed As Boolean = False
        Dim s4 As String = ""
        Dim mattype As GsaComUtil.MembMat
        Dim memtype As GsaComUtil.MembType
        Dim x1 As Double = 0
        Dim iNodeList As New List(Of Integer)

        memtype = -1
        mattype = -1

        'read the member/element data from the GSA model
        If m_sEnt = "MEMBER" Then
            m_gsaObj.Member(iElem, sMemberName, iSecNum, szType, iNodeList, x1, iProp, dAngleRad, _
                            sStartRel, sEndRel, pStartOffset, pEndOffset, memtype, mattype)
        Else
            m_gsaObj.Elem1d(iElem, iSecNum, szType, iNodeList, iProp, dAngleRad, sStartRel, sEndRel, _
                            pStartOffset, pEndOffset, s4)
        End If

        If m_gsaObj.IsCurve(memtype) Then
            bCurved = True
        End If

        If m_gsaObj.IsExplicit(memtype) Then
            ' An explicit member is expanded into its elements, each imported as a separate
            ' Revit instance. The member itself creates nothing.
            ImportExplicitElement(iElem)
            Return
        End If

        ' Entities with fewer than two nodes are skipped without a log entry.
        If iNodeList.Count < 2 Then
            Return
        End If

        Try
            '1) read the start coordinates and offset of the FramingElem object
            Dim nodeCoor() As Double = m_gsaObj.ExtractNodeCoor(iNodeList(0).ToString())
            m_gsaObj.ChangeUnits(nodeCoor)
            m_gsaObj.ChangeUnits(pStartOffset)
            Dim pStartPt As New XYZ(nodeCoor(0), nodeCoor(1), nodeCoor(2))
            Dim startOffset As New XYZ(pStartOffset(0), pStartOffset(1), pStartOffset(2))

            '2) read the end coordinates and offset of the FramingElem object
            nodeCoor = m_gsaObj.ExtractNodeCoor(iNodeList(1).ToString())
            m_gsaObj.ChangeUnits(nodeCoor)
            m_gsaObj.ChangeUnits(pEndOffset)
            Dim pEndPt As New XYZ(nodeCoor(0), nodeCoor(1), nodeCoor(2))
            Dim endOffset As New XYZ(pEndOffset(0), pEndOffset(1), pEndOffset(2))

            Dim arcCenter As XYZ = Nothing
            If bCurved = True Then

                nodeCoor = m_gsaObj.ExtractInterMediateNodeCoorOnCurve(iElem.ToString, True)
                m_gsaObj.ChangeUnits(nodeCoor)
                arcCenter = New XYZ(nodeCoor(0), nodeCoor(1), nodeCoor(2))
            Else
                arcCenter = New XYZ(0, 0, 0)
            End If

            ' The orientation node is used only for straight members.
            If iProp > 0 AndAlso (bCurved = False) Then
                Dim oArray() As Double = Nothing
                oArray = m_gsaObj.ExtractNodeCoor(iProp.ToString)
                m_gsaObj.ChangeUnits(oArray)
                Dim oPoint As New XYZ(oArray(0), oArray(1), oArray(2))

                ' Rotation angle must be calculated if an orientation node has been defined.
                ' In this case, the rotation angle is the angle between the line joining the 
                ' orientation node and the bottom node and the y axis which passes through that node.
                Dim dAngleYaxis As Double = 0

                ' The plan angle is computed only when the orientation node lies at the height
                ' of the lower end node, within 0.00001. Otherwise dAngleYaxis stays 0 and
                ' only the angle read from GSA is used.
                If pEndPt.Z > pStartPt.Z Then

                    ' The result is Atan(dy / dx) in degrees plus 90. Example: lower node at
                    ' (0, 0) and orientation node at (1, 1) give (0 - 1) / (0 - 1) = 1, Atan
                    ' gives 45, and the result is 135. With dx = 0 the division gives
                    ' ±Infinity and Atan gives ±90, so the result is 180 or 0. With dx and dy
                    ' both 0 the result is NaN.
                    If Utils.IsApproxEqual(pStartPt.Z, oPoint.Z, 0.00001) Then

                        'orientation in the y direction
                        dAngleYaxis = Math.Atan((pStartPt.Y - oPoint.Y) / _
                                                (pStartPt.X - oPoint.X)) * 180 / Math.PI

                        'orientation in the x direction
                        dAngleYaxis += 90

                    End If
                Else
                    If Utils.IsApproxEqual(pEndPt.Z, oPoint.Z, 0.00001) Then

                        'orientation in the y direction
                        dAngleYaxis = Math.Atan((pEndPt.Y - oPoint.Y) / _
                                                (pEndPt.X - oPoint.X)) * 180 / Math.PI

                        'orientation in the x direction
                        dAngleYaxis += 90

                    End If
                End If

                ' The plan angle is added to the angle read from GSA, not substituted for it.
                dAngleRad = dAngleRad + dAngleYaxis

            End If

            Dim sectionDetail As SymbolSection = Nothing
            ' A section number passed down from a parent member takes precedence over the
            ' element's own. The entity is skipped without a log entry in three cases: the
            ' section is not mapped, its uid is empty, or the uid does not resolve to a
            ' FamilySymbol.
            If iParentProp > 0 Then
                If m_SectionMap.TryGetValue(iParentProp, sectionDetail) = False Then

                    Exit Sub
                End If
            ElseIf m_SectionMap.TryGetValue(iSecNum, sectionDetail) = False Then

                Exit Sub
            End If

            If String.IsNullOrEmpty(sectionDetail.uid) Then

                Exit Sub
            End If
            'Get FamilySymbol from the matched GSA ID 
            Dim elem As Autodesk.Revit.DB.Element = m_revitObj.ActiveUIDocument.Document.GetElement(sectionDetail.uid)
            If elem Is Nothing Then

                Exit Sub
            End If

            If TypeOf elem Is Autodesk.Revit.DB.FamilySymbol = False Then
                Exit Sub
            End If

            Dim bSame As Boolean = False

            oFamInst = Nothing
            Dim symbol As FamilySymbol = CType(elem, FamilySymbol)

            If GsaComUtil.SectionUsage.eColumn = sectionDetail.Usage Then

                'columns are created from the lower to the upper node
                If pEndPt.Z > pStartPt.Z Then
                    ' Columns are always placed from the lower to the upper node, so the
                    ' arguments swap when the GSA end node is the lower one. Origin is added
                    ' to every point so that, with alignment on, GSA coordinates are measured
                    ' from the project base point.
                    oFamInst = RevitUtil.CreateFamilyInstance_Column(m_gsaObj.IsVertical(iElem, -1), m_revitObj,
                                                           symbol, m_mapLevels, pStartPt + Origin, _
                                                           pEndPt + Origin, dAngleRad, _
                                                           m_dataBuffer.m_bNoOffset, startOffset, endOffset, bCurved, arcCenter + Origin)
                Else
                    oFamInst = RevitUtil.CreateFamilyInstance_Column(m_gsaObj.IsVertical(iElem, -1), m_revitObj,
                                                           symbol, m_mapLevels,
                                                                      pEndPt + Origin, pStartPt + Origin, dAngleRad, _
                                                                      m_dataBuffer.m_bNoOffset, startOffset, endOffset, bCurved, arcCenter + Origin)
                End If

                If Not oFamInst Is Nothing Then
                    m_newColumns += 1
                    ' The column shared parameter definitions are created once per run, for
                    ' the first new column. The flag is False for members and True for
                    ' elements.
                    If ColCount < 1 Then
                        If m_sEnt = "MEMBER" Then
                            RevitUtil.CreateSharedParameterColumn(m_revitObj, False)

                        Else
                            RevitUtil.CreateSharedParameterColumn(m_revitObj, True)

                        End If
                        ColCount += 1
                    End If
                End If
            Else
                Dim stType As Autodesk.Revit.DB.Structure.StructuralType = StructureType(iElem)

                oFamInst = RevitUtil.CreateFamilyInstance_Framing(m_revitObj, symbol, stType, m_mapLevels, _
                                                        pStartPt + Origin, pEndPt + Origin, dAngleRad, _
                                                        m_dataBuffer.m_bNoOffset, startOffset, endOffset, bCurved, arcCenter + Origin)

                If Not oFamInst Is Nothing Then
                    ' m_newFraming counts every new framing instance, beams included, and the
                    ' summary reports it as new framing members.
                    m_newFraming += 1
                    If FramCount < 1 Then
                        If m_sEnt = "MEMBER" Then
                            RevitUtil.CreateSharedParameterFraming(m_revitObj, False)

                        Else
                            RevitUtil.CreateSharedParameterFraming(m_revitObj, True)

                        End If
                        FramCount += 1
                    End If
                End If
            End If


            'leave the rest of the routine if the instance was not created
            If oFamInst Is Nothing Then Exit Sub
            Dim markParam As Autodesk.Revit.DB.Parameter = oFamInst.Parameter(BuiltInParameter.ALL_MODEL_MARK)
            If markParam IsNot Nothing Then

                ' The mark is set to the member name read from GSA; for 1D elements
                ' sMemberName stays empty.
                markParam.Set(sMemberName)
            End If
            RevitUtil.ImportRelease(oFamInst, sStartRel, sEndRel)

            'update SID and the Id parameter
            m_gsaObj.SetSid(m_sEnt, iElem, oFamInst.UniqueId())

            ' The SID written just above stores the new UniqueId in the GSA file so the next
            ' update can match by UID. The GSA number written here supports matching by shared
            ' parameter when that UID no longer resolves.
            Dim uIDGSA As String = iElem.ToString()
            RevitUtil.SetGSAIDToMemberAndElement(oFamInst, uIDGSA, False)

            RevitUtil.SetSectionDetailTosharedParameter(oFamInst, sectionDetail, False)

            'Set Explicit Member id for the element
            If IsExplict Then
                RevitUtil.SetExplicit(oFamInst, iActualMemberIndex)
            End If

        Catch ex As Exception
            AppendRtf("\cf6 Error importing Member/Element " & iElem.ToString() & "\par")
        End Try

    End Sub

    'given two points (Revit) and a type of element (beam, brace, column), this
    'function assigns the new Revit object to the appropriate type
    Private Function StructureType(ByRef pStart As XYZ, ByRef pEnd As XYZ) As Autodesk.Revit.DB.Structure.StructuralType
        Dim stType As Autodesk.Revit.DB.Structure.StructuralType

        stType = StructuralType.Brace

        ' A vertical member becomes a column only when the vertical option mentions "Columns".
        ' A level member becomes a beam only when the horizontal option mentions "Beams". An
        ' inclined member with neither keyword stays a brace.
        If RevitUtil.IsVertical(pStart, pEnd) Then
            'set as column
            If m_dataBuffer.m_strV.Contains("Columns") Then
                stType = StructuralType.Column
            Else
                stType = StructuralType.Brace
            End If

        ElseIf (Utils.IsApproxEqual(pStart.Z, pEnd.Z, 0.0001)) Then
            'slight tolerance so that a model plumbed to a revit base point
            'will be detected as plumb.

            'set as beam
            If m_dataBuffer.m_strH.Contains("Beams") Then
                stType = StructuralType.Beam
            Else
                stType = StructuralType.Brace
            End If
        Else
            'hypotenuse
            If m_dataBuffer.m_strI.Contains("Columns") Then
                stType = StructuralType.Column
            ElseIf m_dataBuffer.m_strI.Contains("Beams") Then
                stType = StructuralType.Beam
            End If

        End If

        Return stType
    End Function

    'given a GSA element and a type of element (beam, brace, column), this
    'function assigns the new Revit object to the appropriate type
    Private Function StructureType(ByVal iElem As Integer) As Autodesk.Revit.DB.Structure.StructuralType
        Dim stType As Autodesk.Revit.DB.Structure.StructuralType

        ' Brace is the result when no option applies.
        stType = StructuralType.Brace

        If m_gsaObj.IsVertical(iElem, -1) Then
            'set as column
            If m_dataBuffer.m_strV.Contains("Columns") Then
                Return StructuralType.Column
            Else
                Return StructuralType.Brace
            End If
        ElseIf m_gsaObj.IsHorizontal(iElem, -1) Then

            'set as beam
            If m_dataBuffer.m_strH.Contains("Beams") Then
                stType = StructuralType.Beam
            Else
                stType = StructuralType.Brace
            End If
            ' The inclined choice applies to elements neither vertical nor horizontal. The option
            ' strings are tested with Contains, so any text containing "Columns" or "Beams" matches.
        ElseIf m_dataBuffer.m_strI.Contains("Columns") Then
            Return StructuralType.Column
        ElseIf m_dataBuffer.m_strI.Contains("Beams") Then
            Return StructuralType.Beam
        End If

        Return stType
    End Function

    Private Sub UpdateExplicitElement(iElem As Integer)

        'get the number of elements in the group
        Dim iNumElemInGrp As Integer = m_gsaObj.NumElementInMember(iElem)
        'import each element in the group
        Dim iEntId As Integer
        Dim sUid As String
        Dim sEntity As String = m_sEnt
        ' Resetting these counters lets ImportGsaEntity request the framing and column shared
        ' parameter definitions again for any element re-created in this group. Because m_sEnt
        ' is "EL" during the loop, they are requested with the element flag.
        FramCount = 0
        ColCount = 0
        'if we are updating member members and the elements constituting the member are 1d elements, we need to set m_sEnt to EL as updating is delegated
        'to another class that expects an 1d/2d element
        If sEntity.Equals("MEMBER") Then
            m_sEnt = "EL"
            ' An element imported again here is typed from the element table, as in ImportExplicitElement.
            m_gsaObj.SelType = GsaComUtil.EntType.eType_ELEMENT
        End If
        For iElem_2 As Integer = 0 To iNumElemInGrp - 1

            iEntId = m_gsaObj.ElementNumber(iElem, iElem_2)

            Try

                If m_gsaObj.EntExists(m_sEnt, iEntId) = False Then Continue For 'continue if the element does not exist (because it is not in the members list)

                sUid = m_gsaObj.EntSid(m_sEnt, iEntId)
                Dim instance As Autodesk.Revit.DB.FamilyInstance = CType(m_revitObj.ActiveUIDocument.Document.GetElement(sUid), Autodesk.Revit.DB.FamilyInstance)
                If instance Is Nothing AndAlso m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then
                    ' With shared-parameter mapping, elements of an explicit member are found
                    ' in m_FamilyMap under their negated number, which matches the keys used
                    ' in DeleteInstance.
                    m_FamilyMap.TryGetValue(0 - iEntId, instance)
                End If
                'if element is not found (because the Revit object has changed), then re-create the element

                If (String.IsNullOrEmpty(sUid)) OrElse (instance Is Nothing) Then
                    ImportGsaEntity(iEntId, True, iElem)
                    Continue For
                End If

                ' sEntity and iElem are passed on so that UpdateEntity reads the section
                ' number from the parent member record, not from the element itself.
                UpdateEntity(iEntId, True, iElem, sEntity)

            Catch ex As Exception
                AppendRtf("\cf6 Error updating Explicit member " + iElem.ToString() + "\par")
                'ignore error and continue
            End Try
        Next
        'restoring the value
        m_sEnt = sEntity
        If sEntity.Equals("MEMBER") Then m_gsaObj.SelType = GsaComUtil.EntType.eType_MEMBER
    End Sub

    Private Sub UpdateEntity(ByVal iElem As Integer, Optional ByVal IsExplicit As Boolean = False, Optional ByVal OriginMembEleIndex As Integer = -1, Optional ByVal iEntity As String = "")
        'get the Revit UID by reading the SID stored against the entity in the GSA model
        Dim sUid As String
        Dim instance As Autodesk.Revit.DB.FamilyInstance
        Try
            sUid = m_gsaObj.EntSid(m_sEnt, iElem)
            instance = TryCast(m_revitObj.ActiveUIDocument.Document.GetElement(sUid), Autodesk.Revit.DB.FamilyInstance)
            ' A SID that no longer resolves falls back to the shared-parameter map, and
            ' explicit elements are looked up there under their negated number. If the number
            ' is not in the map, the update ends without a log entry. Without mapping, the
            ' unresolved SID is logged just below.
            If instance Is Nothing AndAlso m_dataBuffer.m_MapUsingSharedParam.Equals(True) Then
                'Explicit member element call with negative id
                If IsExplicit Then
                    If Not m_FamilyMap.TryGetValue(0 - iElem, instance) Then
                        Exit Sub
                    End If

                Else
                    If Not m_FamilyMap.TryGetValue(iElem, instance) Then
                        Exit Sub
                    End If
                End If

            End If

            If instance Is Nothing Then
                AppendRtf("\cf2 Can not update:- Element/Member " + iElem.ToString() + " found with diffrent UID(" + sUid.ToString() + "). \cf6 \par")
            End If


            If instance IsNot Nothing Then

                Dim bid As Boolean = True
                'If exist GsaID 
                Dim sGsaId As String = RevitUtil.FindGSAID(instance)

                ' An instance whose stored GSA id contains "+" is left untouched. No id,
                ' family type, geometry or release is written for it.
                If String.IsNullOrEmpty(sGsaId).Equals(False) Then
                    sGsaId = sGsaId.Trim()
                    If sGsaId.Contains("+").Equals(True) Then
                        bid = False
                    End If
                End If
                If bid.Equals(True) Then
                    Dim sGsaIdNew As String = iElem.ToString()
                    RevitUtil.SetGSAIDToMemberAndElement(instance, sGsaIdNew, False)

                    Dim sMatId As String = RevitUtil.MaterialId(instance, m_revitObj)

                    Dim oMaterial As Material
                    Try
                        oMaterial = CType(m_revitObj.ActiveUIDocument.Document.GetElement(sMatId), Material)
                    Catch ex As Exception
                        AppendRtf("\cf2 Material not found for Element/Member " + iElem.ToString + ". Defaulting to Material by Category. \cf6 \par")

                    End Try

                    'Get FamilySymbol from the matched GSA ID 
                    Dim symbol As FamilySymbol = instance.Symbol

                    If symbol Is Nothing Then
                        AppendRtf("\b Error updating " & instance.StructuralType.ToString() _
                             & " with ID " & instance.Id.IntegerValue.ToString() & "\par")
                        Exit Sub
                    End If

                    Dim gsaSectionNumber As Integer = 0


                    ' For an element of an explicit member, the section comes from the parent
                    ' record: iEntity names its table and OriginMembEleIndex gives its number.
                    ' Otherwise the entity's own section number is used. If that number is
                    ' missing from m_SectionMap, an error is logged and this instance is not
                    ' updated.
                    If OriginMembEleIndex > 0 Then
                        gsaSectionNumber = m_gsaObj.EntSection(iEntity, OriginMembEleIndex)
                    Else
                        gsaSectionNumber = m_gsaObj.EntSection(m_sEnt, iElem)
                    End If

                    Dim secDetails As SymbolSection = Nothing

                    If Not m_SectionMap.TryGetValue(gsaSectionNumber, secDetails) Then

                        AppendRtf("\b Error updating " & instance.StructuralType.ToString() _
                                 & " with ID " & instance.Id.IntegerValue.ToString() & "\par")
                        Exit Sub

                    End If

                    Dim bupdated As Boolean = False
                    If RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category) Then
                        'For framing symbols

                        If String.IsNullOrEmpty(secDetails.uid) Then
                            AppendRtf("\cf6 Element/Member " & iElem.ToString() _
                                 & " cannot be updated since it refers to a non-framing section \cf6 \par")

                        Else
                            ' In name or description mode, the GSA section text stored on the
                            ' instance is compared with the GSA section, and if they differ
                            ' the type is switched to RevitSymboluid. In UID mode the
                            ' comparison is on the family type UniqueId itself, and uid is the
                            ' type to switch to.
                            If m_bDescMap OrElse m_bNameMap Then
                                If m_bDescMap Then
                                    Dim revitDesc As String = RevitUtil.FindGSASectionDesc(instance)
                                    If Not secDetails.GsaDesc.Trim = revitDesc.Trim Then
                                        bupdated = UpdateSymbolOfInstance(instance, secDetails.RevitSymboluid)
                                    End If
                                End If

                                If m_bNameMap Then
                                    Dim revitSecName As String = RevitUtil.FindGSASectionName(instance)
                                    If Not secDetails.GsaSecName.Trim = revitSecName.Trim Then
                                        bupdated = UpdateSymbolOfInstance(instance, secDetails.RevitSymboluid)
                                    End If
                                End If

                            Else
                                If secDetails.uid <> symbol.UniqueId() Then
                                    bupdated = UpdateSymbolOfInstance(instance, secDetails.uid)
                                End If
                            End If
                        End If

                    ElseIf RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category) Then
                        'For column symbols

                        If String.IsNullOrEmpty(secDetails.uid) Then
                            AppendRtf("\cf6 Element/Member " & iElem.ToString() _
                                 & " cannot be updated since it refers to a non-Column section \cf6 \par")

                        Else
                            If m_bDescMap OrElse m_bNameMap Then

                                If m_bDescMap Then
                                    Dim revitDesc As String = RevitUtil.FindGSASectionDesc(instance)
                                    If Not secDetails.GsaDesc.Trim = revitDesc.Trim Then
                                        bupdated = UpdateSymbolOfInstance(instance, secDetails.RevitSymboluid)
                                    End If
                                End If

                                If m_bNameMap Then
                                    Dim revitSecName As String = RevitUtil.FindGSASectionName(instance)
                                    If Not secDetails.GsaSecName.Trim = revitSecName.Trim Then
                                        bupdated = UpdateSymbolOfInstance(instance, secDetails.RevitSymboluid)
                                    End If
                                End If
                            Else

                                If secDetails.uid <> symbol.UniqueId() Then
                                    bupdated = UpdateSymbolOfInstance(instance, secDetails.uid)
                                End If
                            End If
                        End If
                    End If

                    ' The section text stored on the instance is refreshed only when its
                    ' family type actually changed.
                    If bupdated = True Then
                        RevitUtil.SetSectionDetailTosharedParameter(instance, secDetails, False)
                        m_numSymbolChanges += 1
                    End If

                    ' Geometry and releases are updated by the current Revit structural type.
                    ' Beams and braces share UpdateStructuralFraming; any other type gets only
                    ' the family type change above.
                    If StructuralType.Beam = instance.StructuralType Then
                        UpdateStructuralFraming(iElem, instance)
                    ElseIf StructuralType.Column = instance.StructuralType Then
                        UpdateStructuralColumn(iElem, instance)
                    ElseIf StructuralType.Brace = instance.StructuralType Then
                        UpdateStructuralFraming(iElem, instance)
                    End If

                    If bupdated Then
                        m_sModifiedElemsList += (" " + iElem.ToString())
                    End If
                End If
            End If
        Catch ex As Exception
            AppendRtf("Error updating model \par")
        End Try
    End Sub

    ''' <summary>
    ''' Change the revit instance symbol to new symbol
    ''' </summary>
    ''' <param name="instance">Revit instace</param>
    ''' <param name="newSymUid">New symbol uid to replace the instance</param>
    ''' <returns>Is it updated?</returns>
    ''' <remarks></remarks>
    Private Function UpdateSymbolOfInstance(ByRef instance As FamilyInstance, ByRef newSymUid As String) As Boolean

        Dim bOK As Boolean
        Dim symbol As FamilySymbol = CType(m_revitObj.ActiveUIDocument.Document.GetElement(newSymUid), FamilySymbol)

        ' Types are compared by family name and type name. Switching to a different type that
        ' has the same two names returns False and is not counted as a change.
        If String.Equals(instance.Symbol.Name(), symbol.Name()) AndAlso String.Equals(instance.Symbol.FamilyName(), symbol.FamilyName()) Then
            Return False
        End If

        Try
            ' Assigning Symbol changes the type of the existing instance in place. Its element
            ' id and UniqueId stay the same, so the SID stored in GSA still finds it.
            instance.Symbol = symbol
            bOK = True

        Catch ex As Exception
            bOK = False

        End Try

        Return bOK

    End Function

    Private Sub UpdateStructuralColumn(ByVal iElem As Integer, ByRef column As FamilyInstance)


        Dim pStart As Double() = {0, 0, 0}
        Dim pEnd As Double() = {0, 0, 0}

        Dim sMemberName As String = "", iNodeList As List(Of Integer) = Nothing
        Dim iElemEnumTyp As String = "", iNumNodes As Integer = 0, iProp As Integer = 0
        Dim x1 As Double = 0, x2 As Double = 0
        Dim S1 As String = "", S2 As String = ""
        Dim mattype As GsaComUtil.MembMat
        Dim memtype As GsaComUtil.MembType
        Dim s4 As String

        memtype = -1
        mattype = -1
        iNodeList = New List(Of Integer)
        x1 = 0
        If column Is Nothing Then Exit Sub


        s4 = ""
        'get all element properties and nodes (this includes columns)
        If String.Equals(m_sEnt, "MEMBER") Then
            ' The arguments are positional and do not line up with the same call in
            ' ImportGsaEntity. Here iProp receives the section number, iNumNodes the
            ' orientation node, and x2 the orientation angle, which is passed on below as
            ' dBeta. S1 and S2 receive the end releases; pStart and pEnd receive the end
            ' offsets.
            m_gsaObj.Member(iElem, sMemberName, iProp, iElemEnumTyp, iNodeList, x1, iNumNodes, x2, S1, S2, pStart, pEnd, memtype, mattype)
        Else
            ' The slot mapping is the same for 1D elements: x2 is the orientation angle, and
            ' S1 and S2 are the releases.
            m_gsaObj.Elem1d(iElem, iProp, iElemEnumTyp, iNodeList, iNumNodes, x2, S1, S2, pStart, pEnd, s4)
        End If


        'Ensure number of nodes in element is 2 
        'Otherwise Skip the elements since this is a 2-noded element
        If iNodeList.Count < 2 Then Exit Sub


        Dim sProp As String = ""

        Dim SecParam As Autodesk.Revit.DB.Parameter = column.Parameter(BuiltInParameter.ALL_MODEL_MARK)
        If SecParam IsNot Nothing Then
            sProp = RevitUtil.ParameterValueString(SecParam)
        End If


        If sProp <> sMemberName Then
            If SecParam IsNot Nothing Then
                SecParam.Set(sMemberName)
            End If
        End If

        ' The offsets are converted to Revit units before they are compared or written, as for
        ' framing.
        m_gsaObj.ChangeUnits(pStart)
        m_gsaObj.ChangeUnits(pEnd)
        If RevitUtil.VerticalColumn(column) Then
            UpdateVerticalColumn(iElem, column, iNodeList(0), iNodeList(1), x2, New XYZ(pStart(0), pStart(1), pStart(2)), New XYZ(pEnd(0), pEnd(1), pEnd(2)))
        Else
            UpdateSlantedColumn(iElem, column, iNodeList(0), iNodeList(1), x2, New XYZ(pStart(0), pStart(1), pStart(2)), New XYZ(pEnd(0), pEnd(1), pEnd(2)))
        End If

    End Sub

    Private Sub UpdateSlantedColumn(ByVal iElem As Integer, ByRef column As FamilyInstance, ByRef iTopo0 As Integer, ByRef Itopo1 As Integer, _
                                    ByRef dBeta As Double, ByRef pStratOffset As XYZ, ByRef pEndOffset As XYZ)
        Dim linecompared As Boolean = False

        Dim OrignialStartPoint As XYZ = RevitPointFromGsaNode(iTopo0)
        Dim OrignialEndPoint As XYZ = RevitPointFromGsaNode(Itopo1)

        Dim locationCurve As LocationCurve = CType(column.Location, LocationCurve)
        Dim curve As Line = CType(locationCurve.Curve, Line)

        Dim groupParam As Parameter = Nothing

        Dim top As XYZ = New XYZ(0, 0, 0)
        Dim bottom As XYZ = New XYZ(0, 0, 0)

        If Not curve Is Nothing Then
            top = curve.GetEndPoint(0)
            bottom = curve.GetEndPoint(1)
        End If

        'if different, then set column location point (typically, due to change of GSA nodal coordinates)
        Dim bx As Boolean = RevitUtil.CompareXYZ(OrignialStartPoint, top, m_TolCoorComparison)
        Dim by As Boolean = RevitUtil.CompareXYZ(OrignialEndPoint, bottom, m_TolCoorComparison)

        Dim ColstartOffSet As Double = 0
        Dim ColendOffSet As Double = 0

        'get the level offsets of the column from the model
        groupParam = column.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM)
        If Not groupParam Is Nothing Then
            ColstartOffSet = groupParam.AsDouble
        End If

        groupParam = column.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM)
        If Not groupParam Is Nothing Then
            ColendOffSet = groupParam.AsDouble
        End If

        If bx = False Or by = False Then
            ' The new line runs between the GSA nodes in node order. Line.CreateBound throws
            ' if the two points are closer than Revit's short curve tolerance, and that
            ' exception ends this column's update in UpdateEntity's handler.
            Dim line1 As Line = Line.CreateBound(OrignialStartPoint, OrignialEndPoint)

            locationCurve.Curve = line1
            linecompared = True
        End If


        If Not m_dataBuffer.m_bNoOffset Then
            linecompared = RevitUtil.UpdateImpotrOffSet(column, pStratOffset, pEndOffset) Or linecompared
        End If

        linecompared = RevitUtil.UpdateImpotrOrientation(m_revitObj, column, dBeta) Or linecompared

        If linecompared Then
            m_numColsUpdated = m_numColsUpdated + 1
            m_elemIDList.Add(column.Id.IntegerValue)
            m_sModifiedElemsList += (" " + iElem.ToString())
        End If


    End Sub

    ''' <summary>
    ''' Update revit vertical column from gsa vertical column
    ''' </summary>
    ''' <param name="iElem">The gsa element id</param>
    ''' <param name="column">The revit entity instace need to update</param>
    ''' <param name="iTopo0">First node id for the column</param>
    ''' <param name="Itopo1">Second node id for the column</param>
    ''' <param name="dBeta">column rotate value</param>
    ''' <param name="pStratOffset">Start point offset value</param>
    ''' <param name="pEndOffset">End point offset value</param>
    ''' <remarks></remarks>
    Private Sub UpdateVerticalColumn(ByVal iElem As Integer, ByRef column As FamilyInstance, ByRef iTopo0 As Integer, ByRef Itopo1 As Integer, _
                                 ByRef dBeta As Double, ByRef pStratOffset As XYZ, ByRef pEndOffset As XYZ)
        Dim linecompared As Boolean = False
        Dim bLevelChanged As Boolean = False

        Dim OrignialStartPoint As XYZ = RevitPointFromGsaNode(iTopo0)
        Dim OrignialEndPoint As XYZ = RevitPointFromGsaNode(Itopo1)

        Dim groupParam As Parameter = Nothing
        Dim startElevationValue As ElementId = Nothing
        Dim endElevationValue As ElementId = Nothing

        groupParam = column.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM)
        If Not groupParam Is Nothing Then
            startElevationValue = groupParam.AsElementId
        End If

        groupParam = column.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM)
        If Not groupParam Is Nothing Then
            endElevationValue = groupParam.AsElementId
        End If

        Dim StartColelevLevel As Level = CType(m_revitObj.ActiveUIDocument.Document.GetElement(startElevationValue), Level)
        Dim EndColelevLevel As Level = CType(m_revitObj.ActiveUIDocument.Document.GetElement(endElevationValue), Level)

        Dim locationPoint As LocationPoint = CType(column.Location, LocationPoint)

        Dim ColstartElev As Double = 0
        Dim ColendElev As Double = 0

        If Not (StartColelevLevel Is Nothing) Then
            ColstartElev = StartColelevLevel.Elevation
        End If

        If Not (EndColelevLevel Is Nothing) Then
            ColendElev = EndColelevLevel.Elevation
        End If

        Dim ColstartOffSet As Double = 0
        Dim ColendOffSet As Double = 0

        groupParam = column.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM)
        If Not groupParam Is Nothing Then ColstartOffSet = groupParam.AsDouble

        groupParam = column.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM)
        If Not groupParam Is Nothing Then ColendOffSet = groupParam.AsDouble

        ' A vertical column is stored in Revit as a point plus levels. Its top is the top
        ' level elevation plus the top offset, and its base is the base level elevation plus
        ' the base offset. OginalStartPoint holds the top and OriginalEndPoint the base. A
        ' level that does not resolve contributes an elevation of 0, so the offset then
        ' carries the full height.
        Dim OginalStartPoint As New XYZ(locationPoint.Point.X, locationPoint.Point.Y, ColendElev + ColendOffSet)
        Dim OriginalEndPoint As New XYZ(locationPoint.Point.X, locationPoint.Point.Y, ColstartElev + ColstartOffSet)

        Dim pLocationCurve As XYZ = New XYZ(0, 0, 0)
        Dim pLocationPoint As XYZ = New XYZ(0, 0, 0)

        ' The higher GSA node is taken as the top and the lower as the base, whatever their
        ' order in the node list.
        If OrignialStartPoint.Z > OrignialEndPoint.Z Then
            pLocationCurve = OrignialStartPoint
            pLocationPoint = OrignialEndPoint
        Else
            pLocationCurve = OrignialEndPoint
            pLocationPoint = OrignialStartPoint
        End If


        If Not (Utils.IsApproxEqual(OginalStartPoint.Z, pLocationCurve.Z, m_TolCoorComparison)) Then
            ' Only the offset changes; the column keeps its level. Example: a top level at
            ' 12.0 ft and a GSA top at 12.5 ft give a top offset of 0.5 ft.
            Dim iOffSet As Double = pLocationCurve.Z - ColendElev
            groupParam = column.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM)
            If Not groupParam Is Nothing Then
                groupParam.Set(iOffSet)
                linecompared = True
            End If
        End If

        If Not (Utils.IsApproxEqual(OriginalEndPoint.Z, pLocationPoint.Z, m_TolCoorComparison)) Then
            Dim iOffSet As Double = pLocationPoint.Z - ColstartElev
            groupParam = column.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM)
            If Not groupParam Is Nothing Then
                groupParam.Set(iOffSet)
                linecompared = True
            End If
        End If

        ' Plan position is matched to the GSA top node only. The move has no Z component
        ' because heights are handled by the two offsets above.
        If Not (Utils.IsApproxEqual(OginalStartPoint.X, pLocationCurve.X, m_TolCoorComparison)) OrElse (Not Utils.IsApproxEqual(OginalStartPoint.Y, pLocationCurve.Y, m_TolCoorComparison)) Then
            Dim moveVec As New XYZ(pLocationCurve.X - OginalStartPoint.X, pLocationCurve.Y - OginalStartPoint.Y, 0)
            locationPoint.Move(moveVec)

            linecompared = True
        End If

        If Not m_dataBuffer.m_bNoOffset Then
            linecompared = RevitUtil.UpdateImpotrOffSet(column, pStratOffset, pEndOffset) Or linecompared
        End If

        linecompared = RevitUtil.UpdateImpotrOrientation(m_revitObj, column, dBeta) Or linecompared

        If linecompared Or bLevelChanged Then

            m_numColsUpdated = m_numColsUpdated + 1
            m_elemIDList.Add(column.Id.IntegerValue)
            m_sModifiedElemsList += (" " + iElem.ToString())
        End If

    End Sub

    Private Sub UpdateStructuralFraming(ByVal iElem As Integer, ByRef framing As FamilyInstance)
        'these variables help update the framing parameter on zero movement
        Dim bReleaseChanged As Boolean = False
        Dim bNoOffsetChanged As Boolean = False
        Dim bLineChanged As Boolean = False
        Dim bOrientationChanged As Boolean = False
        'offsets of the member ends as stored in the GSA model
        Dim pStart As Double() = {0, 0, 0}
        Dim pEnd As Double() = {0, 0, 0}
        'offsets of the Revit object
        Dim pStartOffSet As New XYZ(0, 0, 0), pEndOffset As New XYZ(0, 0, 0)


        Dim sMemberName As String = "", iNodeList As List(Of Integer) = Nothing
        Dim iElemEnumTyp As String = "", iNumNodes As Integer = 0, iProp As Integer = 1
        Dim x1 As Double = 0, x2 As Double = 0
        Dim S1 As String = "", S2 As String = ""
        Dim s4 As String = ""
        Dim mattype As GsaComUtil.MembMat
        Dim memtype As GsaComUtil.MembType

        memtype = -1
        mattype = -1
        iNodeList = New List(Of Integer)
        x1 = 0
        If String.Equals(m_sEnt, "MEMBER") Then
            ' The positional mapping is the same as in UpdateStructuralColumn: x2 receives the
            ' orientation angle, and S1 and S2 the six-character end release codes. iProp
            ' starts at 1 and is overwritten with the section number.
            m_gsaObj.Member(iElem, sMemberName, iProp, iElemEnumTyp, iNodeList, x1, iNumNodes, x2, S1, S2, pStart, pEnd, memtype, mattype)

        Else
            m_gsaObj.Elem1d(iElem, iProp, iElemEnumTyp, iNodeList, iNumNodes, x2, S1, S2, pStart, pEnd, s4)
        End If

        'Ensure number of nodes in element is 2 
        'Otherwise Skip the elements since this is a 2-noded element
        If iNodeList.Count < 2 Then
            Exit Sub
        End If

        Dim begin As XYZ = RevitPointFromGsaNode(iNodeList(0))
        Dim endd As XYZ = RevitPointFromGsaNode(iNodeList(1))
        Dim ot As XYZ = Nothing

        Dim pElemRevitStart As IList(Of IList(Of XYZ)) = Nothing
        Dim pElemmHaunch As IList(Of IList(Of XYZ)) = Nothing
        Dim pElemRevitEnd As IList(Of IList(Of XYZ)) = Nothing

        If m_gsaObj.IsCurve(memtype) Then
            ' A curved member must have a third node in its node list. It is used as a point
            ' the arc passes through, not as its centre, because Arc.Create(end0, end1,
            ' pointOnArc) takes a point on the arc.
            ot = RevitPointFromGsaNode(iNodeList(2))
        End If

        'The following function populates all the lists with ends and haunches
        RevitUtil.GetPhysicalCoor(framing, m_dataBuffer.m_bNoOffset, pStartOffSet, pEndOffset, _
                        pElemRevitStart, pElemmHaunch, pElemRevitEnd, m_dataBuffer.m_bExportElem)

        ' pStart and pEnd are converted to Revit units before they are compared with, or
        ' written as, offsets.
        m_gsaObj.ChangeUnits(pStart)
        m_gsaObj.ChangeUnits(pEnd)

        ' Members whose Revit curve data fails CheckMinPoint are logged and left unchanged.
        If Not (RevitUtil.CheckMinPoint(pElemRevitStart, pElemmHaunch, pElemRevitEnd)) Then
            AppendRtf("\cf6 Curved is not well defined for " + framing.Name + " with Element ID " + framing.Id.IntegerValue.ToString() + " not exported.\par")
            Exit Sub
        End If

        ' This case is only logged, and the update continues.
        If iNodeList.Count < 3 AndAlso pElemRevitStart.Count > 2 Then
            AppendRtf(iElem.ToString + " can not be updated " + "\par")
        End If

        'check the mark of the framing against the GSA name
        Dim bChanged As Boolean = False

        Dim sProp As String = ""


        Dim SecParam As Autodesk.Revit.DB.Parameter = framing.Parameter(BuiltInParameter.ALL_MODEL_MARK)

        If SecParam IsNot Nothing Then
            sProp = RevitUtil.ParameterValueString(SecParam)
        End If
        ' The mark is compared with the GSA member name, and a changed mark counts as a change
        ' to the member.
        If sProp <> sMemberName Then
            If SecParam IsNot Nothing Then
                SecParam.Set(sMemberName)
                bChanged = True
            End If
        End If
        'if any of the 3 coordinate values have changed, then move the beam back into
        'its original position, ie. the end points are shifted leaving everything else as
        'is - connections, analysiss, etc.  have to be checked nontheless

        Dim arv As Curve = Nothing
        If m_gsaObj.IsCurve(memtype) = True Then
            If pElemmHaunch.Count > 2 Then
                Dim Revitpstart As XYZ = RevitUtil.GetArcPoint(pElemmHaunch.Item(0)).Item(0)
                Dim Revitpcorner As XYZ = RevitUtil.GetArcPoint(pElemmHaunch.Item(1)).Item(1)
                Dim Revitend As XYZ = RevitUtil.GetArcPoint(pElemmHaunch.Item(2)).Item(2)

                Dim bpstartequal As Boolean = RevitUtil.CompareXYZ(begin, Revitpstart, m_TolCoorComparison)
                Dim bpendequal As Boolean = RevitUtil.CompareXYZ(endd, Revitend, m_TolCoorComparison)
                Dim bcornerequal As Boolean = RevitUtil.CompareXYZ(ot, Revitpcorner, m_TolCoorComparison)
                ' The arc is rebuilt only when the start, end or middle point has moved by
                ' more than m_TolCoorComparison.
                If bpstartequal AndAlso bpendequal AndAlso bcornerequal Then
                Else
                    arv = Arc.Create(begin, endd, ot)

                    Dim locactionCurve As LocationCurve = CType(framing.Location, LocationCurve)
                    locactionCurve.Curve = arv
                    bLineChanged = True
                End If

            Else
                arv = Arc.Create(begin, endd, ot)
                Dim locactionCurve As LocationCurve = CType(framing.Location, LocationCurve)
                locactionCurve.Curve = arv
                bLineChanged = True
            End If


        Else
            Dim beginn As XYZ = Nothing
            Dim endn As XYZ = Nothing
            Dim bpstartequal As Boolean
            Dim bpendequal As Boolean
            Dim booffsetequal As Boolean
            Dim bHaunch As Boolean
            bHaunch = False
            bpstartequal = True
            bpendequal = True
            booffsetequal = True

            ' If GetPhysicalCoor reports any haunch segment, a straight GSA member is always
            ' rewritten as a single line between its nodes, even when the ends already match.
            If pElemmHaunch.Count >= 1 Then
                'if modified perform move revit element
                bHaunch = True

            Else
                ' The first start segment holds the Revit end points used for the comparison,
                ' at indexes 0 and 1.
                beginn = pElemRevitStart(0)(0)
                endn = pElemRevitStart(0)(1)

                bpstartequal = RevitUtil.CompareXYZ(begin, beginn, m_TolCoorComparison)
                bpendequal = RevitUtil.CompareXYZ(endd, endn, m_TolCoorComparison)
                If Not (m_dataBuffer.m_bNoOffset) Then
                    booffsetequal = RevitUtil.CompareOffSet(framing, New XYZ(pStart(0), pStart(1), pStart(2)), New XYZ(pEnd(0), pEnd(1), pEnd(2)))
                End If

            End If

            ' A straight member is left as it is only when three conditions hold: both ends
            ' are within tolerance, the offsets match, and no haunch was found. Offsets are
            ' not compared when m_bNoOffset is set.
            If (bpstartequal) AndAlso (bpendequal) AndAlso (booffsetequal) AndAlso (Not bHaunch) Then
                'if not modified nothing to do
            Else
                Dim Heightbase As Level = Nothing


                If begin.Z > endd.Z Then

                    Dim pLocationCurve As Double = endd.Z
                    Dim doc As Autodesk.Revit.DB.Document = m_revitObj.ActiveUIDocument.Document
                    Heightbase = RevitUtil.GetNearestLevel(pLocationCurve, doc, m_mapLevels)
                Else
                    Dim pLocationCurve As Double = begin.Z
                    Dim doc As Autodesk.Revit.DB.Document = m_revitObj.ActiveUIDocument.Document
                    Heightbase = RevitUtil.GetNearestLevel(pLocationCurve, doc, m_mapLevels)
                End If

                'move the framing onto the new line between the GSA nodes
                Dim linetobecreated As Autodesk.Revit.DB.Line = Autodesk.Revit.DB.Line.CreateBound(begin, endd)
                Dim locactionCurve As LocationCurve = CType(framing.Location, LocationCurve)
                If locactionCurve Is Nothing Then
                    Exit Sub
                End If
                ' Replacing the location curve moves the member without recreating it, so its
                ' id, type and parameters are kept.
                locactionCurve.Curve = linetobecreated

                bLineChanged = True

            End If

        End If

        If Not m_dataBuffer.m_bNoOffset Then
            bNoOffsetChanged = RevitUtil.UpdateImpotrOffSet(framing, New XYZ(pStart(0), pStart(1), pStart(2)), New XYZ(pEnd(0), pEnd(1), pEnd(2)))
        End If

        bOrientationChanged = RevitUtil.UpdateImpotrOrientation(m_revitObj, framing, x2)

        Dim oParameter As Autodesk.Revit.DB.Parameter = Nothing
        Try
            ' Releases are applied only when both end codes have exactly six characters. Each
            ' character stands for one degree of freedom, in the order force X, Y, Z, then
            ' moment X, Y, Z, matching the parameter order below. Codes of any other length
            ' leave all releases as they are.
            If S1.Length = 6 And S2.Length = 6 Then
                Dim prevIVal As Integer = 0
                ' HasReleaseChanged writes prevIVal only when it returns True, so each Set
                ' below uses the value from the check just made. newIVal is written to the
                ' status parameter before any changed release value.
                Dim newIVal As Integer = 3

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X)

                If Me.HasReleaseChanged(oParameter, S1(0), prevIVal) Then

                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Y)

                If Me.HasReleaseChanged(oParameter, S1(1), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Y).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Z)

                If Me.HasReleaseChanged(oParameter, S1(2), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_Z).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_X)

                If Me.HasReleaseChanged(oParameter, S1(3), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_X).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Y)

                If Me.HasReleaseChanged(oParameter, S1(4), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Y).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Z)

                If Me.HasReleaseChanged(oParameter, S1(5), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_1_RELEASE_MOMENT_Z).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X)

                If Me.HasReleaseChanged(oParameter, S2(0), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Y)

                If Me.HasReleaseChanged(oParameter, S2(1), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Y).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Z)

                If Me.HasReleaseChanged(oParameter, S2(2), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_Z).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_X)

                If Me.HasReleaseChanged(oParameter, S2(3), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_X).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Y)

                If Me.HasReleaseChanged(oParameter, S2(4), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Y).Set(prevIVal)
                    bReleaseChanged = True
                End If

                oParameter = framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Z)

                If Me.HasReleaseChanged(oParameter, S2(5), prevIVal) Then
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_FORCE_X_STATUS).Set(newIVal)
                    framing.GetAnalyticalModel.Parameter(BuiltInParameter.STRUC_MEMBER_END_2_RELEASE_MOMENT_Z).Set(prevIVal)
                    bReleaseChanged = True
                End If


            End If

        Catch ex As Exception
            ' An exception, for example from a member without an analytical model, leaves
            ' releases already written in place but reports no release change for this member.
            bReleaseChanged = False
        End Try

        ' Any change counts the member once, as a beam or a brace according to its current
        ' Revit type.
        If bOrientationChanged Or bReleaseChanged Or bLineChanged Or bNoOffsetChanged Or bChanged Then
            If StructuralType.Beam = framing.StructuralType Then
                m_numBeamsUpdated = m_numBeamsUpdated + 1
            ElseIf StructuralType.Brace = framing.StructuralType Then
                m_numBracesUpdated = m_numBracesUpdated + 1
            End If
            m_elemIDList.Add(framing.Id.IntegerValue)
            m_sModifiedElemsList += (" " + iElem.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Update the release changed value for the beam
    ''' </summary>
    ''' <param name="oParameter">The release parameter</param>
    ''' <param name="c">The string value P or F or R </param>
    ''' <param name="val">The value for a release</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HasReleaseChanged(ByRef oParameter As Autodesk.Revit.DB.Parameter, ByRef c As Char, ByRef val As Integer) As Boolean
        If oParameter Is Nothing = True Then
            Return False
        End If
        Dim iVal As Integer = oParameter.AsInteger
        ' Each release character maps to a required value: "P" or "R" require 1, and "F"
        ' requires 0. Any other character reports no change and leaves val as it was. Example:
        ' a current value of 0 with "R" sets val to 1 and returns True.
        If c = "P" OrElse c = "R" Then
            If iVal <> 1 Then
                val = 1
                Return True
            End If
        ElseIf c = "F" Then
            If iVal <> 0 Then
                val = 0
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub GenerateSummaryReport()

        If Me.m_numSymbolChanges > 0 Then
            AppendRtf("Family Types have been updated for " + m_numSymbolChanges.ToString + " instance(s) \par")
        End If

        If m_numBeamsUpdated > 0 Then
            AppendRtf("Number of Revit beams updated: " + m_numBeamsUpdated.ToString() + "\par")
        End If

        If m_numBracesUpdated > 0 Then
            AppendRtf("Number of Revit braces updated: " + m_numBracesUpdated.ToString() + "\par")
        End If

        If m_numColsUpdated > 0 Then
            AppendRtf("Number of Revit columns updated: " + m_numColsUpdated.ToString() + "\par")
        End If

        If Me.m_bColumnOrnChanged Then
            AppendRtf("Some column orientation(s) have changed. These cannot be updated back in the Revit model \par")
        End If

        ' Count() here counts characters, so any non-empty list is printed.
        If m_sModifiedElemsList.Count() > 0 Then
            AppendRtf("List of modified elements/members that caused the Revit objects to be updated: " + m_sModifiedElemsList + "\par")

        End If

        If Me.m_bCurvedMembers Then
            AppendRtf("Curved members found in the model. Changes to curved members will not be updated.\par")
        End If

        If Me.m_newFraming > 0 Then
            AppendRtf("Imported " + m_newFraming.ToString() + " new framing members. \par")
        End If

        If Me.m_newColumns > 0 Then
            AppendRtf("Imported " + m_newColumns.ToString() + " new column members. \par")
        End If

        If m_sDeletedElemsList.Count() > 0 Then
            AppendRtf("List of deleted elements/members that caused the Revit objects to be updated: " + m_sDeletedElemsList + "\par")

        End If
        If m_sDeletedLevelsList.Count() > 0 Then
            AppendRtf("List of deleted levels that caused the Revit objects to be updated: " + m_sDeletedLevelsList + "\par")

        End If
        If m_sDeletedGridList.Count() > 0 Then
            AppendRtf("List of deleted grid lines that caused the Revit objects to be updated: " + m_sDeletedGridList + "\par")

        End If
    End Sub

    Private Function RevitPointFromGsaNode(ByVal node As Integer) As XYZ
        Dim x As Double = 0, y As Double = 0, z As Double = 0


        ' Coordinates are scaled by the length factor, then shifted by Origin as new instances
        ' are. Example: node (1, 2, 3) with a factor of 3.28084 and no alignment becomes
        ' (3.28084, 6.56168, 9.84252).
        m_gsaObj.ExtractNodeCoor(node.ToString(), x, y, z)
        Dim oXYZ As New XYZ(x, y, z)
        'convert to metric or keep Imperial - since revit API uses FEET for length
        oXYZ = oXYZ * m_gsaObj.m_cfLength + Origin
        Return oXYZ
    End Function

End Class
