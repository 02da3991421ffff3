' Moves structural data between a GSA model, reached through GsaComUtil, and the active Revit
' document. On import it builds framing, columns and grids at levels chosen by GetNearestLevel,
' then sets orientation, analytical offsets and end releases on them. On export it reads end
' points, arcs, rigid links, offsets and materials back from analytical models. GSA ids, section
' data and explicit flags travel as shared text parameters identified by the GUIDs from
' GetUIDFromParameter, so the CreateSharedParameter routines must bind them before any Set or Find
' helper can see them; until then those lookups return Nothing and the setters change nothing. The
' class keeps no state beyond constants: bindings live in the document and definitions in a temp
' shared parameter file, while the grid helpers edit a section-to-family table held in a DataTable
' behind a DataGridView, through CSV files and the clipboard.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Pellenex.Gsa.DotNetHelpers
Imports System.Windows.Forms
Imports System.Data.SQLite

''' <summary>
''' Every member is Shared, so callers never create a RevitUtil; the document, the GsaComUtil object
''' and the level map are passed into each call instead.
''' </summary>
Public Class RevitUtil

  'Parameters name for adding to the Revit
  Public Enum GSAParameter
    ''' <summary>
    ''' Members ending in _F are bound to the structural framing category and those ending in _C to
    ''' structural columns by the CreateSharedParameter routines, while the two grid members go to
    ''' grids and levels. Each _F and _C pair shares one display name but has its own GUID, so code
    ''' must read them by GUID, as every Find and Set helper here does.
    ''' </summary>
    GSA_Element_Reference_F

    GSA_Element_Reference_C

    GSA_Member_Reference_F

    GSA_Member_Reference_C

    GSA_Section_Name_F

    GSA_Section_Description_F

    GSA_Section_Reference_F


    GSA_Section_UniqueID_F

    Explicit_F

    GSA_Section_Name_C

    GSA_Section_Description_C

    GSA_Section_Reference_C

    GSA_Section_UniqueID_C

    Explicit_C

    GSA_Grid_Line

    GSA_Grid_Plane
  End Enum

  ''' <summary>
  ''' Maps each enum value to the definition name written into the shared parameter file. Framing
  ''' and column twins return the same text, which works only because CreateSharedParameter puts
  ''' them in different groups, GSAParameter_Framing and GSAParameter_Column, and a group finds
  ''' definitions by name. A value with no case returns an empty string.
  ''' </summary>
  Public Shared Function GetNameFromParameter(ByRef cParameter As GSAParameter) As String
    Dim cName As String
    cName = ""

    Select Case cParameter

      Case GSAParameter.GSA_Element_Reference_F
        cName = "GSA Element Reference"
      Case GSAParameter.GSA_Element_Reference_C
        cName = "GSA Element Reference"

      Case GSAParameter.GSA_Member_Reference_F
        cName = "GSA Member Reference"
      Case GSAParameter.GSA_Member_Reference_C
        cName = "GSA Member Reference"
      Case GSAParameter.GSA_Section_Name_F
        cName = "GSA Section Name"
      Case GSAParameter.GSA_Section_Name_C
        cName = "GSA Section Name"

      Case GSAParameter.GSA_Section_Description_F
        cName = "GSA Section Description"
      Case GSAParameter.GSA_Section_Description_C
        cName = "GSA Section Description"

      Case GSAParameter.GSA_Section_Reference_F
        cName = "GSA Section Reference"
      Case GSAParameter.GSA_Section_Reference_C
        cName = "GSA Section Reference"

      Case GSAParameter.GSA_Section_UniqueID_F
        cName = "GSA Section UniqueID"
      Case GSAParameter.GSA_Section_UniqueID_C
        cName = "GSA Section UniqueID"

      Case GSAParameter.Explicit_F
        cName = "Explicit"
      Case GSAParameter.Explicit_C
        cName = "Explicit"

      Case GSAParameter.GSA_Grid_Line
        cName = "GSA Grid Line"

      Case GSAParameter.GSA_Grid_Plane
        cName = "GSA Grid Plane"

      Case Else
    End Select

    Return cName
  End Function


  ''' <summary>
  ''' Gives the fixed GUID that identifies each shared parameter, both in the file and on elements.
  ''' The values differ only in their last digits, one per enum member, and each must stay unique
  ''' and unchanged, because elements tagged earlier are found again only through
  ''' Element.Parameter(Guid) with this same value.
  ''' </summary>
  Public Shared Function GetUIDFromParameter(ByRef cParameter As GSAParameter) As Guid

    Dim cUID As String
    cUID = ""

    Select Case cParameter

      Case GSAParameter.GSA_Element_Reference_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A30"
      Case GSAParameter.GSA_Element_Reference_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A31"

      Case GSAParameter.GSA_Member_Reference_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A32"
      Case GSAParameter.GSA_Member_Reference_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A33"

      Case GSAParameter.GSA_Section_Name_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A34"
      Case GSAParameter.GSA_Section_Description_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A35"
      Case GSAParameter.GSA_Section_Reference_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A36"

      Case GSAParameter.GSA_Section_UniqueID_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A37"

      Case GSAParameter.Explicit_F
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A38"

      Case GSAParameter.GSA_Section_Name_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A39"
      Case GSAParameter.GSA_Section_Description_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A40"
      Case GSAParameter.GSA_Section_Reference_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A41"

      Case GSAParameter.GSA_Section_UniqueID_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A42"

      Case GSAParameter.Explicit_C
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A43"

      Case GSAParameter.GSA_Grid_Line
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A44"

      Case GSAParameter.GSA_Grid_Plane
        cUID = "7223EE6B-DAE5-4332-86E9-5AADC00E0A45"

      Case Else

    End Select

    ' TryParse leaves gUID as constructed when cUID does not parse, which happens only for a value
    ' that matched no case above.
    Dim gUID As New Guid
    Guid.TryParse(cUID, gUID)

    Return gUID
  End Function

  Public Enum MaterialType
    Generic = 0
    Concrete
    Steel
  End Enum
  Public Const Revit_Stress As Double = 3.28
  Public Const Revit_UnitWt As Double = 3.28


  ''' <summary>
  ''' Number of decimal places that ParameterValueString and PointString keep when turning doubles
  ''' into text.
  ''' </summary>
  Private Const RoundPrecision As Integer = 6
  ''' <summary>
  ''' Divisor that PointString applies to each coordinate before rounding.
  ''' </summary>
  Private Const ConvertMetresToFeet As Double = 3.280839

  ''' <summary>
  ''' Returns one point per element in the project base point category, built from its east-west,
  ''' north-south and elevation parameters as X, Y and Z. These are the stored parameter values
  ''' rather than the element's location, and the list is empty when the category holds no elements.
  ''' </summary>
  Public Shared Function GetProjectBasePoint(ByRef m_revitObj As UIApplication) As IList(Of XYZ)
    Dim ProjectBasePts As New List(Of XYZ)
    Dim ProjectBasePoint As BasePoint
    Dim filter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_ProjectBasePoint)
    Dim fec As FilteredElementCollector = New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
    Dim collection As IList(Of Element) = fec.WherePasses(filter).ToElements()
    For Each basept As Element In collection
      ' The cast throws if an element of this category is not a BasePoint; the point itself is
      ' read from basept's parameters, not from ProjectBasePoint.
      ProjectBasePoint = CType(basept, BasePoint)
      Dim eastingParam = basept.Parameter(BuiltInParameter.BASEPOINT_EASTWEST_PARAM)
      Dim northingParam = basept.Parameter(BuiltInParameter.BASEPOINT_NORTHSOUTH_PARAM)
      Dim elevParam = basept.Parameter(BuiltInParameter.BASEPOINT_ELEVATION_PARAM)
      ProjectBasePts.Add(New XYZ(eastingParam.AsDouble(), northingParam.AsDouble(), elevParam.AsDouble()))
    Next
    Return ProjectBasePts
  End Function


  ''' <summary>
  ''' Linear search of a parameter set for the first Parameter whose definition name equals
  ''' parameterName, compared case-sensitively; LoadFamily uses it to match dimension keys to type
  ''' parameters. When two parameters share a name the first one the iterator yields wins, and when
  ''' none matches the result is Nothing.
  ''' </summary>
  Public Shared Function ParameterFromName(ByVal parameterName As String, ByVal iterParameter As ParameterSetIterator) As Parameter
    Dim oParameter As Parameter
    oParameter = Nothing
    ' Reset lets a caller pass an iterator that has already been advanced, so the scan starts from
    ' the first parameter every time.
    iterParameter.Reset()
    Dim bParameterFound As Boolean
    bParameterFound = iterParameter.MoveNext
    Dim bParameterNameFound As Boolean
    bParameterNameFound = False
    While bParameterFound = True
      Dim oUnknownObj As [Object]
      oUnknownObj = iterParameter.Current
      If TypeOf (oUnknownObj) Is Parameter Then
        oParameter = CType(oUnknownObj, Parameter)
        If parameterName = oParameter.Definition.Name Then
          bParameterNameFound = True
        End If
      End If
      If (bParameterNameFound = True) Then
        Exit While
      End If
      bParameterFound = iterParameter.MoveNext
    End While
    ' oParameter still holds the last Parameter visited when no name matched, so it is cleared
    ' here to make the no-match result Nothing.
    If (bParameterNameFound = False) Then
      oParameter = Nothing
    End If
    Return oParameter
  End Function

  ''' <summary>
  ''' Looks up the Revit family and type mapped to a GSA section description in the SQLite mapping
  ''' database at gsObj.MappingPath(). Only the first matching row is used: column 0 goes to
  ''' revitFamily and column 1 is returned as the type name. On no match, or on any exception while
  ''' opening or querying, the result is an empty string with bFamilyFound False and revitFamily
  ''' empty, because all three are set before the Try.
  ''' </summary>
  Public Shared Function NameToRevit(ByRef cName As String, ByRef usage As GsaComUtil.SectionUsage, ByRef gsObj As GsaComUtil, ByRef revitFamily As String, ByRef bFamilyFound As Boolean) As String
    Dim cResult As String
    cResult = ""
    bFamilyFound = False
    revitFamily = ""
    Try
      Dim strConnection As String = "data source= " & gsObj.MappingPath()
      Dim CategoriesData As New DataSet
      Dim cnMap As SQLiteConnection = New SQLiteConnection(strConnection)
      cnMap.Open()
      Dim sdaCategory As SQLiteDataAdapter = Nothing
      ' Only ASColumn reads the columns table; every other usage, not just framing, reads the
      ' framing table. The description is passed as a bound parameter, so quotes or other symbols
      ' in section names need no escaping.
      If usage.Equals(GsaComUtil.SectionUsage.ASColumn) Then
        Dim cmdColumns As New SQLiteCommand("Select Revit_Family,Revit_Family_Type From GsRvt_Columns where GSA_Section_Description=@desc", cnMap)
        cmdColumns.Parameters.AddWithValue("@desc", cName)
        sdaCategory = New SQLiteDataAdapter(cmdColumns)

      Else
        Dim cmdFraming As New SQLiteCommand("Select Revit_Family,Revit_Family_Type From GsRvt_Framing where GSA_Section_Description=@desc", cnMap)
        cmdFraming.Parameters.AddWithValue("@desc", cName)
        sdaCategory = New SQLiteDataAdapter(cmdFraming)
      End If
      sdaCategory.Fill(CategoriesData)
      cnMap.Close()
      If CategoriesData.Tables(0).Rows.Count > 0 Then
        bFamilyFound = True
        revitFamily = CategoriesData.Tables(0).Rows(0).Item(0).ToString
        cResult = CategoriesData.Tables(0).Rows(0).Item(1).ToString
        ' Exit Try skips the reset below, so bFamilyFound stays True only on this path.
        Exit Try
      End If
      bFamilyFound = False
    Catch ex As Exception

    End Try
    Return cResult
  End Function

  ''' <summary>
  ''' Walks the set from its first entry and stores each Parameter's definition name in
  ''' parameterNames under a running index 0, 1, 2 and so on.
  ''' </summary>
  Public Shared Function ParameterFromName1(ByVal parameterName As String, ByVal iterParameter As ParameterSetIterator) As Parameter
    Dim oParameter As Parameter
    oParameter = Nothing
    iterParameter.Reset()
    Dim bParameterFound As Boolean
    Dim parameterNames As Hashtable
    parameterNames = New Hashtable
    Dim i As Integer
    i = 0

    bParameterFound = iterParameter.MoveNext
    Dim bParameterNameFound As Boolean
    bParameterNameFound = False
    While bParameterFound = True
      Dim oUnknownObj As [Object]
      oUnknownObj = iterParameter.Current
      If TypeOf (oUnknownObj) Is Parameter Then
        oParameter = CType(oUnknownObj, Parameter)
        parameterNames.Add(i, oParameter.Definition.Name)
        i += 1
      End If
      If (bParameterNameFound = True) Then
        Exit While
      End If
      bParameterFound = iterParameter.MoveNext
    End While
    If (bParameterNameFound = False) Then
      oParameter = Nothing
    End If
    Return oParameter
  End Function

  ''' <summary>
  ''' Maps a few fixed labels to built-in parameters, compared exactly and case-sensitively:
  ''' Description, Comment, Name and Marks. Any other label, such as "description" in lower case,
  ''' falls through to ALL_MODEL_MARK, the same result as "Marks", and a Nothing label throws on the
  ''' first Equals.
  ''' </summary>
  Public Shared Function SecBuilInParameter(ByVal oParameterName As String) As BuiltInParameter


    If oParameterName.Equals("Description") Then
      Return BuiltInParameter.ALL_MODEL_DESCRIPTION
    End If
    If oParameterName.Equals("Comment") Then
      Return BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS
    End If
    If oParameterName.Equals("Name") Then
      Return BuiltInParameter.ALL_MODEL_TYPE_NAME
    End If
    If oParameterName.Equals("Marks") Then
      Return BuiltInParameter.ALL_MODEL_MARK
    End If
    Return BuiltInParameter.ALL_MODEL_MARK
  End Function


  ''' <summary>
  ''' Formats a parameter's value as text according to its storage type: doubles rounded to
  ''' RoundPrecision places, element ids as "ID: " followed by the integer value, integers as they
  ''' are and strings unchanged. A Nothing parameter or a storage type of None gives an empty
  ''' string, which IsExplicit reads as an unset flag.
  ''' </summary>
  Public Shared Function ParameterValueString(ByVal oParameter As Parameter) As String
    Dim oValue As String = ""
    If Not (oParameter Is Nothing) Then
      Select Case oParameter.StorageType
        Case StorageType.Double
          ' AsDouble gives the value in Revit's internal units with no conversion here; rounding
          ' to six places turns 1.23456789 into "1.234568" and also hides binary noise such as
          ' 2.0000000001, which prints as "2".
          oValue = Math.Round(oParameter.AsDouble, RoundPrecision).ToString
        Case StorageType.ElementId
          oValue = "ID: " & oParameter.AsElementId.IntegerValue.ToString
        Case StorageType.Integer
          oValue = oParameter.AsInteger.ToString
        Case StorageType.String
          oValue = oParameter.AsString
        Case StorageType.None
          oValue = ""
        Case Else
          oValue = ""
      End Select
    End If
    Return oValue
  End Function

  ''' <summary>
  ''' Writes a point as "x, y, z" after dividing each coordinate by ConvertMetresToFeet and rounding
  ''' to six places; for example (3.280839, 0, 6.561678) becomes "1, 0, 2".
  ''' </summary>
  Public Shared Function PointString(ByVal point As XYZ) As [String]
    Return Math.Round(point.X / ConvertMetresToFeet, RoundPrecision).ToString & ", " & Math.Round(point.Y / ConvertMetresToFeet, RoundPrecision).ToString & ", " & Math.Round(point.Z / ConvertMetresToFeet,
                                                                                                         RoundPrecision).ToString
  End Function

  ''' <summary>
  ''' Returns the end points of a column's analytical model through arrayPoints, replacing whatever
  ''' list the caller passed. A single-curve model gives its two end points. Otherwise each straight
  ''' active curve adds its start then its end, so a joint shared by two lines appears twice, and
  ''' arcs or other curves add nothing. With no analytical model the result is an empty list, which
  ''' CheckMinPoint then rejects.
  ''' </summary>
  Public Shared Sub PointsArray(ByRef columnm As FamilyInstance, ByRef options As Autodesk.Revit.DB.Options, ByRef arrayPoints As IList(Of XYZ))
    Dim analyticalModel As AnalyticalModel
    analyticalModel = columnm.GetAnalyticalModel()
    Dim points As New List(Of XYZ)
    ' AnalyticalModel & GeometryObjects

    If (Not (analyticalModel) Is Nothing) Then

      ' Get the analytical boundaries
      If (analyticalModel.IsSingleCurve()) Then

        Dim curve As Curve = analyticalModel.GetCurve()

        If (Not (curve) Is Nothing) Then
          points.Add(curve.GetEndPoint(0))
          points.Add(curve.GetEndPoint(1))
        End If

      Else

        Dim curves As IList(Of Curve) = analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves)

        ' Only Line curves are kept in this loop; GetPhysicalCoor is the routine that also handles
        ' arcs and other curve types.
        For Each geoObject As Curve In curves

          If TypeOf (geoObject) Is Line AndAlso (Not (geoObject) Is Nothing) Then
            points.Add(geoObject.GetEndPoint(0))
            points.Add(geoObject.GetEndPoint(1))
          End If
        Next
      End If
    End If
    arrayPoints = points
  End Sub

  ''' <summary>
  ''' Tells whether a point list can describe a member: an arc needs at least three points, two ends
  ''' and one more, and anything else needs two. A list of one point or an empty list returns False.
  ''' </summary>
  Public Shared Function CheckMinPoint(ByRef List As IList(Of XYZ), Optional bArc As Boolean = False) As Boolean

    If bArc Then
      If List.Count >= 3 Then
        Return True
      End If
    Else
      If List.Count >= 2 Then
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' True as soon as any single list in the three groups is usable: a straight list with two or
  ''' more points, an arc list with three or more, or a non-standard list with two or more. It
  ''' returns False when all three groups are empty or every list is too short, and the three groups
  ''' match the three outputs of GetPhysicalCoor.
  ''' </summary>
  Public Shared Function CheckMinPoint(ByRef lListArr As IList(Of IList(Of XYZ)), ByRef lListARc As IList(Of IList(Of XYZ)), ByRef lListNonStandard As IList(Of IList(Of XYZ))) As Boolean

    Dim i As Integer = 0
    If lListArr.Count > 0 Then
      For i = 0 To lListArr.Count - 1
        If lListArr(i).Count >= 2 Then
          Return True
        End If
      Next
    End If

    If lListARc.Count > 0 Then
      For i = 0 To lListARc.Count - 1
        If lListARc(i).Count >= 3 Then
          Return True
        End If
      Next
    End If

    If lListNonStandard.Count > 0 Then
      For i = 0 To lListNonStandard.Count - 1
        If lListNonStandard(i).Count >= 2 Then
          Return True
        End If
      Next
    End If

    Return False
  End Function

  ''' <summary>
  ''' Splits a beam's analytical curves into three groups and returns its combined start and end
  ''' offsets. Each straight curve becomes a two-point list in lListArr, each arc becomes its
  ''' tessellated points followed by its centre in lListARc, which GetArcPoint relies on, and any
  ''' other curve type in a multi-curve model is tessellated into lListNonStandard. offset1 and
  ''' offset2 end as the analytical offsets, or the caller's values when bNoOffset is set, plus the
  ''' vectors of any rigid links.
  ''' </summary>
  Public Shared Sub GetPhysicalCoor(ByRef beam As FamilyInstance, ByVal bNoOffset As Boolean, ByRef offset1 As XYZ, ByRef offset2 As XYZ, ByRef lListArr As IList(Of IList(Of XYZ)), ByRef lListARc As IList(Of IList(Of XYZ)), ByRef lListNonStandard As IList(Of IList(Of XYZ)), ByRef IsMemberExport As Boolean)

    ' The three output lists are replaced with new empty lists before anything else, so stale
    ' points from a previous element never carry over, even when this element has no analytical
    ' model.
    lListArr = New List(Of IList(Of XYZ))
    lListARc = New List(Of IList(Of XYZ))
    lListNonStandard = New List(Of IList(Of XYZ))
    Dim analyticalModel As AnalyticalModel
    analyticalModel = beam.GetAnalyticalModel()

    ' AnalyticalModel & GeometryObjects

    If (Not (analyticalModel) Is Nothing) Then
      ' With bNoOffset True the offsets stay as the caller passed them, so they must already hold
      ' XYZ values for the additions at the end of this routine.
      If Not bNoOffset Then
        offset1 = analyticalModel.GetOffset(AnalyticalElementSelector.StartOrBottom)
        offset2 = analyticalModel.GetOffset(AnalyticalElementSelector.EndOrTop)
      End If
      ' Get the analytical boundaries
      Dim points As New List(Of XYZ)
      If (analyticalModel.IsSingleCurve()) Then

        Dim curve As Curve = analyticalModel.GetCurve()

        If (Not (curve) Is Nothing) Then

          If TypeOf (curve) Is Line Then
            Dim tempPoint As New List(Of XYZ)

            Dim line As Line = TryCast(curve, Line)


            If (Not (line) Is Nothing) Then
              tempPoint.Add(curve.GetEndPoint(0))
              tempPoint.Add(curve.GetEndPoint(1))
              lListArr.Add(tempPoint)
            End If
          End If
          If TypeOf (curve) Is Arc Then
            Dim arc As Arc = TryCast(curve, Arc)


            If (Not (arc) Is Nothing) Then
              Dim tempPoint As IList(Of XYZ)
              ' The centre follows the tessellated points as the last entry, so any consumer must
              ' treat the final item as the centre and not as a point on the arc.
              tempPoint = arc.Tessellate
              tempPoint.Add(arc.Center)
              lListARc.Add(tempPoint)
            End If
          End If

        End If

      Else
        Dim curves As IList(Of Curve) = analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves)

        For Each geoObject As Curve In curves

          If TypeOf (geoObject) Is Line Then
            Dim tempPoint As New List(Of XYZ)

            Dim line As Line = TryCast(geoObject, Line)


            If (Not (line) Is Nothing) Then
              tempPoint.Add(geoObject.GetEndPoint(0))
              tempPoint.Add(geoObject.GetEndPoint(1))
              lListArr.Add(tempPoint)
            End If
          ElseIf TypeOf (geoObject) Is Arc Then
            Dim arc As Arc = TryCast(geoObject, Arc)


            If (Not (arc) Is Nothing) Then
              Dim tempPoint As IList(Of XYZ)
              tempPoint = arc.Tessellate
              tempPoint.Add(arc.Center)
              lListARc.Add(tempPoint)
            End If

          Else
            ' Curves that are neither lines nor arcs, such as splines or ellipses, are reduced to
            ' their tessellated points with no centre added.
            Dim tp As IList(Of XYZ)
            tp = geoObject.Tessellate
            lListNonStandard.Add(tp)
          End If

        Next

      End If

    End If

    Dim dRigidLinkStart_X As Double = 0.0
    Dim dRigidLinkStart_Y As Double = 0.0
    Dim dRigidLinkStart_Z As Double = 0.0
    Dim dRigidLinkEnd_X As Double = 0.0
    Dim dRigidLinkEnd_Y As Double = 0.0
    Dim dRigidLinkEnd_Z As Double = 0.0

    ' Rigid links are read only when the model can have them. Each link contributes its end point
    ' minus its start point, and a missing link contributes zero, so the sums below then leave the
    ' offsets unchanged.
    If (Not (analyticalModel) Is Nothing) AndAlso analyticalModel.CanHaveRigidLinks() Then
      Dim rigidLink0 As Curve = Nothing
      Dim rigidLink1 As Curve = Nothing

      Try

        Dim ailMdlCrv As Curve = analyticalModel.GetCurve

        ' An exception from GetCurve or GetRigidLink is swallowed; any link read before it is kept
        ' and the rest count as absent.
        Dim selector As New AnalyticalModelSelector(ailMdlCrv)

        ' rigidLink1 holds the link at the start point and rigidLink0 the one at the end point,
        ' which is why the start offset below is built from rigidLink1.
        selector.CurveSelector = AnalyticalCurveSelector.StartPoint
        rigidLink1 = analyticalModel.GetRigidLink(selector)

        selector.CurveSelector = AnalyticalCurveSelector.EndPoint
        rigidLink0 = analyticalModel.GetRigidLink(selector)

      Catch ex As Exception

      End Try

      If (Not (rigidLink1) Is Nothing) Then
        dRigidLinkStart_X = (rigidLink1.GetEndPoint(1).X - rigidLink1.GetEndPoint(0).X)
        dRigidLinkStart_Y = (rigidLink1.GetEndPoint(1).Y - rigidLink1.GetEndPoint(0).Y)
        dRigidLinkStart_Z = (rigidLink1.GetEndPoint(1).Z - rigidLink1.GetEndPoint(0).Z)
      End If

      If (Not (rigidLink0) Is Nothing) Then
        dRigidLinkEnd_X = (rigidLink0.GetEndPoint(1).X - rigidLink0.GetEndPoint(0).X)
        dRigidLinkEnd_Y = (rigidLink0.GetEndPoint(1).Y - rigidLink0.GetEndPoint(0).Y)
        dRigidLinkEnd_Z = (rigidLink0.GetEndPoint(1).Z - rigidLink0.GetEndPoint(0).Z)
      End If
    End If
    Dim rStartOffset As New XYZ(dRigidLinkStart_X, dRigidLinkStart_Y, dRigidLinkStart_Z)
    Dim rEndOffset As New XYZ(dRigidLinkEnd_X, dRigidLinkEnd_Y, dRigidLinkEnd_Z)
    ' Example: an analytical start offset of (0, 0, -0.5) plus a start rigid link running from (0,
    ' 0, 0) to (0.3, 0, 0) gives offset1 = (0.3, 0, -0.5).
    offset1 = offset1 + rStartOffset
    offset2 = offset2 + rEndOffset

  End Sub

  ''' <summary>
  ''' This is to find min no of point so that it doesnt second family
  ''' </summary>
  ''' <param name="arcList"> Arc tessalated point list</param>
  ''' <returns></returns>
  Public Shared Function GetArcPoint(ByVal arcList As IList(Of XYZ)) As IList(Of XYZ)
    Dim minListPoint As New List(Of XYZ)
    Dim minNumPoint As Integer
    minListPoint.Add(arcList(0))
    ' arcList is expected to end with the centre appended by GetPhysicalCoor; minNumPoint is the
    ' index of that centre, so arcList(minNumPoint - 1) is the last point on the arc and the
    ' centre is never returned. A list of a single entry makes iMiddle 0, and the read at index -1
    ' throws.
    minNumPoint = arcList.Count - 1
    Dim iMiddle As Integer = 0
    ' With four entries, three tessellated points and the centre, minNumPoint is 3 and odd, so
    ' iMiddle is 1 + 1 = 2 and indexes 0, 1 and 2 are returned.
    If minNumPoint Mod 2 = 0 Then
      iMiddle = CInt(minNumPoint / 2)
    Else
      iMiddle = CInt((minNumPoint - 1) / 2) + 1
    End If
    ' With 5 tessellation points plus the centre (Count 6), minNumPoint is 5 and iMiddle is 3,
    ' so indexes 0, 2 and 4 are returned: the start, a middle point and the end.
    minListPoint.Add(arcList(iMiddle - 1))
    minListPoint.Add(arcList(minNumPoint - 1))
    Return minListPoint
  End Function

  ''' <summary>
  ''' Returns the straight end points of a beam's analytical model, or Nothing when it has none. A
  ''' single curve returns its two end points with both offsets zeroed and bIsCurve cleared. A
  ''' multi-curve model returns the end points of each line, sets bIsCurve when any curve is not a
  ''' line and reads both offsets from the model. bIsCurve is only ever set to True on the
  ''' multi-curve path, so the caller must initialise it to False.
  ''' </summary>
  Public Shared Function GetBeamCoor(ByRef beam As FamilyInstance, ByRef offset1 As XYZ, ByRef offset2 As XYZ, ByRef bIsCurve As Boolean) As IList(Of XYZ)
    Dim analyticalModel As AnalyticalModel
    analyticalModel = beam.GetAnalyticalModel()

    ' AnalyticalModel Or GeometryObjects

    If (analyticalModel Is Nothing) Then
      Return Nothing
    End If

    ' Get the analytical boundaries
    Dim curves As IList(Of Curve)
    Dim points As New List(Of XYZ)
    Dim tempPoint As New List(Of XYZ)
    If (analyticalModel.IsSingleCurve()) Then

      Dim curve As Curve = analyticalModel.GetCurve()

      If (Not (curve) Is Nothing) Then
        points.Add(curve.GetEndPoint(0))
        points.Add(curve.GetEndPoint(1))

        ' On the single-curve path the analytical offsets are not read, so such a beam reports
        ' zero offsets. If GetCurve returns Nothing, an empty list comes back and the offsets and
        ' bIsCurve keep the caller's values.
        offset1 = New XYZ(0.0, 0.0, 0.0)
        offset2 = New XYZ(0.0, 0.0, 0.0)
        bIsCurve = False
      End If

      Return points
    Else

      curves = analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves)

    End If

    ' Non-line curves add no points, so a model made only of arcs returns an empty list with
    ' bIsCurve True.
    For Each geoObject As Curve In curves

      If (geoObject Is Nothing) Then
        Continue For
      End If

      If TypeOf (geoObject) Is Line Then
        points.Add(geoObject.GetEndPoint(0))
        points.Add(geoObject.GetEndPoint(1))
      Else
        bIsCurve = True
      End If

    Next

    ' The offsets are read only here, after the loop, so they are the same whether or not any
    ' curve was a line.
    offset1 = analyticalModel.GetOffset(AnalyticalElementSelector.StartOrBottom)
    offset2 = analyticalModel.GetOffset(AnalyticalElementSelector.EndOrTop)

    Return points
  End Function

  ''' <summary>
  ''' True when the straight-line distance between the points is strictly less than precision. With
  ''' precision 0.001, the points (0, 0, 0) and (0.0006, 0.0008, 0) are exactly 0.001 apart and so
  ''' compare as different.
  ''' </summary>
  Public Shared Function CompareXYZ(ByVal s As XYZ, ByVal t As XYZ, ByVal precision As Double) As Boolean
    Dim diff As XYZ = s.Subtract(t)
    If (diff.GetLength() < precision) Then
      Return True
    End If
    Return False
  End Function


  ''' <summary>
  ''' Returns a comparer that reports two elevations as equal when Utils.IsApproxEqual accepts them
  ''' within tol and otherwise orders them ascending. Closeness is not transitive: a can match b and
  ''' b match c while a is still less than c, so a sorted collection using it may group nearby keys
  ''' differently depending on the order they arrive.
  ''' </summary>
  Public Shared Function ElevationComparer() As IComparer(Of Double)
    Return New ElevationComparerHelper()
  End Function

  Private Class ElevationComparerHelper
    Implements IComparer(Of Double)


    Private Const tol As Double = 0.0032808399

    ''' <summary>
    ''' The tolerance test comes before any ordering, so a sorted collection using this comparer
    ''' treats elevations within tol as one key.
    ''' </summary>
    Public Function Compare(ByVal x As Double, ByVal y As Double) As Integer Implements IComparer(Of Double).Compare
      If Utils.IsApproxEqual(x, y, tol) Then
        Return 0
      End If

      If x < y Then
        Return -1
      End If

      Return 1
    End Function
  End Class



  ''' <summary>
  ''' Finds a loaded family type by type name and category: for ASColumn the category name must
  ''' contain "Columns", and for ASFraming it must contain "Framing". The first match in collector
  ''' order is returned through symbol, and any other usage never matches. Only the type name and
  ''' category are compared, so when two families hold a type of the same name the first one met
  ''' wins.
  ''' </summary>
  Public Shared Function SymbolExist(ByRef name As String, ByRef familyName As String, ByRef revit As UIApplication, ByRef symbol As FamilySymbol, ByVal usage As GsaComUtil.SectionUsage) As Boolean
    Dim ffec As FilteredElementCollector = New FilteredElementCollector(revit.ActiveUIDocument.Document)
    ffec.OfClass(GetType(FamilySymbol))

    Dim iter As System.Collections.IEnumerator = ffec.GetEnumerator()

    While iter.MoveNext

      If TypeOf (iter.Current) Is FamilySymbol Then

        Dim sym As FamilySymbol = CType(iter.Current, FamilySymbol)

        If sym.Name.Equals(name) Then
          If (usage.Equals(GsaComUtil.SectionUsage.ASColumn) AndAlso sym.Category.Name.Contains("Columns")) Then
            symbol = sym
            Return True
          End If

          If (usage.Equals(GsaComUtil.SectionUsage.ASFraming) AndAlso sym.Category.Name.Contains("Framing")) Then
            symbol = sym
            Return True
          End If
        End If
      End If
    End While
    Return False
  End Function
  ''' <summary>
  ''' Finds a family type by its UniqueId and, on success, rewrites name as "Family&gt;Type", the
  ''' same composite form that LoadFamilySymbol and LoadFamily return. name is left untouched when
  ''' no type matches.
  ''' </summary>
  Public Shared Function SymbolExist(ByRef UID As String, ByRef name As String, ByRef revit As UIApplication) As Boolean
    Dim ffec As FilteredElementCollector = New FilteredElementCollector(revit.ActiveUIDocument.Document)
    ffec.OfClass(GetType(FamilySymbol))

    Dim iter As System.Collections.IEnumerator = ffec.GetEnumerator()

    While iter.MoveNext

      If TypeOf (iter.Current) Is FamilySymbol Then

        Dim sym As FamilySymbol = CType(iter.Current, FamilySymbol)

        If sym.UniqueId.Equals(UID) Then
          name = sym.Family.Name & ">" & sym.Name
          Return True
        End If
      End If
    End While
    Return False
  End Function

  ''' <summary>
  ''' Makes a family type available and reports its composite name and UniqueId. The .rfa path is
  ''' the folder FindFile locates plus fileName. With no file on disk it can only reuse a type
  ''' already in the document. With the file present, override reloads the type from the file
  ''' through FamilyOption; otherwise an existing type is reused and the file is loaded only when
  ''' none exists. name and uid are rewritten only when loading succeeded and a symbol is known, and
  ''' exceptions are swallowed, returning loaded as it stood.
  ''' </summary>
  Public Shared Function LoadFamilySymbol(ByRef revit As UIApplication, ByRef name As String, ByRef fileName As String, ByRef familyName As String, ByRef uid As String, ByVal usage As GsaComUtil.SectionUsage, ByRef override As Boolean) As Boolean
    Dim loaded As Boolean = False
    Dim oDoc As Document = revit.ActiveUIDocument.Document
    Dim sym As FamilySymbol = Nothing
    Dim strPath As String
    ' When FindFile returns Nothing, the & operator treats it as an empty string, so strPath
    ' becomes the bare fileName and File.Exists resolves it against the current directory.
    strPath = FindFile(revit, fileName)
    strPath = strPath & fileName
    ' Missing file: fall back to a type already in the document. When that succeeds, control still
    ' reaches the block below, which skips loading but updates name and uid.
    If System.IO.File.Exists(strPath).Equals(False) Then
      loaded = SymbolExist(name, familyName, revit, sym, usage)
      If loaded.Equals(False) Then
        Return False
      End If
    End If
    Try
      If System.IO.File.Exists(strPath) Then
        If override Then
          loaded = oDoc.LoadFamilySymbol(strPath, name, New FamilyOption, sym)
        Else
          loaded = SymbolExist(name, familyName, revit, sym, usage)
          If loaded.Equals(False) Then
            loaded = oDoc.LoadFamilySymbol(strPath, name, sym)
          End If
        End If
      End If
      ' Not applies to the whole sym Is Nothing test, so name and uid change only when loading
      ' reported success and a FamilySymbol came back with it.
      If (loaded And Not sym Is Nothing) Then
        name = sym.Family.Name + ">" + sym.Name
        uid = sym.UniqueId
      End If
    Catch ex As Exception
    End Try
    Return loaded
  End Function

  ''' <summary>
  ''' Loads or reuses a family from an .rfa found by FindFile, then selects or creates a type named
  ''' symbolName and writes numeric dimensions into it. A family already in the document whose name
  ''' equals filename up to its first dot is reused rather than reloaded. On success symbolName
  ''' becomes "Family&gt;Type", uid becomes the type's UniqueId and the result is True unless a
  ''' dimension failed to convert or set. It returns False when the file cannot be found, the load
  ''' fails or throws, or the family has no types.
  ''' </summary>
  Public Shared Function LoadFamily(ByRef revit As UIApplication, ByRef filename As String, ByRef symbolName As String, ByRef dimensions As SortedList, ByRef uid As String) As Boolean
    Dim found As Boolean = False
    Dim family As Autodesk.Revit.DB.Family = Nothing
    'FindFile will recursively search through the RFA search directory you specify, and find your family's file location
    Dim path As String = FindFile(revit, filename)

    If path Is Nothing Then Return False

    path = path & filename

    If System.IO.File.Exists(path).Equals(False) Then Return False

    Dim ffec As FilteredElementCollector = New FilteredElementCollector(revit.ActiveUIDocument.Document)
    ffec.OfClass(GetType(Autodesk.Revit.DB.Family))

    Dim iter As System.Collections.IEnumerator = ffec.GetEnumerator()

    iter.Reset()
    While iter.MoveNext
      Dim oFamily As Autodesk.Revit.DB.Family
      oFamily = CType(iter.Current, Autodesk.Revit.DB.Family)
      If (oFamily Is Nothing) Then
        Continue While
      End If
      ' The family name is the text before the first dot, so "Beam.Steel.rfa" gives "Beam".
      ' filename must contain a dot, since IndexOf returning -1 makes Substring throw and nothing
      ' here catches it.
      Dim familyNameToSearch As String = filename.Substring(0, filename.IndexOf("."))
      If [String].Equals(familyNameToSearch, oFamily.Name) Then
        family = oFamily
        Exit While
      End If
    End While
    If family Is Nothing Then
      Try
        If Not revit.ActiveUIDocument.Document.LoadFamily(path, family) Then
          Return found
        End If
      Catch ex As Exception
        found = False
        Return found
      End Try
    End If

    Dim bSameNameFound As Boolean = False
    Dim FamilySymbolId As ElementId = Nothing
    Dim sym As Autodesk.Revit.DB.FamilySymbol = Nothing
    Dim Fammysymbol As Autodesk.Revit.DB.FamilySymbol = Nothing
    ' If no type is named symbolName, sym is left on the last type visited, and that type becomes
    ' the template duplicated below.
    For Each FamilySymbolId In family.GetFamilySymbolIds
      If FamilySymbolId Is Nothing Then
        Continue For
      End If
      sym = DirectCast(revit.ActiveUIDocument.Document.GetElement(FamilySymbolId), Autodesk.Revit.DB.FamilySymbol)
      If sym Is Nothing Then
        Continue For
      ElseIf sym IsNot Nothing Then
        If [String].Equals(sym.Name, symbolName) Then
          bSameNameFound = True
          Exit For
        End If
      End If
    Next
    If sym Is Nothing Then
      Return found
    End If

    If bSameNameFound Then
      Fammysymbol = sym
    Else
      ' Duplicate creates a new type copying every value of the template; the dimensions loop
      ' below then overwrites only the listed parameters, and the others keep the template's
      ' values.
      Fammysymbol = CType(sym.Duplicate(symbolName), FamilySymbol)
    End If
    Dim familyname1 As String = Fammysymbol.Family.Name
    Dim CategoryName As String = Fammysymbol.Category.Name
    Dim Name As String = Fammysymbol.Name
    symbolName = familyname1 + ">" + Name
    uid = Fammysymbol.UniqueId
    found = True
    ' Each key of dimensions is a type parameter name looked up with ParameterFromName, and names
    ' not present on the type are skipped silently. A value that CDbl cannot convert, or a Set
    ' that throws, sets found False, but the loop goes on with the remaining entries. Values are
    ' stored as given, in Revit's internal units, with no unit conversion here.
    For Each item As DictionaryEntry In dimensions
      Dim parameterName As String = CStr(item.Key)
      Dim parameter As Parameter = ParameterFromName(parameterName, Fammysymbol.Parameters.ForwardIterator())
      If parameter Is Nothing Then
        Continue For
      End If
      Try
        Dim doubleValue As Double = CDbl(item.Value)
        parameter.[Set](doubleValue)
      Catch ex As Exception
        found = False
      End Try
    Next
    Return found
  End Function



  ''' <summary>
  ''' Searches each library path configured in Revit, in the dictionary's order, skipping folders
  ''' that do not exist, and returns the first result from Utils.SearchFile with a backslash
  ''' handling step. Callers append the file name to the returned text, so it is used as a folder
  ''' prefix. No hit anywhere, or any exception, gives Nothing, which LoadFamily checks and
  ''' LoadFamilySymbol absorbs through string concatenation.
  ''' </summary>
  Public Shared Function FindFile(rvtApp As Autodesk.Revit.UI.UIApplication, fileName As String) As String
    Dim paths As IDictionary(Of String, String) = rvtApp.Application.GetLibraryPaths()
    Try

      For Each path As KeyValuePair(Of String, String) In paths
        Dim pathValue As String = path.Value
        If Not System.IO.Directory.Exists(pathValue) Then
          Continue For
        End If
        Dim found As String
        found = Utils.SearchFile(pathValue, fileName)
        If Not found Is Nothing Then
          Dim lastChar As Char = found.Last()
          If Not lastChar.Equals("\") Then
            found = found + "\"
          End If
          Return found
        End If
      Next
    Catch ex As Exception

    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Picks a level for an elevation from map, whose keys are elevations in ascending order and
  ''' whose values are level UniqueIds passed to GetElement. An exact key wins, an elevation below
  ''' every key gets the lowest level and one above every key gets the highest. Otherwise the level
  ''' chosen is the one with the greatest elevation below the value, not the numerically closest.
  ''' map must hold at least one entry, because Keys.Item(0) is read without a check.
  ''' </summary>
  Public Shared Function GetNearestLevel(ByVal elevation As Double, ByRef revitObj As Document, ByRef map As SortedList(Of Double, String)) As Level
    Dim bFound As Boolean

    If map.ContainsKey(elevation) Then
      Dim IdString As String
      IdString = map.Item(elevation)
      Return CType(revitObj.GetElement(IdString), Level)
    End If

    If map.Keys.Item(0) > elevation Then
      Dim IdString As String
      IdString = map.Values.Item(0)
      Return CType(revitObj.GetElement(IdString), Level)
    End If

    Dim Number As Integer
    Number = map.Count

    If map.Keys.Item(Number - 1) < elevation Then
      Dim IdString As String
      IdString = map.Values.Item(Number - 1)
      Return CType(revitObj.GetElement(IdString), Level)
    End If

    Dim iKey As Integer
    iKey = 0
    bFound = False
    ' Example with keys 0, 3.5 and 7 and elevation 6.9: the first key above it is 7 at index 2, so
    ' iKey becomes 1 and the 3.5 level is returned even though 7 is nearer.
    For i As Integer = 0 To Number - 1
      iKey = i
      Dim dele As Double
      dele = map.Keys.Item(i)
      If dele > elevation Then
        bFound = True
        Exit For
      End If
    Next
    iKey = iKey - 1

    Dim IdString1 As String
    IdString1 = map.Values.Item(iKey)
    Return CType(revitObj.GetElement(IdString1), Level)
  End Function

  ''' <summary>
  ''' Returns the UniqueId of an instance's structural material, or an empty string when none can be
  ''' found. Nothing is tried unless the structural material parameter exists and stores an element
  ''' id. The element at StructuralMaterialId is preferred; failing that, a parameter in the
  ''' materials group of material type is used, falling back to the category's material when it
  ''' holds no id. A non-material element behind the parameter's id gives an empty string.
  ''' </summary>
  Public Shared Function MaterialId(ByRef familyComponent As FamilyInstance, ByRef revit As UIApplication) As String
    Dim materialUid As String
    materialUid = ""

    Dim oMaterial As Material = Nothing
    Dim paramMaterial As Parameter
    paramMaterial = familyComponent.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM)
    If Not (paramMaterial Is Nothing) Then
      If (paramMaterial.StorageType = StorageType.ElementId) Then

        Dim material0 As Material = TryCast(revit.ActiveUIDocument.Document.GetElement(familyComponent.StructuralMaterialId), Material)

        If (TypeOf (material0) Is Material) Then
          Return material0.UniqueId
        Else
          If (paramMaterial.Definition.ParameterGroup = BuiltInParameterGroup.PG_MATERIALS) Then
            If ((paramMaterial.Definition.ParameterType = ParameterType.Material)) Then

              ' An invalid id here means no material is assigned through the parameter, so the
              ' category's material, when it has one, supplies the id.
              If ElementId.InvalidElementId = paramMaterial.AsElementId Then
                If Not (familyComponent.Category Is Nothing) Then
                  oMaterial = familyComponent.Category.Material
                  If oMaterial IsNot Nothing Then materialUid = oMaterial.UniqueId
                End If
              Else
                Dim oGenericMaterial As Autodesk.Revit.DB.Element = revit.ActiveUIDocument.Document.GetElement(paramMaterial.AsElementId)
                If Not (TypeOf (oGenericMaterial) Is Material) Then
                  Return ""
                End If
                oMaterial = CType(oGenericMaterial, Material)
                materialUid = oMaterial.UniqueId

              End If
            End If
          End If

        End If
      End If
    End If
    Return materialUid
  End Function
  ''' <summary>
  ''' A segment counts as vertical when Utils.IsApproxEqual accepts both its X values and its Y
  ''' values with tolerance 0.01, whatever the Z difference, so (0, 0, 0) to (0.001, 0, 3) is
  ''' vertical and (0, 0, 0) to (1, 0, 3) is not. Coincident points also count as vertical.
  ''' CreateFamilyInstance_Column uses this test to choose point placement.
  ''' </summary>
  Public Shared Function IsVertical(ByVal startpoint As XYZ, ByVal endpoint As XYZ) As Boolean
    Dim bYValue As Boolean, bXValue As Boolean
    bYValue = Utils.IsApproxEqual(startpoint.Y, endpoint.Y, 0.01)
    bXValue = Utils.IsApproxEqual(startpoint.X, endpoint.X, 0.01)
    If bYValue Then
      If bXValue Then
        Return True
      End If
    End If
    Return False
  End Function
  ''' <summary>
  ''' Compares the absolute direction cosines of the segment from startpoint to endpoint with
  ''' 0.0001. For coincident points each cosine is 0 divided by 0, which is NaN, and every
  ''' comparison with NaN is False, so the result is then False.
  ''' </summary>
  Public Shared Function IsIncline(ByVal startpoint As XYZ, ByVal endpoint As XYZ, ByVal tol As Double) As Boolean
    Dim vector As New XYZ(endpoint.X - startpoint.X, endpoint.Y - startpoint.Y, endpoint.Z - startpoint.Z)
    Dim x_theta, y_theta, z_theta As Double
    ' Each cosine is the axis difference divided by the segment length: for (0, 0, 0) to (3, 0, 4)
    ' the length is 5 and the three values are 0.6, 0 and 0.8.
    x_theta = Math.Abs(vector.X / Math.Sqrt(vector.X ^ 2 + vector.Y ^ 2 + vector.Z ^ 2))
    y_theta = Math.Abs(vector.Y / Math.Sqrt(vector.X ^ 2 + vector.Y ^ 2 + vector.Z ^ 2))
    z_theta = Math.Abs(vector.Z / Math.Sqrt(vector.X ^ 2 + vector.Y ^ 2 + vector.Z ^ 2))
    If (x_theta > 0.0001 OrElse y_theta > 0.0001 OrElse z_theta > 0.0001) Then
      Return True
    End If
    Return False

  End Function
  ''' <summary>
  ''' Same test as the two-argument IsVertical with the caller's tolerance in place of 0.01; with
  ''' tol 0.1, the segment (0, 0, 0) to (0.05, 0.05, 2) counts as vertical.
  ''' </summary>
  Public Shared Function IsVertical(ByVal startpoint As XYZ, ByVal endpoint As XYZ, ByVal tol As Double) As Boolean
    Dim bYValue As Boolean, bXValue As Boolean
    bYValue = Utils.IsApproxEqual(startpoint.Y, endpoint.Y, tol)
    bXValue = Utils.IsApproxEqual(startpoint.X, endpoint.X, tol)
    If bYValue And bXValue Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Returns the plan length. Sets
  ''' angle to the plan direction in radians, measured counterclockwise from +X. Example: (0,0) to
  ''' (-3,4) gives length 5 and angle π - asin(0.8) ≈ 2.214. Coincident points make length 0 and
  ''' the angle NaN.
  ''' </summary>
  Public Shared Function VectorRTheta(ByVal startpoint As XYZ, ByVal endpoint As XYZ, ByRef angle As Double) As Double
    Dim length As Double
    Dim Vector As New UV(endpoint.X - startpoint.X, endpoint.Y - startpoint.Y)
    length = Math.Sqrt(Vector.U ^ 2 + Vector.V ^ 2)
    Try
      angle = Math.Asin(Math.Abs(Vector.V) / length)
    Catch ex As Exception
      angle = 0
    End Try

    ' The quadrant test unfolds the acute angle from Asin into the range 0 to 2π: (3, -4) has
    ' asin(0.8) ≈ 0.927 and lands in the fourth quadrant as 2π - 0.927 ≈ 5.356, while (0, -2)
    ' takes the third branch because U is 0 and gives π + π/2.
    If Vector.U >= 0 And Vector.V >= 0 Then
      'angle is in the first quadrant
      angle = angle
    ElseIf Vector.U < 0 And Vector.V >= 0 Then
      'angle is in the second quadrant
      angle = Math.PI - angle
    ElseIf Vector.U <= 0 And Vector.V < 0 Then
      'angle is in the third quadrant
      angle = Math.PI + angle
    Else
      'angle is in the fourth quadrant
      angle = 2 * (Math.PI) - angle
    End If

    Return (length)

  End Function
  ''' <summary>
  ''' Creates a straight grid from a start point, a length and an angle in radians measured
  ''' counterclockwise from +X, the same form VectorRTheta returns. Both end points are scaled by
  ''' gsaObj.m_cfLength and placed at Z = 0, so X = 1, Y = 2, len = 5 and theta = π/2 with a factor
  ''' of 1 give a grid from (1, 2, 0) to (1, 7, 0). NewGrid changes the document, so the caller must
  ''' have a transaction open, and any failure returns Nothing.
  ''' </summary>
  Public Shared Function CreateGridLine_Line(ByRef X As Double, ByRef Y As Double, ByRef len As Double, ByRef theta As Double, ByRef revitObj As UIApplication, ByRef gsaObj As GsaComUtil) As Grid
    Dim X_end As Double = X + len * Math.Cos(theta)
    Dim Y_end As Double = Y + len * Math.Sin(theta)
    Dim beginPoint As New XYZ(X, Y, 0.0)
    Dim endPoint As New XYZ(X_end, Y_end, 0.0)
    ' Scaling after the end point is computed keeps len and theta in the caller's units; only the
    ' final coordinates are converted.
    beginPoint = beginPoint * gsaObj.m_cfLength
    endPoint = endPoint * gsaObj.m_cfLength
    Try

      Dim line As Line = Line.CreateBound(beginPoint, endPoint)
      Dim grid As Grid = revitObj.ActiveUIDocument.Document.Create.NewGrid(line)

      Return grid
    Catch ex As Exception
      Return Nothing 'If the points are coincident
    End Try
  End Function
  ''' <summary>
  ''' Creates an arc grid from a centre, a radius and start and end angles in radians. The third
  ''' point Arc.Create needs is taken at the mean angle: centre (0, 0), radius 2, theta1 = 0 and
  ''' theta2 = π give (2, 0), (-2, 0) and the midpoint (0, 2), the upper half circle. Swapping the
  ''' angles swaps the ends but keeps that midpoint and so the same half circle. Points are scaled
  ''' by gsaObj.m_cfLength at Z = 0, and equal angles, or any other failure, return Nothing.
  ''' </summary>
  Public Shared Function CreateGridLine_Arc(ByRef X_center As Double, ByRef Y_center As Double, ByRef theta1 As Double, ByRef theta2 As Double, ByRef radius As Double, ByRef revitObj As UIApplication, ByRef gsaObj As GsaComUtil) As Grid
    Dim X As Double = X_center + radius * Math.Cos(theta1)
    Dim Y As Double = Y_center + radius * Math.Sin(theta1)
    Dim X_end As Double = X_center + radius * Math.Cos(theta2)
    Dim Y_end As Double = Y_center + radius * Math.Sin(theta2)
    Dim beginPoint As New XYZ(X, Y, 0.0)
    beginPoint = beginPoint * gsaObj.m_cfLength
    Dim endPoint As New XYZ(X_end, Y_end, 0.0)
    endPoint = endPoint * gsaObj.m_cfLength
    Dim theta_Mid As Double = (theta2 + theta1) / 2
    Dim X_Mid As Double = X_center + radius * Math.Cos(theta_Mid)
    Dim Y_Mid As Double = Y_center + radius * Math.Sin(theta_Mid)
    Dim middlePoint As New XYZ(X_Mid, Y_Mid, 0.0)
    middlePoint = middlePoint * gsaObj.m_cfLength
    Try
      Dim arc As Arc = Arc.Create(beginPoint, endPoint, middlePoint)
      Dim grid As Grid = revitObj.ActiveUIDocument.Document.Create.NewGrid(arc)
      Return grid
    Catch ex As Exception
      Return Nothing 'If the points are coincident
    End Try
  End Function

  ''' <summary>
  ''' Compares the category of the given built-in enum in the active document with element_category
  ''' by ElementId value; element_category must not be Nothing, since its Id is read directly.
  ''' </summary>
  Public Shared Function AreCategorySame(ByVal catenum As BuiltInCategory, ByRef revitObj As UIApplication, ByRef element_category As Category) As Boolean
    Dim cat As Category = revitObj.ActiveUIDocument.Document.Settings.Categories.Item(catenum)
    If Object.Equals(element_category.Id, cat.Id) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Turns a point-placed column about a vertical axis so that its rotation becomes dBeta degrees.
  ''' The difference between the target and the current Location rotation is applied about a line
  ''' from the column's point to a point 10 units above it; for dBeta 90 (about 1.571 radians) and a
  ''' current rotation of 0.5, the turn is about 1.071. A difference within 0.001 radians, or a
  ''' column not placed at a point, returns False with no change; otherwise the result is what
  ''' Rotate reports.
  ''' </summary>
  Public Shared Function UpdateVerticalColumnOrientation(ByRef familyComponent As FamilyInstance, ByRef dBeta As Double, ByRef Rvtapp As Autodesk.Revit.UI.UIApplication) As Boolean
    Dim dBetaP As Double
    dBetaP = dBeta * Math.PI / 180
    Dim oLocation As LocationPoint
    oLocation = TryCast(familyComponent.Location, LocationPoint)
    Dim bResult As Boolean = False
    If Not (oLocation Is Nothing) Then
      Dim dRotation As Double
      dRotation = oLocation.Rotation
      dBetaP = dBetaP - dRotation
      Dim oPoint As XYZ
      oPoint = oLocation.Point
      Dim p2 As New XYZ(oPoint.X, oPoint.Y, oPoint.Z + 10)
      Dim line As Line

      line = Line.CreateBound(oPoint, p2)
      If Math.Abs(dBetaP) > 0.001 Then
        bResult = oLocation.Rotate(line, dBetaP)
      End If
      Return bResult
    End If
    Return False
  End Function
  ''' <summary>
  ''' Writes an angle parameter in radians from dBeta given in degrees, so 30 becomes about 0.5236,
  ''' but only when it differs from the stored value and the parameter is writable. It returns True
  ''' only when a value was written, so an unchanged angle, a read-only parameter or an exception
  ''' all give False.
  ''' </summary>
  Public Shared Function UpdateOrientation(ByRef oParam As Parameter, ByRef dBeta As Double) As Boolean
    Try
      Dim dBetaP As Double
      'convert it to radian
      dBetaP = dBeta * Math.PI / 180

      Dim doriginalBeta As Double
      doriginalBeta = oParam.AsDouble
      ' Both values are in radians here, so the 0.01 tolerance is about 0.57 degrees and smaller
      ' corrections are skipped.
      If (Utils.IsApproxEqual(dBetaP, doriginalBeta, 0.01).Equals(False)) Then
        If (oParam.IsReadOnly.Equals(False)) Then
          oParam.[Set](dBetaP)
          Return True
        Else
          Return False
        End If
      End If

    Catch ex As Exception

    End Try
    Return False
  End Function

  ''' <summary>
  ''' Applies an orientation in degrees to an existing instance. Beams, braces and slanted columns
  ''' store it in the bend direction angle through UpdateOrientation, while a vertical column is
  ''' rotated in plan after 90 degrees are added. Other structural types and any exception return
  ''' False.
  ''' </summary>
  Public Shared Function UpdateImpotrOrientation(ByRef Rvtapp As Autodesk.Revit.UI.UIApplication, ByRef Instance As FamilyInstance, ByRef dBeta As Double) As Boolean
    Try
      If Not Instance Is Nothing Then

        Dim oPara As Parameter
        oPara = Instance.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
        'Changes for setting appropriate orientation angle for the beam
        If (StructuralType.Beam = Instance.StructuralType Or StructuralType.Brace = Instance.StructuralType) Then

          Return UpdateOrientation(oPara, dBeta)
        ElseIf (StructuralType.Column = Instance.StructuralType) Then
          'If Column is vertical Then we need to revolve the column by 90
          If Instance.IsSlantedColumn Then
            Return UpdateOrientation(oPara, dBeta)
          Else
            ' dBeta is ByRef, so the caller's variable keeps the added 90 after the call.
            ' OrientationAngle subtracts the same 90, so writing 0 and reading back gives 0: the
            ' column is turned to π/2 and read as 90 - 90.
            dBeta = dBeta + 90
            Return UpdateVerticalColumnOrientation(Instance, dBeta, Rvtapp)
          End If
        End If
      End If
    Catch ex As Exception

    End Try
    Return False
  End Function
  ''' <summary>
  ''' True for any instance placed at a single point, whatever its category, and False for
  ''' curve-placed instances such as beams or slanted columns.
  ''' </summary>
  Public Shared Function VerticalColumn(ByRef Instance As FamilyInstance) As Boolean
    Dim y As Location
    y = Instance.Location
    Dim vPLoc As LocationPoint = Nothing
    If TypeOf (y) Is LocationPoint Then
      Return True
    End If
    Return False
  End Function


  ''' <summary>
  ''' Reads an instance's orientation back in degrees, mirroring UpdateImpotrOrientation: beams,
  ''' braces and slanted columns convert the bend direction angle from radians, and a vertical
  ''' column converts its Location rotation and subtracts 90. Other types, a missing parameter or an
  ''' exception give 0.
  ''' </summary>
  Public Shared Function OrientationAngle(ByRef Instance As FamilyInstance) As Double
    Dim dBeta As Double = 0.0
    Try
      If Not Instance Is Nothing Then
        Dim oPara As Parameter
        oPara = Instance.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
        If (StructuralType.Beam = Instance.StructuralType Or StructuralType.Brace = Instance.StructuralType) Then
          If Not (oPara Is Nothing) Then
            dBeta = oPara.AsDouble * 180 / Math.PI
          End If
        ElseIf (StructuralType.Column = Instance.StructuralType) Then
          If (Instance.IsSlantedColumn) Then
            If Not (oPara Is Nothing) Then
              dBeta = oPara.AsDouble * 180 / Math.PI
            End If
          Else
            Dim y As Location
            y = Instance.Location
            Dim vPLoc As LocationPoint = Nothing
            If TypeOf (y) Is LocationPoint Then
              vPLoc = CType(y, LocationPoint)
            End If
            If Not (vPLoc Is Nothing) Then
              ' Example: a column rotation of π radians reads as 180 - 90 = 90 degrees.
              dBeta = (vPLoc.Rotation) * 180 / Math.PI - 90
            End If
          End If
        End If
      End If
    Catch ex As Exception

    End Try
    Return dBeta
  End Function
  ''' <summary>
  ''' Writes both analytical end offsets when either stored offset lies 0.001 or more from the
  ''' requested one, and returns True only when it wrote. Both ends are written together even when
  ''' only one differs. A Nothing instance, a missing analytical model or any exception gives False;
  ''' an exception after the first SetOffset leaves the start offset already written.
  ''' </summary>
  Public Shared Function UpdateImpotrOffSet(ByRef Instance As FamilyInstance, startOffset As XYZ, endOffset As XYZ) As Boolean
    Try
      If Not Instance Is Nothing Then

        Dim analyticalModel As AnalyticalModel
        analyticalModel = Instance.GetAnalyticalModel()
        Dim oStOffset As XYZ
        Dim oEndOffset As XYZ

        oStOffset = Instance.GetAnalyticalModel.GetOffset(AnalyticalElementSelector.StartOrBottom)

        oEndOffset = Instance.GetAnalyticalModel.GetOffset(AnalyticalElementSelector.EndOrTop)
        If (Not CompareXYZ(oStOffset, startOffset, 0.001) OrElse Not CompareXYZ(oEndOffset, endOffset, 0.001)) Then
          Instance.GetAnalyticalModel.SetOffset(AnalyticalElementSelector.StartOrBottom, startOffset)
          Instance.GetAnalyticalModel.SetOffset(AnalyticalElementSelector.EndOrTop, endOffset)
          Return True
        End If

      End If

    Catch ex As Exception

    End Try
    Return False
  End Function

  ''' <summary>
  ''' True only when both stored analytical offsets lie within 0.001 of the given ones, the reverse
  ''' of the test UpdateImpotrOffSet uses to decide on writing. A Nothing instance, a missing model
  ''' or any exception gives False.
  ''' </summary>
  Public Shared Function CompareOffSet(ByRef Instance As FamilyInstance, startOffset As XYZ, endOffset As XYZ) As Boolean
    Try
      If Not Instance Is Nothing Then

        Dim oStOffset As XYZ = Instance.GetAnalyticalModel.GetOffset(AnalyticalElementSelector.StartOrBottom)
        Dim oEndOffset As XYZ = Instance.GetAnalyticalModel.GetOffset(AnalyticalElementSelector.EndOrTop)
        If (CompareXYZ(oStOffset, startOffset, 0.001) AndAlso CompareXYZ(oEndOffset, endOffset, 0.001)) Then

          Return True

        End If

      End If

    Catch ex As Exception

    End Try
    Return False
  End Function
  ''' <summary>
  ''' Maps a release code letter to the value stored in a moment release flag: "P" and "R" give 1
  ''' and any other character, such as "F", gives 0, so the code "RFF" releases MX only.
  ''' </summary>
  Public Shared Function ReleaseValue(ByRef c As Char) As Integer
    If c = "P" OrElse c = "R" Then
      Return 1
    End If
    Return 0
  End Function

  ''' <summary>
  ''' Each string must be exactly three characters, read in order for MX, MY and MZ, or a GSA code
  ''' of six (X, Y, Z, MX, MY, MZ) whose last three are read; sRelease0 sets the start and sRelease1
  ''' the end. Otherwise nothing changes.
  ''' </summary>
  Public Shared Sub ImportRelease(ByRef framing As FamilyInstance, ByRef sRelease0 As String, ByRef sRelease1 As String)
    Dim oParam0 As Parameter = Nothing
    Try
      ' A pair of six-character codes is reduced to their last three characters and handled by the
      ' recursive call; the three-character test below then fails for the originals, so nothing is
      ' applied twice. Mixed lengths, such as 6 and 3, change nothing.
      If (6 = sRelease0.Length And 6 = sRelease1.Length) Then
        ImportRelease(framing, sRelease0.Substring(3), sRelease1.Substring(3))
      End If
      If (3 = sRelease0.Length And 3 = sRelease1.Length) Then
        Dim iNum As Integer
        iNum = 0
        Dim iRelease As Integer
        ' iRelease is written to the start or end release-type parameter before each individual
        ' moment flag, and only when that flag's parameter exists. An exception part-way through
        ' stops the rest and keeps the flags already written.
        iRelease = 3
        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MX)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MX).Set(ReleaseValue(sRelease0.Chars(0)))
        End If
        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MY)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MY).Set(ReleaseValue(sRelease0.Chars(1)))
        End If

        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MZ)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MZ).Set(ReleaseValue(sRelease0.Chars(2)))
        End If
        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MX)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MX).[Set](ReleaseValue(sRelease1.Chars(0)))
        End If

        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MY)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MY).[Set](ReleaseValue(sRelease1.Chars(1)))
        End If

        oParam0 = framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MZ)
        If Not (oParam0 Is Nothing) Then
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).[Set](iRelease)
          framing.GetAnalyticalModel().Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_MZ).[Set](ReleaseValue(sRelease1.Chars(2)))
        End If
      End If
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Creates a beam or brace along a line, or along an arc through pMid when bCurve is set, hosted
  ''' on the level GetNearestLevel picks for the start elevation. Braces get start and end
  ''' attachment levels and elevations from each end's own level, while beams get a reference level
  ''' and end elevations measured from the start level. The bend angle is set from dBeta unless the
  ''' line is vertical, and only beams get analytical offsets, when bNoOffset is False. Exceptions
  ''' from level lookup or creation are not caught.
  ''' </summary>
  Public Shared Function CreateFamilyInstance_Framing(ByRef m_revitObj As UIApplication, ByRef symbol As FamilySymbol, ByRef type As StructuralType, ByRef m_mapLevels As SortedList(Of Double, String), ByRef pStart As XYZ, ByRef pEnd As XYZ, ByRef dBeta As Double, ByVal bNoOffset As Boolean, ByRef pStartOffset As XYZ, ByRef pEndOffset As XYZ, Optional ByVal bCurve As Boolean = False, Optional pMid As XYZ = Nothing) As FamilyInstance
    Dim elevation As Double = pStart.Z
    Dim oLevel As Level = GetNearestLevel(elevation, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim elevationEnd As Double = pEnd.Z
    Dim olevelEnd As Level = GetNearestLevel(elevationEnd, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim elementLevelId As ElementId
    elementLevelId = oLevel.Id()

    Dim curve As Curve = Nothing


    ' A family type must be active before instances can be placed from it, so types just loaded by
    ' LoadFamilySymbol or LoadFamily are activated here.
    If symbol.IsActive.Equals(False) Then
      symbol.Activate()
    End If


    Dim newFraming As FamilyInstance = Nothing
    If bCurve Then
      curve = Arc.Create(pStart, pEnd, pMid)
    Else
      curve = Line.CreateBound(pStart, pEnd)
    End If
    ' type comes from the caller; the brace branch below tests the created instance's
    ' StructuralType, while the beam branches test the requested type.
    newFraming = m_revitObj.ActiveUIDocument.Document.Create.NewFamilyInstance(curve, symbol, oLevel, type)

    If (Not (newFraming) Is Nothing) Then
      If newFraming.StructuralType = StructuralType.Brace Then
        Dim beamLvl1 As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE)
        If (Not (beamLvl1) Is Nothing) Then
          If Not beamLvl1.IsReadOnly Then
            beamLvl1.[Set](oLevel.Id())
          End If
        End If
        Dim beamLocation As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_ATTACHMENT_START_VALUE_ELEVATION)
        Dim beamEnd As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_ATTACHMENT_END_VALUE_ELEVATION)

        Dim beamLvl As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE)
        If (Not (beamLvl) Is Nothing) Then
          If Not beamLvl.IsReadOnly Then
            beamLvl.[Set](olevelEnd.Id())
          End If
        End If

        If Not beamLocation Is Nothing Then
          ' Attachment elevations are relative to each end's own level: a start level at 3.0 with
          ' pStart.Z 3.4 gives 0.4, and an end level at 6.0 with pEnd.Z 6.2 gives 0.2.
          beamLocation.[Set](pStart.Z - oLevel.Elevation)
        End If
        If Not beamEnd Is Nothing Then
          beamEnd.[Set](pEnd.Z - olevelEnd.Elevation)
        End If
      End If
      If StructuralType.Beam = type Then
        Dim beamLvl As Parameter = newFraming.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM)
        If (Not (beamLvl) Is Nothing) AndAlso Not beamLvl.IsReadOnly Then
          beamLvl.[Set](oLevel.Id())
        End If

        Dim beamStartOffset As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_ELEVATION)

        Dim beamEndOffset As Parameter = newFraming.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_ELEVATION)

        If Not beamStartOffset Is Nothing Then
          ' Both beam end elevations are measured from the start level: a start level at 3.0 with
          ' pStart.Z 3.5 and pEnd.Z 6.2 gives 0.5 and 3.2.
          beamStartOffset.[Set](pStart.Z - oLevel.Elevation)
        End If
        If Not beamEndOffset Is Nothing Then
          beamEndOffset.[Set](pEnd.Z - oLevel.Elevation)
        End If
      End If
      Dim beamAng As Parameter = newFraming.Parameter((BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE))
      If Not beamAng Is Nothing Then
        ' The two-argument IsVertical decides here, so a member whose ends agree in X and Y within
        ' 0.01 keeps its default angle.
        If Not IsVertical(pStart, pEnd) Then
          UpdateOrientation(beamAng, dBeta)
        End If
      End If

      If StructuralType.Beam = type Then
        If Not bNoOffset Then
          UpdateImpotrOffSet(newFraming, pStartOffset, pEndOffset)
        End If
      End If
    End If
    Return newFraming

  End Function

  ''' <summary>
  ''' Creates a structural column between pStart and pEnd. When IsVertical holds, the column is
  ''' placed at pStart as a point; otherwise it follows the line, or an arc through pMid when bCurve
  ''' is set, and is marked slanted. Base and top levels come from GetNearestLevel for each end,
  ''' with offsets measured from those levels. The bend angle is written only for slanted columns,
  ''' and analytical offsets only when bNoOffset is False.
  ''' </summary>
  Public Shared Function CreateFamilyInstance_Column(ByRef m_revitObj As UIApplication, ByRef symbol As FamilySymbol, ByRef m_mapLevels As SortedList(Of Double, String), ByRef pStart As XYZ, ByRef pEnd As XYZ, ByRef dbeta As Double, ByVal bNoOffset As Boolean, ByRef pStartOffset As XYZ, ByRef pEndOffset As XYZ, Optional ByVal bCurve As Boolean = False, Optional pMid As XYZ = Nothing) As FamilyInstance
    Dim elevation As Double = pStart.Z
    Dim oLevel As Level = GetNearestLevel(elevation, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim elevationEnd As Double = pEnd.Z
    Dim olevelEnd As Level = GetNearestLevel(elevationEnd, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim newCol As FamilyInstance = Nothing
    Dim curve As Curve = Nothing
    If symbol.IsActive.Equals(False) Then
      symbol.Activate()
    End If
    ' The curve is built even on the vertical path, so coincident pStart and pEnd make
    ' Line.CreateBound throw before any column exists; exceptions are not caught in this routine.
    If bCurve Then
      curve = Arc.Create(pStart, pEnd, pMid)
    Else
      curve = Line.CreateBound(pStart, pEnd)
    End If
    If IsVertical(pStart, pEnd) Then
      newCol = m_revitObj.ActiveUIDocument.Document.Create.NewFamilyInstance(pStart, symbol, oLevel, StructuralType.Column)

      Dim pLevel As Parameter
      pLevel = newCol.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM)
      If Not (pLevel Is Nothing) Then
        If (Not (pLevel.IsReadOnly)) Then
          pLevel.Set(oLevel.Id)
        End If
      End If
    Else
      ' Curve placement gives the column a location curve, so VerticalColumn later reports False
      ' for it.
      newCol = m_revitObj.ActiveUIDocument.Document.Create.NewFamilyInstance(curve, symbol, oLevel, StructuralType.Column)
      Dim pSlantColumn As Parameter
      pSlantColumn = newCol.Parameter(BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM)
      If (Not (pSlantColumn Is Nothing)) Then
        pSlantColumn.Set(2)
      End If

      Dim pLevel As Parameter
      pLevel = newCol.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM)
      If Not (pLevel Is Nothing) Then
        If (Not (pLevel.IsReadOnly)) Then
          pLevel.Set(oLevel.Id)
        End If
      End If
    End If


    If Not (newCol Is Nothing) Then

      Dim pBaseLevel As Parameter
      Dim pTopLevel As Parameter
      Dim pBaseOffSet As Parameter
      Dim pTopOffSet As Parameter

      ' Example: levels at 0 and 4 with pStart.Z 0.2 and pEnd.Z 3.8 resolve both ends to the level
      ' at 0, because GetNearestLevel takes the level below, so the base offset is 0.2 and the top
      ' offset 3.8 from that same level.
      pTopLevel = newCol.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM)
      pBaseLevel = newCol.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM)

      pBaseOffSet = newCol.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM)
      pTopOffSet = newCol.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM)

      If Not (pTopLevel Is Nothing) Then
        pTopLevel.Set(olevelEnd.Id)
      End If
      If Not (pBaseLevel Is Nothing) Then
        pBaseLevel.Set(oLevel.Id)
      End If
      If Not (pBaseOffSet Is Nothing) Then
        pBaseOffSet.Set(pStart.Z - oLevel.Elevation)
      End If
      If Not (pTopOffSet Is Nothing) Then
        pTopOffSet.Set(pEnd.Z - olevelEnd.Elevation)
      End If
      ' IsSlantedColumn is read from the created instance, so a point-placed column never gets its
      ' bend angle here; UpdateImpotrOrientation rotates such columns instead.
      If (newCol.IsSlantedColumn) Then
        Dim pColAngle As Parameter
        pColAngle = newCol.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
        If Not (pColAngle Is Nothing) Then
          UpdateOrientation(pColAngle, dbeta)
        End If
      Else
        Try
        Catch ex As Exception
        End Try
      End If
      ' Offsets are applied last, after levels and orientation, through UpdateImpotrOffSet, which
      ' writes only when a stored offset differs.
      If Not bNoOffset Then
        UpdateImpotrOffSet(newCol, pStartOffset, pEndOffset)
      End If
    End If
    Return newCol
  End Function


  ''' <summary>
  ''' Same steps as the other CreateFamilyInstance_Column overload, except that the caller chooses
  ''' point or curve placement through bIsVert, for example from the three-argument IsVertical with
  ''' its own tolerance. With bIsVert True a sloping segment is still placed as a point column at
  ''' pStart, and its top follows only the end level and offset.
  ''' </summary>
  Public Shared Function CreateFamilyInstance_Column(ByVal bIsVert As Boolean, ByRef m_revitObj As UIApplication, ByRef symbol As FamilySymbol, ByRef m_mapLevels As SortedList(Of Double, String), ByRef pStart As XYZ, ByRef pEnd As XYZ, ByRef dbeta As Double, ByVal bNoOffset As Boolean, ByRef pStartOffset As XYZ, ByRef pEndOffset As XYZ, Optional ByVal bCurve As Boolean = False, Optional pMid As XYZ = Nothing) As FamilyInstance
    Dim elevation As Double = pStart.Z
    Dim oLevel As Level = GetNearestLevel(elevation, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim elevationEnd As Double = pEnd.Z
    Dim olevelEnd As Level = GetNearestLevel(elevationEnd, m_revitObj.ActiveUIDocument.Document, m_mapLevels)
    Dim curve As Curve = Nothing
    Dim newCol As FamilyInstance = Nothing
    If symbol.IsActive.Equals(False) Then
      symbol.Activate()
    End If
    If bCurve Then
      curve = Arc.Create(pStart, pEnd, pMid)
    Else
      curve = Line.CreateBound(pStart, pEnd)
    End If
    If bIsVert Then
      newCol = m_revitObj.ActiveUIDocument.Document.Create.NewFamilyInstance(pStart, symbol, oLevel, StructuralType.Column)

      Dim pLevel As Parameter
      pLevel = newCol.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM)
      If Not (pLevel Is Nothing) Then
        If (Not (pLevel.IsReadOnly)) Then
          pLevel.Set(oLevel.Id)
        End If
      End If
    Else
      newCol = m_revitObj.ActiveUIDocument.Document.Create.NewFamilyInstance(curve, symbol, oLevel, StructuralType.Column)
      Dim pLevel As Parameter
      pLevel = newCol.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM)
      If Not (pLevel Is Nothing) Then
        If (Not (pLevel.IsReadOnly)) Then
          pLevel.Set(oLevel.Id)
        End If
      End If
      Dim pSlantColumn As Parameter
      pSlantColumn = newCol.Parameter(BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM)
      If (Not (pSlantColumn Is Nothing)) Then
        pSlantColumn.Set(2)
      End If
    End If


    If Not (newCol Is Nothing) Then

      Dim pBaseLevel As Parameter
      Dim pTopLevel As Parameter
      Dim pBaseOffSet As Parameter
      Dim pTopOffSet As Parameter

      pTopLevel = newCol.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM)
      pBaseLevel = newCol.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM)

      pBaseOffSet = newCol.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM)
      pTopOffSet = newCol.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM)

      If Not (pTopLevel Is Nothing) Then
        pTopLevel.Set(olevelEnd.Id)
      End If
      If Not (pBaseLevel Is Nothing) Then
        pBaseLevel.Set(oLevel.Id)
      End If
      If Not (pBaseOffSet Is Nothing) Then
        pBaseOffSet.Set(pStart.Z - oLevel.Elevation)
      End If
      If Not (pTopOffSet Is Nothing) Then
        pTopOffSet.Set(pEnd.Z - olevelEnd.Elevation)
      End If
      If (newCol.IsSlantedColumn) Then
        Dim pColAngle As Parameter
        pColAngle = newCol.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
        If Not (pColAngle Is Nothing) Then
          UpdateOrientation(pColAngle, dbeta)
        End If
      Else
        Try
        Catch ex As Exception
        End Try
      End If
      If Not bNoOffset Then
        UpdateImpotrOffSet(newCol, pStartOffset, pEndOffset)
      End If
    End If
    Return newCol
  End Function

  ''' <summary>
  ''' Prepares a key for map lookups: each "%" becomes a space, every dot is removed and the ends
  ''' are trimmed, so " UB%12.5 " becomes "UB 125". Nothing is returned unchanged.
  ''' </summary>
  Public Shared Function FormatMapKey(ByVal StrIn As String) As String
    If StrIn Is Nothing Then
      Return StrIn
    End If
    Return StrIn.Replace("%", " ").Replace(".", "").Trim
  End Function

  ''' <summary>
  ''' Binds the framing shared parameters: either the element or the member reference, chosen by
  ''' bEle, then section name, description, reference, unique id and explicit flag. Each call is
  ''' skipped when IsSharedParameterExist already finds that parameter on framing.
  ''' </summary>
  Public Shared Sub CreateSharedParameterFraming(ByRef m_revitObj As UIApplication, bEle As Boolean)
    If bEle Then
      CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Element_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Element_Reference_F), True, False)
    Else
      CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Member_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Member_Reference_F), True, False)
    End If

    ' The last two arguments are visibility and user modifiability: section name and description
    ' are shown and editable, the reference ids are shown but not editable, and the section unique
    ' id and explicit flag are hidden with modifiability set.
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Name_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Name_F), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Description_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Description_F), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Reference_F), True, False)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_UniqueID_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_UniqueID_F), False, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.Explicit_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.Explicit_F), False, True)
  End Sub
  ''' <summary>
  ''' Column counterpart of CreateSharedParameterFraming with the same flags, binding the _C
  ''' parameters to structural columns in the GSAParameter_Column group.
  ''' </summary>
  Public Shared Sub CreateSharedParameterColumn(ByRef m_revitObj As UIApplication, bEle As Boolean)
    If bEle Then
      CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Element_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Element_Reference_C), True, False)
    Else
      CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Member_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Member_Reference_C), True, False)
    End If

    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Name_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Name_C), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Description_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Description_C), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Reference_C), True, False)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_UniqueID_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_UniqueID_C), False, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.Explicit_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.Explicit_C), False, True)
  End Sub
  ''' <summary>
  ''' Binds the grid line id to grids, hidden and not user-modifiable; GetGridInstanceMap and
  ''' GetGridID read it back.
  ''' </summary>
  Public Shared Sub CreateSharedParameterGridLine(ByRef m_revitObj As UIApplication)
    CreateSharedParameter(m_revitObj, "GSAParameter_Grid", GSAParameter.GSA_Grid_Line, BuiltInCategory.OST_Grids, True, GetUIDFromParameter(GSAParameter.GSA_Grid_Line), False, False)

  End Sub
  ''' <summary>
  ''' Binds the grid plane id to levels, hidden and not user-modifiable; GetLevelInstanceMap and
  ''' GetLevelID read it back.
  ''' </summary>
  Public Shared Sub CreateSharedParameterGridPlane(ByRef m_revitObj As UIApplication)
    CreateSharedParameter(m_revitObj, "GSAParameter_Plane", GSAParameter.GSA_Grid_Plane, BuiltInCategory.OST_Levels, True, GetUIDFromParameter(GSAParameter.GSA_Grid_Plane), False, False)

  End Sub
  ''' <summary>
  ''' Binds all framing and column parameters in one pass, choosing element or member references by
  ''' bEle, and then the grid line and grid plane parameters.
  ''' </summary>
  Public Shared Sub CreateSharedParameter(ByRef m_revitObj As UIApplication, bEle As Boolean)
    If bEle Then
      CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Element_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Element_Reference_F), True, False)
      CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Element_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Element_Reference_C), True, False)
    Else
      CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Member_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Member_Reference_F), True, False)
      CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Member_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Member_Reference_C), True, False)
    End If
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Name_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Name_F), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Description_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Description_F), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_Reference_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_Reference_F), True, False)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.GSA_Section_UniqueID_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.GSA_Section_UniqueID_F), False, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Framing", GSAParameter.Explicit_F, BuiltInCategory.OST_StructuralFraming, True, GetUIDFromParameter(GSAParameter.Explicit_F), False, True)

    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Name_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Name_C), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Description_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Description_C), True, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_Reference_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_Reference_C), True, False)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.GSA_Section_UniqueID_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.GSA_Section_UniqueID_C), False, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Column", GSAParameter.Explicit_C, BuiltInCategory.OST_StructuralColumns, True, GetUIDFromParameter(GSAParameter.Explicit_C), False, True)

    CreateSharedParameter(m_revitObj, "GSAParameter_Grid", GSAParameter.GSA_Grid_Line, BuiltInCategory.OST_Grids, True, GetUIDFromParameter(GSAParameter.GSA_Grid_Line), False, True)
    CreateSharedParameter(m_revitObj, "GSAParameter_Plane", GSAParameter.GSA_Grid_Plane, BuiltInCategory.OST_Levels, True, GetUIDFromParameter(GSAParameter.GSA_Grid_Plane), False, True)
  End Sub

  ''' <summary>
  ''' Ensures one shared text parameter is bound to one category of the active document. If
  ''' IsSharedParameterExist already reports it, nothing happens and False is returned. Otherwise
  ''' the definition is found or created by name in group DefGroupName of the temp shared parameter
  ''' file, bound as an instance parameter to cCategory, and True is returned. Binding changes the
  ''' document, so the caller must have a transaction open.
  ''' </summary>
  Public Shared Function CreateSharedParameter(ByRef m_revitObj As UIApplication, ByRef DefGroupName As String, pPram As GSAParameter, cCategory As BuiltInCategory, ByRef bDelIfExist As Boolean, ByRef strGuid As System.Guid, Optional Visible As Boolean = True, Optional Enable As Boolean = True) As Boolean
    Dim categorySet As CategorySet
    ' The check runs before the file is opened, and it also reports True for a category with no
    ' elements at all, so nothing is bound for an empty category.
    Dim bParameterExists As Boolean = IsSharedParameterExist(m_revitObj, strGuid, cCategory)
    If bParameterExists.Equals(False) Then
      Dim ParametereName As String = GetNameFromParameter(pPram)

      Dim inst As InstanceBinding
      Dim cat1 As Category = Nothing
      ' Passing False keeps any existing temp file, so definitions created in earlier calls are
      ' found again by name below.
      Dim doDefinitionInFile As DefinitionFile = AccessOrCreateExternalSharedParameterFile(m_revitObj, False)
      If doDefinitionInFile Is Nothing Then
        Return False
      End If
      Dim doGroupInFile As DefinitionGroups

      doGroupInFile = doDefinitionInFile.Groups()
      Dim doGroupInGroups As DefinitionGroup = Nothing
      Dim defInGroup As Definition = Nothing
      ' A missing group is created and then fetched again by name, giving the reference used for
      ' the definitions below.
      doGroupInGroups = doGroupInFile.Item(DefGroupName)
      If doGroupInGroups Is Nothing Then
        doGroupInFile.Create(DefGroupName)
        doGroupInGroups = doGroupInFile.Item(DefGroupName)
      End If
      ' A definition already in the group under this name is reused as it stands, keeping the GUID
      ' it was created with; strGuid, Visible and Enable apply only when the definition is new.
      defInGroup = doGroupInGroups.Definitions.Item(ParametereName)
      If defInGroup Is Nothing Then
        Dim m_paramOptions As ExternalDefinitonCreationOptions
        m_paramOptions = New ExternalDefinitonCreationOptions(ParametereName, ParameterType.Text)
        m_paramOptions.Visible = Visible
        m_paramOptions.GUID = strGuid
        m_paramOptions.UserModifiable = Enable
        doGroupInGroups.Definitions.Create(m_paramOptions)
        defInGroup = doGroupInGroups.Definitions.Item(ParametereName)
      End If

      ' The category set holds only cCategory, so each call binds the definition to a single
      ' category.
      categorySet = m_revitObj.Application.Create.NewCategorySet()
      cat1 = Nothing
      cat1 = m_revitObj.ActiveUIDocument.Document.Settings.Categories.Item(cCategory)
      categorySet.Insert(cat1)
      inst = m_revitObj.Application.Create.NewInstanceBinding(categorySet)

      Dim b As Boolean
      b = m_revitObj.ActiveUIDocument.Document.ParameterBindings.Insert(defInGroup, inst)
      Return True
    End If
    Return False
  End Function
  ''' <summary>
  ''' Deletes the temp shared parameter file used by AccessOrCreateExternalSharedParameterFile; both
  ''' build the path the same way, so a change to one must be made to the other. True only when the
  ''' file existed and was deleted.
  ''' </summary>
  Public Shared Function fnDeleteSharedParameterFile() As Boolean
    Dim utilName As String = Application.ExecutablePath
    Dim userSharedParamFile As String = System.IO.Path.GetTempPath()
    userSharedParamFile &= "\" & "GSASharedParameters_8_7_33_R15.txt"
    If System.IO.File.Exists(userSharedParamFile) Then
      Try
        System.IO.File.Delete(userSharedParamFile)
        Return True
      Catch ex As Exception
      End Try
    End If
    Return False
  End Function
  ''' <summary>
  ''' Returns the shared parameter file in the temp folder, first deleting it when bDeleteIfExist is
  ''' set and creating an empty one when it is missing. Setting SharedParametersFilename switches
  ''' the whole Revit session to this file, not only this document. OpenSharedParameterFile can
  ''' return Nothing, which CreateSharedParameter treats as failure.
  ''' </summary>
  Private Shared Function AccessOrCreateExternalSharedParameterFile(ByRef m_revitObj As UIApplication, ByRef bDeleteIfExist As Boolean) As DefinitionFile
    Dim utilName As String = Application.ExecutablePath
    Dim userSharedParamFile As String = System.IO.Path.GetTempPath()
    userSharedParamFile &= "\" & "GSASharedParameters_8_7_33_R15.txt"
    If bDeleteIfExist.Equals(True) Then
      If System.IO.File.Exists(userSharedParamFile) Then
        Try
          System.IO.File.Delete(userSharedParamFile)
        Catch ex As Exception
        End Try
      End If
    End If
    Dim retDef As DefinitionFile = Nothing
    Dim fileInfo As New System.IO.FileInfo(userSharedParamFile)
    Dim bExists As Boolean = fileInfo.Exists
    If bExists.Equals(False) Then
      ' The file is created empty and closed at once so that Revit can open it; Revit writes
      ' groups and definitions into it when CreateSharedParameter adds them.
      Dim fileStream As System.IO.FileStream = System.IO.File.Create(userSharedParamFile)
      fileStream.Close()
    End If
    m_revitObj.Application.SharedParametersFilename = userSharedParamFile
    retDef = m_revitObj.Application.OpenSharedParameterFile
    Return retDef
  End Function

  ''' <summary>
  ''' Writes the explicit flag as text into the framing parameter for beams and braces, or the
  ''' column parameter otherwise, as chosen by IsFraming. An element without the parameter is left
  ''' unchanged.
  ''' </summary>
  Public Shared Function SetExplicit(ByVal family As FamilyInstance, ByRef Value As Integer) As Boolean
    Dim pValue As Parameter = Nothing
    If IsFraming(family) Then
      pValue = family.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_F))
    Else
      pValue = family.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_C))
    End If
    If Not (pValue Is Nothing) Then
      pValue.[Set](Value.ToString)

    End If
  End Function


  ''' <summary>
  ''' Writes an integer as text into the shared parameter named by pEnum, found by its GUID; an
  ''' element without it is left unchanged. The Level and Grid overloads that follow do the same for
  ''' levels and grids.
  ''' </summary>
  Public Shared Function SetParameter(ByVal family As FamilyInstance, ByRef pEnum As GSAParameter, ByRef value As Integer) As Boolean
    Dim pValue As Parameter = Nothing
    pValue = family.Parameter(RevitUtil.GetUIDFromParameter(pEnum))

    If Not (pValue Is Nothing) Then
      pValue.[Set](value.ToString)
    End If
  End Function


  Public Shared Function SetParameter(ByVal family As Autodesk.Revit.DB.Level, ByRef pEnum As GSAParameter, ByRef value As Integer) As Boolean

    Dim pValue As Parameter = Nothing
    pValue = family.Parameter(RevitUtil.GetUIDFromParameter(pEnum))

    If Not (pValue Is Nothing) Then
      pValue.[Set](value.ToString)
    End If
  End Function
  Public Shared Function SetParameter(ByVal family As Autodesk.Revit.DB.Grid, ByRef pEnum As GSAParameter, ByRef value As Integer) As Boolean

    Dim pValue As Parameter = Nothing
    pValue = family.Parameter(RevitUtil.GetUIDFromParameter(pEnum))

    If Not (pValue Is Nothing) Then
      pValue.[Set](value.ToString)
    End If
  End Function
  ''' <summary>
  ''' Reads the explicit flag as text into Value and reports whether it is non-empty. Value changes
  ''' only when the parameter exists, and any text counts, so "0" also returns True.
  ''' </summary>
  Public Shared Function IsExplicit(ByVal family As FamilyInstance, ByRef Value As String) As Boolean
    Dim pValue As Parameter = Nothing
    If IsFraming(family) Then
      pValue = family.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_F))
    Else
      pValue = family.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_C))
    End If
    Dim strValye As String = Nothing
    If Not (pValue Is Nothing) Then
      Value = ParameterValueString(pValue)
      If Not String.IsNullOrEmpty(Value) Then
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' Builds a map from GSA id to framing or column instance, skipping instances with no id text. An
  ''' instance whose id and explicit flag both parse as integers is stored under minus its id and
  ''' the rest under the id itself, so explicit ones sort first: id 12 with flag 1 goes to -12 and
  ''' id 15 with no flag to 15. A non-numeric id leaves ID at 0 and maps to key 0. When two
  ''' instances reach the same key, the later one replaces the earlier.
  ''' </summary>
  Public Shared Function GetFamilyInstanceMap(ByRef EleSet As ElementSet) As SortedList(Of Integer, Autodesk.Revit.DB.FamilyInstance)
    Dim map As New SortedList(Of Integer, Autodesk.Revit.DB.FamilyInstance)
    For Each element As Element In EleSet
      Dim oFamily As Autodesk.Revit.DB.FamilyInstance

      If Not TypeOf (element) Is Autodesk.Revit.DB.FamilyInstance Then
        Continue For
      End If


      oFamily = CType(element, Autodesk.Revit.DB.FamilyInstance)
      If Not (StructuralType.Beam = oFamily.StructuralType Or StructuralType.Column = oFamily.StructuralType Or StructuralType.Brace = oFamily.StructuralType) Then
        Continue For
      End If

      ' FindGSAID returns the element reference text and falls back to the member reference, so
      ' either binding yields an id here.
      Dim StrId As String = FindGSAID(oFamily)
      Dim oparamter As Parameter = Nothing
      If IsFraming(oFamily) Then
        oparamter = oFamily.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_F))
      Else
        oparamter = oFamily.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.Explicit_C))
      End If
      Dim StrExplicit As String = Nothing
      If Not (oparamter Is Nothing) Then
        StrExplicit = oparamter.AsString()
      End If

      Dim bExplicit As Boolean = True
      Dim bID As Boolean = True
      Dim ID As Integer = 0
      Dim Explicit As Integer = 0
      If Not String.IsNullOrEmpty(StrId) Then
        Try
          ID = Integer.Parse(StrId)
        Catch ex As Exception
          bID = False
        End Try

      Else
        bID = False
        Continue For
      End If

      If Not String.IsNullOrEmpty(StrExplicit) Then
        Try
          Explicit = Integer.Parse(StrExplicit)

        Catch ex As Exception
          bExplicit = False
        End Try
      Else
        bExplicit = False
      End If

      If bExplicit.Equals(True) AndAlso bID.Equals(True) Then
        map(0 - ID) = oFamily
      Else
        map(ID) = oFamily
      End If
    Next
    Return map
  End Function

  ''' <summary>
  ''' Builds a map from the grid id stored in each grid's GSA_Grid_Line parameter to the grid; grids
  ''' with no parameter or no text are skipped, and SortedList keeps the ids ascending.
  ''' </summary>
  Public Shared Function GetGridInstanceMap(ByRef EleSet As ElementSet) As SortedList(Of Integer, Grid)
    Dim map As New SortedList(Of Integer, Grid)
    Dim pValue As Parameter
    For Each element As Element In EleSet
      If Not TypeOf (element) Is Grid Then
        Continue For
      End If
      pValue = element.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Grid_Line))
      If Not (pValue Is Nothing) AndAlso Not (pValue.AsString() Is Nothing) Then
        Dim iGrid As Integer = -1
        ' Integer.TryParse sets iGrid to 0 when the text is not a number, so a non-numeric value
        ' maps to key 0 instead of being skipped. Only negative numbers are dropped, and only
        ' the first grid seen for each id is kept.
        Integer.TryParse(pValue.AsString(), iGrid)
        If iGrid > -1 Then 'Because the user wants only one grid to map
          If (map.ContainsKey(iGrid).Equals(False)) Then
            map.Add(iGrid, CType(element, Grid))
          End If
        End If
      End If
    Next

    Return map
  End Function
  ''' <summary>
  ''' Level counterpart of GetGridInstanceMap keyed by the GSA_Grid_Plane text, with the same rules
  ''' for non-numeric text, negative ids and repeated ids.
  ''' </summary>
  Public Shared Function GetLevelInstanceMap(ByRef EleSet As ElementSet) As SortedList(Of Integer, Level)
    Dim map As New SortedList(Of Integer, Level)
    Dim pValue As Parameter
    For Each element As Element In EleSet
      If Not TypeOf (element) Is Level Then
        Continue For
      End If
      pValue = element.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Grid_Plane))
      If Not (pValue Is Nothing) Then
        Dim iGrid As Integer = -1
        If Not pValue.AsString() Is Nothing Then
          Integer.TryParse(pValue.AsString(), iGrid)
          If iGrid > -1 Then 'Because the user wants only one grid to map
            If (map.ContainsKey(iGrid).Equals(False)) Then
              map.Add(iGrid, CType(element, Level))
            End If
          End If
        End If
      End If
    Next

    Return map
  End Function
  ''' <summary>
  ''' Returns the level's GSA_Grid_Plane id: -1 when the parameter is missing or has no text, and 0
  ''' when the text does not parse, an empty string included, since TryParse writes 0 on failure.
  ''' </summary>
  Public Shared Function GetLevelID(ByRef e As Autodesk.Revit.DB.Level) As Integer
    Dim ID As Integer = -1
    Dim pValue As Parameter
    pValue = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Grid_Plane))
    If Not (pValue Is Nothing) Then
      If Not (pValue.AsString() Is Nothing) Then
        Integer.TryParse(pValue.AsString(), ID)
      End If
    End If
    Return ID
  End Function

  ''' <summary>
  ''' Like GetLevelID but without the check for missing text, so a parameter with no text reaches
  ''' TryParse and gives 0; only a missing parameter yields -1.
  ''' </summary>
  Public Shared Function GetGridID(ByRef e As Autodesk.Revit.DB.Grid) As Integer
    Dim ID As Integer = -1
    Dim pValue As Parameter
    pValue = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Grid_Line))
    If Not (pValue Is Nothing) Then
      Integer.TryParse(pValue.AsString(), ID)
    End If
    Return ID
  End Function

  ''' <summary>
  ''' Returns the first framing or column instance whose GSA id, read through FindGSAID, equals
  ''' GSAElemID, or Nothing. An instance without an id keeps -1 and so matches only a search for -1,
  ''' while an unparsable id becomes 0 and matches a search for 0.
  ''' </summary>
  Public Shared Function GetInstance(ByRef EleSet As ElementSet, ByRef GSAElemID As Integer) As Autodesk.Revit.DB.FamilyInstance
    For Each element As Element In EleSet
      Dim oFamily As Autodesk.Revit.DB.FamilyInstance

      If Not TypeOf (element) Is Autodesk.Revit.DB.FamilyInstance Then
        Continue For
      End If
      oFamily = CType(element, Autodesk.Revit.DB.FamilyInstance)
      If Not (StructuralType.Beam = oFamily.StructuralType Or StructuralType.Column = oFamily.StructuralType Or StructuralType.Brace = oFamily.StructuralType) Then
        Continue For
      End If
      Dim ID As Integer = -1
      FindGSAID(oFamily, ID)
      If ID.Equals(GSAElemID) Then
        Return oFamily
      End If
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Stores a GSA id as text on an instance, in the element reference when bound and otherwise in
  ''' the member reference, with "%" replaced by spaces. bSetIfBlank keeps any existing non-empty
  ''' value. Returns False when GSAID is Nothing or neither parameter exists, and True otherwise,
  ''' including when an existing value was kept.
  ''' </summary>
  Public Shared Function SetGSAIDToMemberAndElement(ByRef e As Autodesk.Revit.DB.FamilyInstance, ByRef GSAID As String, Optional bSetIfBlank As Boolean = False) As Boolean
    Dim pgsaID As Parameter = Nothing
    If (Not GSAID Is Nothing) Then
      If IsFraming(e).Equals(True) Then
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_F))
      Else
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_C))
      End If
      If pgsaID Is Nothing Then
        If IsFraming(e).Equals(True) Then
          pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_F))
        Else
          pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_C))
        End If
      End If
    End If
    If Not pgsaID Is Nothing Then
      If bSetIfBlank Then
        If String.IsNullOrEmpty(pgsaID.AsString) Then
          pgsaID.[Set](GSAID.Replace("%", " "))
        End If
      Else
        pgsaID.[Set](GSAID.Replace("%", " "))
      End If
    Else
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Copies a section's name, description, number and unique id onto an instance's section
  ''' parameters, framing or column as IsFraming decides. Each is written only when the source value
  ''' is present, a number above 0 for the reference, and the parameter exists; "%" becomes a space
  ''' and bSetIfBlank protects existing text. The result is True whatever was written.
  ''' </summary>
  Public Shared Function SetSectionDetailTosharedParameter(ByRef e As Autodesk.Revit.DB.FamilyInstance, ByRef symsec As SymbolSection, Optional bSetIfBlank As Boolean = False) As Boolean
    Dim pgsaSectionName As Parameter = Nothing
    If Not (symsec.GsaSecName Is Nothing) Then
      If IsFraming(e).Equals(True) Then
        pgsaSectionName = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Name_F))
      Else
        pgsaSectionName = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Name_C))
      End If
      If Not pgsaSectionName Is Nothing Then
        If bSetIfBlank Then
          If String.IsNullOrEmpty(pgsaSectionName.AsString) Then
            pgsaSectionName.[Set](symsec.GsaSecName.Replace("%", " "))
          End If
        Else
          pgsaSectionName.[Set](symsec.GsaSecName.Replace("%", " "))
        End If

      End If
    End If
    Dim pgsaSectionDescription As Parameter = Nothing
    If Not (symsec.GsaDesc Is Nothing) Then
      If IsFraming(e).Equals(True) Then
        pgsaSectionDescription = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Description_F))
      Else
        pgsaSectionDescription = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Description_C))
      End If
      If Not pgsaSectionDescription Is Nothing Then
        If bSetIfBlank Then
          If String.IsNullOrEmpty(pgsaSectionDescription.AsString) Then
            pgsaSectionDescription.[Set](symsec.GsaDesc.Replace("%", " "))
          End If
        Else
          pgsaSectionDescription.[Set](symsec.GsaDesc.Replace("%", " "))
        End If

      End If
    End If
    Dim pgsaSectionRef As Parameter = Nothing
    If symsec.GsaSecNum > 0 Then
      If IsFraming(e).Equals(True) Then
        pgsaSectionRef = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Reference_F))
      Else
        pgsaSectionRef = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Reference_C))
      End If
      If Not pgsaSectionRef Is Nothing Then
        If bSetIfBlank Then
          If String.IsNullOrEmpty(pgsaSectionRef.AsString) Then
            pgsaSectionRef.[Set](symsec.GsaSecNum.ToString.Replace("%", " "))
          End If
        Else
          pgsaSectionRef.[Set](symsec.GsaSecNum.ToString.Replace("%", " "))
        End If


      End If
    End If
    Dim pgsaSectionUID As Parameter = Nothing
    If Not (symsec.uid Is Nothing) Then

      If IsFraming(e).Equals(True) Then
        pgsaSectionUID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_UniqueID_F))
      Else
        pgsaSectionUID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_UniqueID_C))
      End If
      If Not pgsaSectionUID Is Nothing Then
        If bSetIfBlank Then
          If String.IsNullOrEmpty(pgsaSectionUID.AsString) Then
            pgsaSectionUID.[Set](symsec.uid.Replace("%", " "))
          End If
        Else
          pgsaSectionUID.[Set](symsec.uid.Replace("%", " "))
        End If


      End If
    End If
    Return True
  End Function


  ''' <summary>
  ''' Reports whether the section unique id parameter is bound to the instance without reading its
  ''' value; IsGSASharedParameterExist relies on it to tell whether the parameters exist in the
  ''' project.
  ''' </summary>
  Public Shared Function FindGSASectionUID(ByRef e As Autodesk.Revit.DB.FamilyInstance) As Boolean
    Dim pgsaSectionUID As Parameter = Nothing
    If IsFraming(e) Then
      pgsaSectionUID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_UniqueID_F))
    Else
      pgsaSectionUID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_UniqueID_C))
    End If
    If Not pgsaSectionUID Is Nothing Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Returns the section name text, or "" when the parameter is missing; a bound parameter with no
  ''' value can still return Nothing.
  ''' </summary>
  Public Shared Function FindGSASectionName(ByRef e As Autodesk.Revit.DB.FamilyInstance) As String
    Dim pgsaSectionName As Parameter = Nothing
    If IsFraming(e) Then
      pgsaSectionName = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Name_F))
    Else
      pgsaSectionName = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Name_C))
    End If
    If Not pgsaSectionName Is Nothing Then
      Return pgsaSectionName.AsString
    End If
    Return ""
  End Function


  Public Shared Function FindGSASectionDesc(ByRef e As Autodesk.Revit.DB.FamilyInstance) As String
    Dim pgsaSectionDesc As Parameter = Nothing
    If IsFraming(e) Then
      pgsaSectionDesc = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Description_F))
    Else
      pgsaSectionDesc = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Description_C))
    End If
    If Not pgsaSectionDesc Is Nothing Then
      Return pgsaSectionDesc.AsString
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Returns the section number, -1 when the parameter is missing and 0 when its text does not
  ''' parse.
  ''' </summary>
  Public Shared Function FindGSASectionRefrence(ByRef e As Autodesk.Revit.DB.FamilyInstance) As Integer
    Dim refer As Integer = -1
    Dim psecRefrence As Parameter = Nothing
    If IsFraming(e) Then
      psecRefrence = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Reference_F))
    Else
      psecRefrence = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Section_Reference_C))
    End If
    If Not (psecRefrence Is Nothing) Then
      Integer.TryParse(psecRefrence.AsString, refer)
    End If
    Return refer
  End Function

  ''' <summary>
  ''' Reads the GSA id as an integer, preferring the element reference and falling back to the
  ''' member reference. True means a parameter exists, not that its text parsed: unparsable or empty
  ''' text sets GsaId to 0 and still returns True, while with no parameter GsaId keeps the caller's
  ''' value.
  ''' </summary>
  Public Shared Function FindGSAID(ByRef e As Autodesk.Revit.DB.FamilyInstance, ByRef GsaId As Integer) As Boolean

    Dim pgsaID As Parameter = Nothing
    If IsFraming(e) Then
      pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_F))
    Else
      pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_C))
    End If
    If pgsaID Is Nothing Then
      If IsFraming(e) Then
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_F))
      Else
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_C))
      End If
    End If
    If Not (pgsaID Is Nothing) Then
      Integer.TryParse(pgsaID.AsString(), GsaId)
      Return True
    End If
    Return False
  End Function
  ''' <summary>
  ''' Text form of the same lookup; Nothing when neither reference parameter is bound.
  ''' </summary>
  Public Shared Function FindGSAID(ByRef e As Autodesk.Revit.DB.FamilyInstance) As String
    Dim pgsaID As Parameter = Nothing
    If IsFraming(e) Then
      pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_F))
    Else
      pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Element_Reference_C))
    End If
    If pgsaID Is Nothing Then
      If IsFraming(e) Then
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_F))
      Else
        pgsaID = e.Parameter(RevitUtil.GetUIDFromParameter(RevitUtil.GSAParameter.GSA_Member_Reference_C))
      End If
    End If

    If Not (pgsaID Is Nothing) Then
      Return pgsaID.AsString()
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Shortens a GSA section description. The text is split on "%" and spaces with empty pieces
  ''' dropped; when the first piece is "CAT" the first three pieces are joined by single spaces, so
  ''' "CAT%UB%A1%X" becomes "CAT UB A1". Any other text is returned unchanged, "%" included, and
  ''' Nothing gives "". A CAT description with fewer than three pieces, or text made only of
  ''' separators, makes the indexing throw.
  ''' </summary>
  Public Shared Function GetRealDesc(ByRef sDec As String) As String
    If Not sDec Is Nothing Then
      Dim sparts As String() = Nothing
      sparts = sDec.Split(New Char() {"%"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
      If Object.Equals(sparts.GetValue(0), "CAT") Then
        Return sparts(0) & " " & sparts(1) & " " & sparts(2)
      End If
      Return sDec
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Collects, for each GSA section used as framing or column, a map-table entry keyed by the
  ''' shortened description plus "Framing" or "Column". Sections 1 to HighestSection are read in
  ''' turn and those without a description are skipped. The value is "desc@Framing@ @ " when
  ''' SectionToRevitFamily reports no duplicate, or "desc@Framing@family@type" when it reports a
  ''' duplicate that was found, with Column in place of Framing for columns. The first entry for
  ''' each key is kept.
  ''' </summary>
  Public Shared Sub ListofUnmappedSection(ByRef m_gsaObj As GsaComUtil, ByRef ELOrMe As String, ByRef bMemberType As Boolean, ByRef strVer As String, ByRef strInc As String, ByRef dict As Dictionary(Of String, String))
    Dim istopsection As Integer = m_gsaObj.HighestSection
    Dim strsecname As String
    Dim strsecdes As String
    Dim str As String = ""
    strsecname = ""
    strsecdes = ""
    Dim itotalnumSec As Integer
    itotalnumSec = 0
    Dim bDuplicate As Boolean = False
    Dim bFound As Boolean = False
    Dim strFamilyType As String = ""
    Dim RealSecdes As String = ""
    Dim strActualTypeName As String = ""
    Dim strMapValue As String = ""
    For imin As Integer = 1 To istopsection
      bDuplicate = False
      strActualTypeName = ""
      If m_gsaObj.Section(imin, str, strsecname, itotalnumSec, strsecdes) Then
        If String.IsNullOrEmpty(strsecdes) Then
          Continue For
        End If
        strsecdes.Replace("%", " ")
        RealSecdes = GetRealDesc(strsecdes)
        Dim Usage As GsaComUtil.SectionUsage = m_gsaObj.SectionUsageType(ELOrMe, imin, strVer, strInc, bMemberType)
        If (Usage.Equals(GsaComUtil.SectionUsage.ASFraming) OrElse Usage.Equals(GsaComUtil.SectionUsage.ASColumn)) Then
          ' SectionToRevitFamily fills strActualTypeName, bDuplicate and bFound, and its return
          ' value is the family name placed in the map value.
          Dim insname As String = m_gsaObj.SectionToRevitFamily(strsecdes, Usage, strActualTypeName, bDuplicate, bFound)
          If (bDuplicate.Equals(False)) Then
            If Usage.Equals(GsaComUtil.SectionUsage.ASFraming) Then
              strFamilyType = RealSecdes & "Framing"

              strMapValue = RealSecdes & "@" & "Framing" & "@" & " @ "

            Else
              strFamilyType = RealSecdes & "Column"

              strMapValue = RealSecdes & "@" & "Column" & "@" & " @ "
            End If

          Else
            If (bFound.Equals(True)) Then
              If (Usage.Equals(GsaComUtil.SectionUsage.ASFraming)) Then
                strFamilyType = RealSecdes & "Framing"

                strMapValue = RealSecdes & "@" & "Framing" & "@" & insname & "@" & strActualTypeName

              Else
                strFamilyType = RealSecdes & "Column"

                strMapValue = RealSecdes & "@" & "Column" & "@" & insname & "@" & strActualTypeName
              End If
            End If
          End If
        End If


        ' strFamilyType is not cleared between sections, so a section that matched no branch
        ' repeats the previous key, which ContainsKey then ignores.
        If String.IsNullOrEmpty(strFamilyType).Equals(False) Then
          If dict.ContainsKey(strFamilyType).Equals(False) Then
            dict.Add(strFamilyType, strMapValue)
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Beams, columns and braces count as structural; any other structural type, such as a footing,
  ''' and non-structural instances do not.
  ''' </summary>
  Public Shared Function IsStructural(ByVal Instance As FamilyInstance) As Boolean
    If StructuralType.Beam = Instance.StructuralType Or StructuralType.Column = Instance.StructuralType Or StructuralType.Brace = Instance.StructuralType Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Braces count as framing and so use the _F parameters; everything else, not only columns, falls
  ''' to the _C parameters in the helpers that call this.
  ''' </summary>
  Public Shared Function IsFraming(ByVal Instance As FamilyInstance) As Boolean
    If StructuralType.Beam = Instance.StructuralType Or StructuralType.Brace = Instance.StructuralType Then
      Return True
    End If
    Return False
  End Function

  Public Shared Function IsColumn(ByVal Instance As FamilyInstance) As Boolean
    If StructuralType.Column = Instance.StructuralType Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' True when the list holds iSecNum; the two overloads that follow look among the values of a
  ''' section map and by symbol uid in a uid-to-number map.
  ''' </summary>
  Public Shared Function IsSectionNumberExist(ByVal iSecNum As Integer, ByVal SecRef As List(Of Integer)) As Boolean
    If SecRef.Contains(iSecNum) Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Scans every value without stopping at the first hit; the result is True when any symbol
  ''' carries isecNum.
  ''' </summary>
  Public Shared Function IsSectionNumberExist(ByVal isecNum As Integer, ByVal secMap As SortedList(Of Integer, SymbolSection)) As Boolean
    Dim bFound As Boolean = False
    Dim sym As SymbolSection
    For Each item1 As KeyValuePair(Of Integer, SymbolSection) In secMap
      sym = item1.Value
      If sym.GsaSecNum.Equals(isecNum) Then
        bFound = True
      End If
    Next
    Return bFound
  End Function
  Public Shared Function IsSectionNumberExist(ByVal StrUid As String, ByVal SymbolUidToSecNum As SortedList(Of String, Integer)) As Boolean
    Dim isecNum As Integer = -1
    ' A uid missing from the map leaves isecNum at 0, since TryGetValue writes the default, so it
    ' reports False; stored numbers of 0 or below also report False.
    SymbolUidToSecNum.TryGetValue(StrUid, isecNum)
    If isecNum > 0 Then
      Return True
    Else
      Return False
    End If
  End Function


  ''' <summary>
  ''' Returns every symbol in secMap whose GsaSecNum equals isecNum, in key order, or an empty list
  ''' when none do.
  ''' </summary>
  Public Shared Function FindSectionNumber(ByVal isecNum As Integer, ByVal secMap As SortedList(Of Integer, SymbolSection)) As List(Of SymbolSection)
    Dim lSym As New List(Of SymbolSection)
    Dim sym As SymbolSection
    For Each item1 As KeyValuePair(Of Integer, SymbolSection) In secMap
      sym = item1.Value
      If sym.GsaSecNum.Equals(isecNum) Then
        lSym.Add(sym)
      End If
    Next
    Return lSym
  End Function


  ''' <summary>
  ''' Renumbers symbols that share a GSA section number. The search for a free number starts at the
  ''' smallest number in secMap and counts upward, skipping numbers any symbol already holds. The
  ''' symbol being visited, not its twin, takes the free number, and SymbolUidToSecNum is updated
  ''' under its uid. Example: numbers 1, 1 and 2 start the search at 1, skip 1 and 2, and give the
  ''' first symbol visited with 1 the number 3.
  ''' </summary>
  Public Shared Function EditSectionMap(ByRef secMap As SortedList(Of Integer, SymbolSection), ByRef SymbolUidToSecNum As SortedList(Of String, Integer)) As Boolean


    ' iMin starts at 1000000000 and drops to the smallest GsaSecNum in secMap; with an empty
    ' secMap the loops below do nothing.
    Dim iMin As Integer = 1000000000
    For Each item1 As KeyValuePair(Of Integer, SymbolSection) In secMap
      Dim sym As SymbolSection
      sym = item1.Value
      If sym.GsaSecNum < iMin Then
        iMin = sym.GsaSecNum
      End If
    Next
    Dim lSym As New List(Of SymbolSection)
    For Each item1 As KeyValuePair(Of Integer, SymbolSection) In secMap
      Dim sym As SymbolSection
      sym = item1.Value
      lSym.Clear()
      lSym = FindSectionNumber(sym.GsaSecNum, secMap)
      For i As Integer = 0 To lSym.Count - 1
        If sym.Equals(lSym(i)) Then
          Continue For
        End If
        ' IsSectionNumberExist scans the whole of secMap for each candidate, so a run of taken
        ' numbers costs one full scan per number.
        While IsSectionNumberExist(iMin, secMap)
          iMin = iMin + 1
        End While
        sym.GsaSecNum = iMin
        SymbolUidToSecNum.Item(sym.uid) = sym.GsaSecNum
      Next
    Next
  End Function

  ''' <summary>
  ''' Checks that the lists have the same length and that each item of List1 occurs in List2,
  ''' ignoring order. Repeats are not counted, so [1, 1, 2] and [1, 2, 2] compare as equal.
  ''' </summary>
  Public Shared Function CompareList(ByVal List1 As List(Of Integer), ByVal List2 As List(Of Integer)) As Boolean
    If Not List1.Count.Equals(List2.Count) Then
      Return False
    End If
    For i As Integer = 0 To List1.Count - 1
      If Not List2.Contains(List1(i)) Then
        Return False
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' Reports how the sections in m_newSections would map. For each key the description, shortened
  ''' by GetRealDesc, is added to NewSecMap; for framing or column usage a "Used as ... in GSA:-
  ''' desc" line goes to unMap, and when SectionToRevitFamily reports a duplicate that was found, a
  ''' line naming the family and type with ".rfa" also goes to trialMap. Sections without a
  ''' description add nothing.
  ''' </summary>
  Public Shared Sub ListofUnmappedSection(ByRef m_gsaObj As GsaComUtil, ByRef m_newSections As SortedList(Of Integer, SymbolSection), ByRef ELOrMe As String, ByRef bMemberType As Boolean, ByRef strVer As String, ByRef strInc As String, ByRef NewSecMap As List(Of String), ByRef unMap As List(Of String), ByRef trialMap As List(Of String))
    Dim iTotalSec As Integer = m_newSections.Count - 1
    Dim strsecname As String
    Dim strsecdes As String
    Dim str As String = ""
    strsecname = ""
    strsecdes = ""
    Dim itotalnumSec As Integer
    itotalnumSec = 0
    Dim bDuplicate As Boolean = False
    Dim bFound As Boolean = False
    Dim strFamilyType As String = ""
    Dim RealSecdes As String = ""
    For imin As Integer = 0 To iTotalSec
      bDuplicate = False
      strFamilyType = ""
      Dim iValue As Integer = m_newSections.Keys.Item(imin)
      ' In this overload the description comes from the fifth argument of Section, str, which is
      ' also what SectionToRevitFamily receives below.
      If m_gsaObj.Section(iValue, strsecname, strsecdes, itotalnumSec, str) Then

        If Not String.IsNullOrEmpty(str) Then
          RealSecdes = GetRealDesc(str)
          NewSecMap.Add(RealSecdes)
          Dim Usage As GsaComUtil.SectionUsage = m_gsaObj.SectionUsageType(ELOrMe, iValue, strVer, strInc, bMemberType)
          If (Usage.Equals(GsaComUtil.SectionUsage.ASFraming) OrElse Usage.Equals(GsaComUtil.SectionUsage.ASColumn)) Then
            ' strFamilyType is reset at the top of each pass and filled here with the type name
            ' used in the trialMap text.
            Dim insname As String = m_gsaObj.SectionToRevitFamily(str, Usage, strFamilyType, bDuplicate, bFound)
            If (bDuplicate.Equals(False)) Then
              If Usage.Equals(GsaComUtil.SectionUsage.ASFraming) Then
                unMap.Add("Used as Framing in GSA:- " & RealSecdes)
              Else
                unMap.Add("Used as Column in GSA:- " & RealSecdes)
              End If

            Else
              If (bFound.Equals(True)) Then
                If (Usage.Equals(GsaComUtil.SectionUsage.ASFraming)) Then
                  unMap.Add("Used as Framing in GSA:- " & RealSecdes)
                  trialMap.Add("Used as Framing in GSA:- " & RealSecdes & " - " & insname & " - " & strFamilyType & ".rfa")
                Else
                  unMap.Add("Used as Column in GSA:- " & RealSecdes)
                  trialMap.Add("Used as Column in GSA:- " & RealSecdes & " - " & insname & " - " & strFamilyType & ".rfa")
                End If
              End If
            End If
          End If

        End If
      End If
    Next
  End Sub


  ''' <summary>
  ''' Looks for Desc in the first column of the grid using the cell value's Equals. The loop stops
  ''' before the last row, which in an editable grid is the empty new row, and a Nothing grid gives
  ''' False.
  ''' </summary>
  Private Shared Function SecDescFoundInGridView(ByRef Desc As String, ByRef grdView As DataGridView) As Boolean
    If Not grdView Is Nothing Then

      Dim iCount As Integer = 0
      For iCount = 0 To grdView.Rows.Count - 2
        If grdView.Rows(iCount).Cells(0).Value.Equals(Desc) Then
          Return True
        End If
      Next
    End If
    Return False
  End Function
  ''' <summary>
  ''' Decides from the first framing or column instance in the document alone: True when that
  ''' instance has the section unique id parameter bound. No such instance gives False, and later
  ''' instances are never checked.
  ''' </summary>
  Public Shared Function IsGSASharedParameterExist(ByRef m_revitObj As UIApplication) As Boolean
    Dim pCat1Filter As ElementFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
    Dim pCat2Filter As ElementFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)
    Dim multiCatFilter As LogicalOrFilter = New LogicalOrFilter(pCat2Filter, pCat1Filter)
    Dim oCollector As FilteredElementCollector = New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
    oCollector.WherePasses(multiCatFilter)

    Dim iter As System.Collections.Generic.IEnumerator(Of Element) = oCollector.GetEnumerator()
    iter.Reset()
    While iter.MoveNext
      If TypeOf (iter.Current) Is FamilyInstance Then

        Dim fam As FamilyInstance = CType(iter.Current, FamilyInstance)

        Return FindGSASectionUID(fam)
      End If
    End While
    Return False
  End Function

  ''' <summary>
  ''' True when any framing or column instance's explicit flag parses to elem; flag text that is not
  ''' a number parses to 0, so elem 0 also matches it.
  ''' </summary>
  Public Shared Function IsExplicitInSharedParameter(ByRef m_revitObj As UIApplication, elem As Integer) As Boolean
    Dim pCat1Filter As ElementFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
    Dim pCat2Filter As ElementFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)
    Dim multiCatFilter As LogicalOrFilter = New LogicalOrFilter(pCat2Filter, pCat1Filter)
    Dim oCollector As FilteredElementCollector = New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
    oCollector.WherePasses(multiCatFilter)
    Dim oParameter As Parameter = Nothing
    Dim iter As System.Collections.Generic.IEnumerator(Of Element) = oCollector.GetEnumerator()
    iter.Reset()
    While iter.MoveNext
      If TypeOf (iter.Current) Is FamilyInstance Then

        Dim fam As FamilyInstance = CType(iter.Current, FamilyInstance)

        If IsFraming(fam) Then
          oParameter = fam.Parameter(GetUIDFromParameter(GSAParameter.Explicit_F))
        Else
          oParameter = fam.Parameter(GetUIDFromParameter(GSAParameter.Explicit_C))
        End If
        If Not (oParameter Is Nothing) AndAlso Not String.IsNullOrEmpty(oParameter.AsString()) Then
          Dim iVal As Integer = -1
          Integer.TryParse(oParameter.AsString, iVal)
          If iVal.Equals(elem) Then
            Return True
          End If
        End If
      End If
    End While
    Return False
  End Function
  ''' <summary>
  ''' Reports whether the parameter with pParamGuid is bound on any element of the given category:
  ''' grids, levels, framing or columns. It returns True as soon as one element has it, and also
  ''' True when the category has no elements at all, which makes CreateSharedParameter skip binding.
  ''' It returns False only when elements exist and none has the parameter.
  ''' </summary>
  Public Shared Function IsSharedParameterExist(ByRef m_revitObj As UIApplication, ByVal pParamGuid As System.Guid, bBuilIn As BuiltInCategory) As Boolean
    Dim pCatFilter As LogicalOrFilter = Nothing
    Dim oCollector As FilteredElementCollector = New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
    ' Only these four categories get a filter; any other value leaves the collector unfiltered and
    ' its elements are tested as family instances.
    If bBuilIn.Equals(BuiltInCategory.OST_Grids) Then
      Dim pCat1Filter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_Grids)
      oCollector.WherePasses(pCat1Filter)
    ElseIf (bBuilIn.Equals(BuiltInCategory.OST_Levels)) Then
      Dim pCat2Filter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_Levels)
      oCollector.WherePasses(pCat2Filter)
    ElseIf (bBuilIn.Equals(BuiltInCategory.OST_StructuralFraming)) Then
      Dim pCat3Filter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
      oCollector.WherePasses(pCat3Filter)
    ElseIf (bBuilIn.Equals(BuiltInCategory.OST_StructuralColumns)) Then
      Dim pCat4Filter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)
      oCollector.WherePasses(pCat4Filter)
    End If

    Dim iter As System.Collections.Generic.IEnumerator(Of Element) = oCollector.GetEnumerator()

    iter.Reset()
    Dim iTotal As Integer = 0
    While iter.MoveNext
      iTotal = iTotal + 1
      If bBuilIn.Equals(BuiltInCategory.OST_Grids) Then
        If TypeOf (iter.Current) Is Grid Then


          Dim g As Grid = CType(iter.Current, Grid)

          Dim pValue As Parameter

          pValue = g.Parameter(pParamGuid)
          If (Not (pValue) Is Nothing) Then
            Return True
          End If
        End If
      ElseIf (bBuilIn.Equals(BuiltInCategory.OST_Levels)) Then
        If TypeOf (iter.Current) Is Autodesk.Revit.DB.Level Then


          Dim g As Autodesk.Revit.DB.Level = CType(iter.Current, Autodesk.Revit.DB.Level)

          Dim pValue As Parameter
          pValue = g.Parameter(pParamGuid)
          If (Not (pValue) Is Nothing) Then
            Return True
          End If
        End If
      Else
        If TypeOf (iter.Current) Is FamilyInstance Then


          Dim fam As FamilyInstance = CType(iter.Current, FamilyInstance)

          Dim pValue As Parameter

          pValue = fam.Parameter(pParamGuid)
          If (Not (pValue) Is Nothing) Then
            Return True
          End If
        End If
      End If
    End While
    If (iTotal < 1) Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Key prefixes "FRAMING -" and "COLUMN -" shared by the three overloads, so keys built from a
  ''' flag, a usage or an instance agree. The usage overload gives "COLUMN -" for any usage other
  ''' than ASFraming, and the instance overload gives "FRAMING -" for any type other than Column,
  ''' beams and braces included.
  ''' </summary>
  Public Shared Function KeyForMap(Optional ByVal framing As Boolean = True) As String
    If framing Then
      Return "FRAMING" & " " & "-"
    Else
      Return "COLUMN" & " " & "-"
    End If

  End Function
  Public Shared Function KeyForMap(ByVal usage As GsaComUtil.SectionUsage) As String
    If usage.Equals(GsaComUtil.SectionUsage.ASFraming) Then
      Return "FRAMING" & " " & "-"
    Else
      Return "COLUMN" & " " & "-"
    End If

  End Function

  Public Shared Function KeyForMap(ByVal instance As FamilyInstance) As String
    If StructuralType.Column.Equals(instance.StructuralType) Then
      Return "COLUMN" & " " & "-"
    Else
      Return "FRAMING" & " " & "-"
    End If

  End Function

  ''' <summary>
  ''' Lets the user pick a CSV file and writes a header row followed by every grid row except the
  ''' last new-row placeholder, one cell per grid column as text. The header holds the names
  ''' ImportCSV searches for to locate its columns. Errors, such as a cell whose Value is Nothing,
  ''' are shown in a message box. The result is True whether the dialog was cancelled, the export
  ''' failed or it succeeded.
  ''' </summary>
  Public Shared Function ExportCSV(ByVal grdFraming As DataGridView) As Boolean
    Dim csvFile As New SaveFileDialog
    csvFile.Title = "Save file"
    csvFile.InitialDirectory = "C:\"
    csvFile.Filter = "CSV Files (*.csv)|*.csv"
    csvFile.FilterIndex = 2
    csvFile.RestoreDirectory = True
    csvFile.FileName = "Export"
    Cursor.Current = Cursors.WaitCursor
    Try
      If (csvFile.ShowDialog() = DialogResult.OK) Then
        Using writer As New CsvFileWriter(csvFile.FileName)

          Dim firstRow As CsvRow = New CsvRow()
          firstRow.Add("GSA_Section_Description")
          firstRow.Add("Revit_Family_Type")
          firstRow.Add("Revit_Family")
          writer.WriteRow(firstRow)
          ' Row values follow the grid's column order, so the header above matches the data only
          ' while the grid's columns are in that order.
          For r As Integer = 0 To grdFraming.Rows.Count - 2
            Dim row As CsvRow = New CsvRow()
            For c As Integer = 0 To grdFraming.ColumnCount - 1
              row.Add(grdFraming.Rows(r).Cells(c).Value.ToString())
            Next
            writer.WriteRow(row)
          Next

        End Using
      End If
    Catch ex As Exception
      System.Windows.Forms.MessageBox.Show(ex.ToString())
    End Try
    Cursor.Current = Cursors.Default
    Return True
  End Function

  ''' <summary>
  ''' Merges a mapping CSV into dtable and shows the result in grdFraming. The grid's complete rows
  ''' are first copied into dtable, skipping descriptions already there; then the header row gives
  ''' the positions of GSA_Section_Description, Revit_Family_Type and Revit_Family, and each later
  ''' row adds a new description or updates the type and family of an existing one. dtable.Rows.Find
  ''' needs a primary key on the description column. A cancelled dialog returns True, and only an
  ''' exception returns False, after a message.
  ''' </summary>
  Public Shared Function ImportCSV(ByRef dtable As DataTable, ByRef grdFraming As DataGridView) As Boolean
    Dim iIndexDesc As Integer = -1
    Dim iIndexFamily As Integer = -1
    Dim iIndexRevFamilyT As Integer = -1
    Dim bDescExist As Boolean = False
    Dim bRevFamilyExist As Boolean = False
    Dim bIndex As Boolean = False

    Dim OpenCSVFromLocation As New OpenFileDialog
    OpenCSVFromLocation.Title = "Open File Dialog"
    OpenCSVFromLocation.InitialDirectory = "C:\"
    OpenCSVFromLocation.Filter = "CSV Files (*.csv)|*.csv"
    OpenCSVFromLocation.FilterIndex = 2
    OpenCSVFromLocation.RestoreDirectory = True
    Dim iLoop1 As Integer = 0 'This is used to find the column number
    Dim StrImportFile As String
    Dim Sec_Desc As String = ""
    Dim Revit_Family_Type As String = ""
    Dim Revit_Family As String = ""
    Dim iSourceFileRowCounter As Integer = 0

    Dim bSecDescIsthere As Boolean = False
    Dim bRevFamilyTypeIsaThere As Boolean = False
    Dim bRevFamilyIsthere As Boolean = False
    Dim bRowHasBeenProcessed As Boolean = False
    Dim listDuplicate As New List(Of String)
    Dim listPrev As New List(Of String)

    Dim dialogRes As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.Yes
    If dialogRes.Equals(Windows.Forms.DialogResult.Yes) AndAlso OpenCSVFromLocation.ShowDialog() = DialogResult.OK Then
      Try
        Cursor.Current = Cursors.WaitCursor


        ' With a current cell, rows 0 to the second-last grid row are copied; without one,
        ' secondFocusRow stays 0 and only row 0 is considered.
        Dim intialFocusRow As Integer = 0
        Dim secondFocusRow As Integer = 0
        If Not grdFraming.CurrentCell Is Nothing Then
          intialFocusRow = grdFraming.CurrentCell.RowIndex
          If intialFocusRow.Equals(grdFraming.Rows.Count - 2) Then
            intialFocusRow = intialFocusRow + 1
          End If
          secondFocusRow = grdFraming.Rows.Count - 2
        End If
        Dim iCurDisplayRow As Integer = intialFocusRow 'We will decrement this to fill the value
        Dim iCurDatasoruce As Integer = intialFocusRow
        Dim iTotalDataRow As Integer = dtable.Rows.Count
        For iCount1 As Integer = 0 To secondFocusRow
          If grdFraming.Rows(iCount1) Is Nothing Then
            Continue For
          End If
          Dim newrow As DataRow = dtable.NewRow()
          ' A row missing any of its three cells is skipped, though a present description cell is
          ' still added to listDuplicate first.
          If grdFraming.Rows(iCount1).Cells(0).Value Is Nothing Then
            Continue For
          End If

          newrow(0) = grdFraming.Rows(iCount1).Cells(0).Value.ToString
          listDuplicate.Add(grdFraming.Rows(iCount1).Cells(0).Value.ToString)
          If grdFraming.Rows(iCount1).Cells(1).Value Is Nothing Then
            Continue For
          End If
          newrow(1) = grdFraming.Rows(iCount1).Cells(1).Value.ToString

          If grdFraming.Rows(iCount1).Cells(2).Value Is Nothing Then
            Continue For
          End If
          newrow(2) = grdFraming.Rows(iCount1).Cells(2).Value.ToString
          ' Existence is checked by scanning every row's description text, so a description
          ' already in dtable keeps its current type and family at this stage.
          Dim bExist As Boolean = dtable.Select().ToList().Exists(Function(row As DataRow) row(0).ToString() = newrow(0).ToString())
          If bExist.Equals(False) Then
            dtable.Rows.Add(newrow)
          End If
        Next
        StrImportFile = OpenCSVFromLocation.FileName
        Dim bFirstRow As Boolean = True
        Using reader As New CsvFileReader(StrImportFile)
          Dim row As New CsvRow()
          While reader.ReadRow(row)
            bSecDescIsthere = False
            bRevFamilyTypeIsaThere = False
            bRevFamilyIsthere = False
            Sec_Desc = ""
            Revit_Family_Type = ""
            Revit_Family = ""
            iLoop1 = 0
            iSourceFileRowCounter = 0
            bRowHasBeenProcessed = False
            If iSourceFileRowCounter > 0 AndAlso Not bDescExist AndAlso Not bRevFamilyExist AndAlso Not bIndex Then
              MessageBox.Show(" File is not is correct format. Make sure first row should have value GSA_Section_Description, Revit_Family_Type,Revit_Family ")
              Return False
            End If


            ' The header names are expected in the first row; data values are read only after all
            ' three names have been seen and only from rows after the first.
            For Each data As String In row
              If data.Equals("GSA_Section_Description") Then
                iIndexDesc = iLoop1
                bDescExist = True
              End If
              If data.Equals("Revit_Family_Type") Then
                iIndexFamily = iLoop1
                bRevFamilyExist = True
              End If
              If data.Equals("Revit_Family") Then
                iIndexRevFamilyT = iLoop1
                bIndex = True
              End If
              If (bDescExist.Equals(True) AndAlso bRevFamilyExist.Equals(True) AndAlso bIndex.Equals(True)) Then
                If bFirstRow.Equals(False) Then
                  If iIndexDesc.Equals(iSourceFileRowCounter) Then
                    bSecDescIsthere = True
                    Sec_Desc = data
                    If listDuplicate.Contains(Sec_Desc) Then
                      If listPrev.Contains(Sec_Desc).Equals(False) Then
                        listPrev.Add(Sec_Desc)
                      End If
                    End If

                    If listDuplicate.Contains(Sec_Desc).Equals(False) Then
                      listDuplicate.Add(Sec_Desc)
                    End If

                  End If
                  'Find section description in the list

                  If iIndexFamily.Equals(iSourceFileRowCounter) Then
                    bRevFamilyTypeIsaThere = True
                    Revit_Family_Type = data
                  End If
                  If (iIndexRevFamilyT.Equals(iSourceFileRowCounter)) Then
                    bRevFamilyIsthere = True
                    Revit_Family = data
                  End If
                  ' iSourceFileRowCounter counts the cells of the current data row and serves as
                  ' the column index compared with the three header positions; it restarts at 0
                  ' for every row.
                  iSourceFileRowCounter = iSourceFileRowCounter + 1
                  If bSecDescIsthere.Equals(True) AndAlso bRevFamilyTypeIsaThere.Equals(True) AndAlso bRevFamilyIsthere.Equals(True) Then

                    If String.IsNullOrEmpty(data).Equals(True) Then
                      Continue For
                    End If
                    Dim droww As DataRow = dtable.NewRow()
                    droww(0) = Sec_Desc
                    droww(1) = Revit_Family_Type
                    droww(2) = Revit_Family
                    ' Once all three values of a row are known, the row is written: a new
                    ' description is added, and an existing one gets its type and family replaced
                    ' through Rows.Find. Under the header order desc, type, family, the file row
                    ' "A1, T2, F3" sets an existing A1 row to type T2 and family F3. Later cells
                    ' of the same row repeat this write with the same values.
                    Dim bExist As Boolean = dtable.Select().ToList().Exists(Function(row1 As DataRow) row1(0).ToString() = droww(0).ToString())
                    If bExist.Equals(False) Then
                      dtable.Rows.Add(droww)
                    Else
                      Dim pdr1 As DataRow
                      pdr1 = dtable.Rows.Find(Sec_Desc)
                      If Not (pdr1 Is Nothing) Then
                        pdr1.Item(1) = droww(1)
                        pdr1.Item(2) = droww(2)
                      Else
                        Try
                          dtable.Rows.Add(droww)
                        Catch ex As Exception

                        End Try
                      End If
                    End If

                  End If
                End If
              End If
              iLoop1 = iLoop1 + 1

            Next
            bFirstRow = False
          End While
        End Using

        ' Rebinding the grid to dtable replaces whatever the grid showed with the merged table.
        grdFraming.DataSource = dtable
        grdFraming.Refresh()
        Cursor.Current = Cursors.Default
      Catch ex As Exception
        Cursor.Current = Cursors.Default
        MessageBox.Show("Something went wrong while import.")
        Return False
      End Try
    End If
    Return True
  End Function

  ''' <summary>
  ''' Pastes clipboard text into dtable: each line is split on tabs and commas with empty pieces
  ''' dropped, and a line with at least three pieces fills the three table columns from its first
  ''' three. A description already in the table updates that row's other two columns, and a new one
  ''' adds a row. Descriptions that were present before the paste are listed afterwards in a message
  ''' box, and any exception shows a message and returns False.
  ''' </summary>
  Public Shared Function PasteClipboard(ByRef grdFraming As DataGridView, ByRef dtable As DataTable) As Boolean
    Try
      Dim str As String = Clipboard.GetText
      ' Splitting on CR and LF separately leaves an empty string between them for Windows line
      ' ends, which the Length check below skips: "A\tF\tT\r\nB,G,U" gives the lines "A\tF\tT", ""
      ' and "B,G,U".
      Dim rows As String() = str.Split(New Char() {vbCr(0), vbLf(0)})
      Dim parts As String()
      Dim bFirstRowValue As Boolean

      'For storing the section description which are poorly used
      Dim couldntUsed As New List(Of String)
      Dim prevrow As Integer
      Dim listdesc As New List(Of String)()
      ' listdesc starts with every description already in the table, so a pasted description found
      ' in it is recorded in couldntUsed for the final message.
      For Each row As DataRow In dtable.Rows
        If Not row.IsNull(0) Then
          listdesc.Add(row.Item(0).ToString())
        End If

      Next
      Dim iinitialfocusRow As Integer = 0
      If Not grdFraming.CurrentCell Is Nothing Then
        iinitialfocusRow = grdFraming.CurrentCell.RowIndex
      End If
      'prevrow is the rows that where correclty filled and pasteed 
      prevrow = iinitialfocusRow
      Dim currentrow As Integer = iinitialfocusRow
      Dim totalRow As Integer = dtable.Rows.Count
      For Each row As String In rows
        If row.Length > 0 Then
          ' Because empty pieces are dropped, a blank middle field shifts the rest left, so
          ' "A\t\tT" gives two pieces and is skipped; a comma inside a value also splits it.
          parts = row.Split(New String() {vbTab, ","},
                        StringSplitOptions.RemoveEmptyEntries)

          Dim newRow As DataRow = dtable.NewRow
          If parts.GetLength(0) >= 3 Then
            bFirstRowValue = False
            For i As Integer = 0 To 2
              If bFirstRowValue.Equals(True) Then
                Continue For
              End If
              Dim sDescription As String = "Nothing"
              If String.IsNullOrEmpty(parts(i)) Then
                sDescription = "Nothing"
              Else
                sDescription = parts(i)
              End If

              If i.Equals(0) Then
                If listdesc.Contains(sDescription) Then
                  If couldntUsed.Contains(sDescription).Equals(False) Then
                    couldntUsed.Add(sDescription)
                  End If
                End If
                'Find the has index and add this
                If listdesc.Contains(sDescription).Equals(False) Then
                  listdesc.Add(sDescription)
                End If

              End If
              newRow(i) = sDescription
            Next

            ' While currentrow is below the table's starting row count, a row found by its
            ' description is overwritten and a missing one is added; past that count, existence is
            ' checked by scanning before Find. Both paths end in the same add-or-update, and an
            ' Add that throws, such as on a key clash, is ignored.
            If currentrow < totalRow Then
              Dim pdr As DataRow
              pdr = dtable.Rows.Find(newRow(0))
              If Not pdr Is Nothing Then
                pdr.Item(0) = newRow(0)
                pdr.Item(1) = newRow(1)
                pdr.Item(2) = newRow(2)
                currentrow = currentrow + 1
              Else
                Try
                  dtable.Rows.Add(newRow)
                  currentrow = currentrow + 1
                Catch ex As Exception

                End Try
              End If
            Else
              Dim bExist As Boolean = dtable.Select().ToList().Exists(Function(row1 As DataRow) row1(0).ToString() = newRow(0).ToString())
              If bExist.Equals(False) Then
                dtable.Rows.Add(newRow)
                currentrow = currentrow + 1
              Else
                Dim pdr As DataRow
                pdr = dtable.Rows.Find(newRow(0))
                If Not pdr Is Nothing Then
                  pdr.Item(1) = newRow(1)
                  pdr.Item(2) = newRow(2)
                Else
                  Try
                    dtable.Rows.Add(newRow)
                  Catch ex As Exception

                  End Try
                End If
              End If
              prevrow = prevrow + 1
            End If
          End If
        End If
      Next
      grdFraming.DataSource = dtable
      grdFraming.Refresh()
      ' Lists every pasted description that was already in the table, one per line.
      If couldntUsed.Count > 0 Then
        Dim desc As String = ""
        For i As Integer = 0 To couldntUsed.Count - 1
          desc = desc & couldntUsed.Item(i) & System.Environment.NewLine
        Next
        MessageBox.Show("Following section description has duplicate entry and couldn't be imported" & System.Environment.NewLine & desc)
      End If
    Catch ex As Exception
      MessageBox.Show("Something went wrong while import.")
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Copies the grid's selected cells to the clipboard in the formats DataGridView supplies,
  ''' tab-separated text among them, which PasteClipboard can read back.
  ''' </summary>
  Public Shared Sub CopyClipboard(ByRef dgData As DataGridView)
    Dim d As DataObject = dgData.GetClipboardContent
    Clipboard.SetDataObject(d)
  End Sub
  ''' <summary>
  ''' Deletes the table row shown in the current grid row. Errors, such as having no current
  ''' cell, are ignored.
  ''' </summary>
  Public Shared Sub DeleteRecord(ByRef dgData As DataGridView, ByRef dtable As DataTable)
    Try
      Dim iSelectedRow As Integer = dgData.CurrentCell.RowIndex

      ' DataRowView.Delete marks the bound row as deleted in its table, or removes it outright
      ' when it was added since the last AcceptChanges.
      CType(dgData.Rows(iSelectedRow).DataBoundItem, DataRowView).Delete()
    Catch ex As Exception

    End Try
  End Sub
End Class
