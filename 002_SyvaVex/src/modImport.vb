' Holds the importer's module-wide state and three routines that record which Revit columns,
' beams, braces, floors and walls correspond to more than one meshed object. Each public
' Get…MappingList function resets its shared 1-based array and counter (MappedColumns with
' NumberMappedColumns, and so on) and walks the Revit elements of one class, limited by
' DoRevitSelectedItemsOnly. For each element it reads the string parameter "ETABS GUID" and asks
' AutoDeskModel for the meshed indices, using the element id, that GUID and the element's
' UniqueId. The results are therefore only as current as the data AutoDeskModel holds when the
' function is called. The private FindMeshed* helpers find the same kind of indices by scanning
' AutoDeskModel's line, floor or wall lists for a matching Revit unique id.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System
Imports System.Xml
Imports System.Reflection
Imports System.Windows.Forms

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI

Partial Module modImport
    ''' <summary>
    ''' Release, build and program version strings are compile-time constants; the running Revit
    ''' values are kept separately in CurrentRevitRelease and CurrentRevitBuild.
    ''' </summary>
    Public Const RevitRelease As String = "2015"
    Public Const ConstRevitBuild As String = "20130308_1515"
    Public Const ProgramVersion As String = "2015.0"

    Public Const PROGRAMFORRELEASE As Boolean = True
    Public sForm As FrmStatus
    ''' <summary>
    ''' Declared with New, so one options form exists as soon as the module is first used; sForm has
    ''' no such initializer and stays Nothing until it is assigned.
    ''' </summary>
    Public oForm As New frmOptions

    ''' <summary>
    ''' Chooses how GetRevitAndETABSLineMappingList classifies a line: with 3 or 4 the type comes
    ''' from the analytical curve's end points, and with any other value it comes from the family
    ''' instance's StructuralType.
    ''' </summary>
    Public EXRFileVersionNumber As Integer = 3

    Public CurrentRevitRelease As String
    Public CurrentRevitBuild As String
    Public CurrentRevitLanguage As Autodesk.Revit.ApplicationServices.LanguageType

    ''' <summary>
    ''' Unit-conversion factors, declared without As clauses, so each constant takes the type of its
    ''' literal.
    ''' </summary>
    Public Const ToMetricUnitWeight = 0.010764
    Public Const GravityAcceleration = 32.174
    Public Const OneKipInNewton = 4448.222
    Public Const OneMeterInFeet = 3.280839895013123
    Public Const OneKipInKgFt = 14593.904199475062
    Public Const ToMetricStress = 0.334554
    Public Const ToImperialUnitWeight = 6.365827
    Public Const OneSlugInKilograms = 14.5939

    ''' <summary>
    ''' Comparison tolerances; RelMatPropTolerance is a ratio, while AbsMatPropTolerance is an
    ''' absolute amount.
    ''' </summary>
    Public Const Tolerance = 0.01
    Public Const RelMatPropTolerance As Double = 0.01
    Public Const AbsMatPropTolerance As Double = 210152.2204724409

    ''' <summary>
    ''' Per-category switches for replacing a Revit element with its meshed pieces; the functions in
    ''' this module only build the mapping lists and do not read these flags.
    ''' </summary>
    Friend ColumnDeleteAndCreatedETABMeshedOnes As Boolean
    Friend BeamBraceDeleteAndCreatedETABMeshedOnes As Boolean
    Friend FloorDeleteAndCreatedETABMeshedOnes As Boolean
    Friend WallDeleteAndCreatedETABMeshedOnes As Boolean

    ''' <summary>
    ''' Per-category import switches; this module declares them but none of its functions reads
    ''' them.
    ''' </summary>
    Friend ImportWalls As Boolean
    Friend ImportGrids As Boolean
    Friend ImportFrames As Boolean
    Friend ImportFloors As Boolean
    Friend ImportOpenings As Boolean
    Friend ImportLoadCombos As Boolean
    Friend ImportPointLoads As Boolean
    Friend ImportLineLoads As Boolean
    Friend ImportAreaLoads As Boolean
    Friend ImportGeometry As Boolean
    Friend ImportDesigns As Boolean

    Friend NoEOpenings As Integer

    ''' <summary>
    ''' Module-private flags, initially False, for the structural column, beam and brace categories.
    ''' </summary>
    Private StructuralColumnWarning As Boolean = False
    Private StructuralBeamWarning As Boolean = False
    Private StructuralBraceWarning As Boolean = False

    Private tmpNumberRevitOpenings As Integer

    ''' <summary>
    ''' Compares keys with StringComparer.OrdinalIgnoreCase, so keys that differ only in letter case
    ''' count as the same key and lookups ignore case.
    ''' </summary>
    Friend InternationalToEnglishFamilyAndParameterDictionary As SortedDictionary(Of String, String) = New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) 'used for international support of family names and parameters

    ''' <summary>
    ''' Upper-case family names; the column names use hyphens throughout, while most beam and tee
    ''' names use a space after the first word.
    ''' </summary>
    Friend strCONCRETE_RECTANGULAR_COLUMN As String = "CONCRETE-RECTANGULAR-COLUMN"
    Friend strCONCRETE_ROUND_COLUMN As String = "CONCRETE-ROUND-COLUMN"
    Friend strCONCRETE_SQUARE_COLUMN As String = "CONCRETE-SQUARE-COLUMN"
    Friend strPRECAST_RECTANGULAR_COLUMN As String = "PRECAST-RECTANGULAR COLUMN"
    Friend strPRECAST_DOUBLE_TEE As String = "PRECAST-DOUBLE TEE"
    Friend strPRECAST_INVERTED_TEE As String = "PRECAST-INVERTED TEE"
    Friend strPRECAST_L_SHAPED_BEAM As String = "PRECAST-L SHAPED BEAM"
    Friend strPRECAST_RECTANGULAR_BEAM As String = "PRECAST-RECTANGULAR BEAM"
    Friend strCONCRETE_RECTANGULAR_BEAM As String = "CONCRETE-RECTANGULAR BEAM"
    Friend strPRECAST_SINGLE_TEE As String = "PRECAST-SINGLE TEE"

    Friend strPlate As String = "PLATE"
    Friend strRoundBar As String = "ROUND BAR"

    ''' <summary>
    ''' Upper-case dimension parameter names used alongside the family names above.
    ''' </summary>
    Friend strDEPTH As String = "DEPTH"
    Friend strWIDTH As String = "WIDTH"
    Friend strSTEM_WIDTH As String = "STEM WIDTH"
    Friend strSLAB_DEPTH As String = "SLAB DEPTH"
    Friend strTEE_WIDTH As String = "TEE WIDTH"
    Friend strSeat As String = "SEAT"
    Friend strLENGTH As String = "LENGTH"
    Friend strTHICKNESS As String = "THICKNESS"
    Friend strAngle As String = "ANGLE"

    ''' <summary>
    ''' Finds a mapping between a Revit Column, Beam, or Brace and the ETABS objects it has been meshed into.
    ''' </summary>
    Public Function GetRevitAndETABSLineMappingList() As Boolean


        ' The mapping arrays are 1-based, so slot 0 is never filled; 100 is only a starting
        ' capacity, and all three arrays are cleared on every call.
        ReDim MappedColumns(100)
        NumberMappedColumns = 0

        ReDim MappedBeams(100)
        NumberMappedBeams = 0

        ReDim MappedBraces(100)
        NumberMappedBraces = 0

        Dim RevitColumns As ICollection(Of ElementId)
        Dim selElement As Element
        Dim strInGUID As String
        Dim InstanceID As Integer
        Dim IDString As String
        Dim tFamInst As FamilyInstance
        Dim EID As ElementId
        Dim RevitLinesList As List(Of Integer)
        Dim AnaModel As AnalyticalModel
        Dim eType As Integer


        ' Elements are fetched from the active UI document, so this needs an open project.
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        'Collect all family instances from the Revit model
        RevitColumns = RevitDBUtils.GetElementsOfClass(GetType(FamilyInstance), DoRevitSelectedItemsOnly)

        ' Everything up to the final trims is guarded, so an error partway through leaves whatever
        ' was mapped before it.
        Try
            For Each EID In RevitColumns

                selElement = doc.GetElement(EID)
                ' Skips ids that do not resolve to a FamilyInstance, and also skips instances
                ' whose analytical model is absent or is not a single curve, because only a single
                ' curve has clear end points to classify.
                tFamInst = TryCast(selElement, FamilyInstance)
                If tFamInst Is Nothing Then
                    Continue For
                End If
                AnaModel = tFamInst.GetAnalyticalModel()
                If AnaModel Is Nothing OrElse Not AnaModel.IsSingleCurve Then
                    Continue For
                End If

                Dim famInstType As StructuralType = tFamInst.StructuralType

                eType = 0
                If EXRFileVersionNumber = 3 Or EXRFileVersionNumber = 4 Then 'for version 3 and 4 exr files determine the line type from the end points of the analytical curve
                    ' Tessellate returns 2 points for a straight line but more for a curved one,
                    ' so the type is taken from the first and last points; for example, 5 points
                    ' use lco(0) and lco(4).
                    Dim lco As New List(Of XYZ)(AnaModel.GetCurve().Tessellate())
                    If lco.Count = 2 Then
                        eType = CydeRenGeom.FindLineTypeFromPtsArray(lco(0).X, lco(0).Y, lco(0).Z, lco(1).X, lco(1).Y, lco(1).Z)
                    Else
                        eType = CydeRenGeom.FindLineTypeFromPtsArray(lco(0).X, lco(0).Y, lco(0).Z, lco(lco.Count - 1).X, lco(lco.Count - 1).Y, lco(lco.Count - 1).Z)
                    End If
                Else 'for other versions use the structural type of the Revit Family Instance
                    ' If StructuralType is not Beam, Column or Brace, eType keeps the 0 set just
                    ' above.
                    Select Case famInstType
                        Case StructuralType.Beam
                            eType = eLineObjType.Beam
                        Case StructuralType.Column
                            eType = eLineObjType.Column
                        Case StructuralType.Brace
                            eType = eLineObjType.Brace
                    End Select
                End If


                strInGUID = ""

                ' The GUID string stays empty when GetStringParameter writes nothing back; in
                ' every case the element's id and UniqueId are also passed to the lookup.
                Const strESTAGuid = "ETABS GUID"
                RevitDBUtils.GetStringParameter(selElement, strESTAGuid, strInGUID)
                InstanceID = selElement.Id.IntegerValue
                IDString = selElement.UniqueId
                RevitLinesList = AutoDeskModel.FindMeshedLines(InstanceID, IDString, strInGUID, eType)
                ' Records only elements split into two or more meshed objects; a Nothing result,
                ' an empty list or a single match means there is nothing to map.
                If RevitLinesList Is Nothing OrElse RevitLinesList.Count <= 1 Then
                    Continue For
                End If

                Select Case eType
                    Case eLineObjType.Column
                        NumberMappedColumns = NumberMappedColumns + 1
                        ' Grows the array by 100 beyond the current count when it is full; for
                        ' example, entry 101 finds UBound 100 and resizes to 201 with existing
                        ' entries kept.
                        If UBound(MappedColumns) < NumberMappedColumns Then
                            ReDim Preserve MappedColumns(100 + NumberMappedColumns)
                        End If
                        ' Each entry stores the Revit id, the piece count and a 1-based copy of
                        ' the list; for example, a beam meshed into 3 pieces gets
                        ' ETABSObjectIndex(1..3) = list items 0..2, with item 1 selected first.
                        With MappedColumns(NumberMappedColumns)
                            .RevitID = InstanceID
                            .NumberETABSObjects = RevitLinesList.Count
                            .ETABSSelectedindex = 1
                            ReDim .ETABSObjectIndex(.NumberETABSObjects)
                            For i As Integer = 1 To .NumberETABSObjects
                                .ETABSObjectIndex(i) = RevitLinesList(i - 1)
                            Next i
                        End With

                    Case eLineObjType.Beam
                        NumberMappedBeams = NumberMappedBeams + 1
                        If UBound(MappedBeams) < NumberMappedBeams Then
                            ReDim Preserve MappedBeams(100 + NumberMappedBeams)
                        End If
                        With MappedBeams(NumberMappedBeams)
                            .RevitID = InstanceID
                            .NumberETABSObjects = RevitLinesList.Count
                            .ETABSSelectedindex = 1
                            ReDim .ETABSObjectIndex(.NumberETABSObjects)
                            For i As Integer = 1 To .NumberETABSObjects
                                .ETABSObjectIndex(i) = RevitLinesList(i - 1)
                            Next i
                        End With

                    Case eLineObjType.Brace
                        NumberMappedBraces = NumberMappedBraces + 1
                        If UBound(MappedBraces) < NumberMappedBraces Then
                            ReDim Preserve MappedBraces(100 + NumberMappedBraces)
                        End If
                        With MappedBraces(NumberMappedBraces)
                            .RevitID = InstanceID
                            .NumberETABSObjects = RevitLinesList.Count
                            .ETABSSelectedindex = 1
                            ReDim .ETABSObjectIndex(.NumberETABSObjects)
                            For i As Integer = 1 To .NumberETABSObjects
                                .ETABSObjectIndex(i) = RevitLinesList(i - 1)
                            Next i
                        End With

                End Select

            Next

            ' Trims each array to its count so that UBound equals the number of mapped elements;
            ' with none mapped, only the unused slot 0 is left.
            ReDim Preserve MappedColumns(NumberMappedColumns)
            ReDim Preserve MappedBeams(NumberMappedBeams)
            ReDim Preserve MappedBraces(NumberMappedBraces)
        Catch e As Exception
            ' On failure the message is shown, the arrays are trimmed to the entries filled so
            ' far, and False is returned, so callers can still read a consistent partial list.
            MsgBox(e.Message)
            ReDim Preserve MappedColumns(NumberMappedColumns)
            ReDim Preserve MappedBeams(NumberMappedBeams)
            ReDim Preserve MappedBraces(NumberMappedBraces)
            Return False
        End Try


        Return True

    End Function 'GetRevitAndETABSLineMappingList

    Public Function GetRevitAndETABSFloorMappingList() As Boolean

        ' Same pattern as the line mapping, but for Floor elements only; there is no Try block
        ' here, so an exception goes to the caller and MappedFloors is left untrimmed.
        ReDim MappedFloors(100)
        NumberMappedFloors = 0


        Dim RevitFloors As ICollection(Of ElementId)
        Dim selElement As Element
        Dim strInGUID As String
        Dim InstanceID As Integer
        Dim tFamInst As Floor
        Dim EID As ElementId
        Dim RevitLinesList As List(Of Integer)
        Dim doc As Document

        'Collect all floors from the revit model
        RevitFloors = RevitDBUtils.GetElementsOfClass(GetType(Floor), DoRevitSelectedItemsOnly)
        doc = pApplication.ActiveUIDocument.Document

        ' Ids that do not resolve to a Floor are skipped.
        For Each EID In RevitFloors

            selElement = doc.GetElement(EID)
            tFamInst = TryCast(selElement, Floor)
            If tFamInst Is Nothing Then Continue For

            strInGUID = ""

            Const strESTAGuid = "ETABS GUID"
            RevitDBUtils.GetStringParameter(selElement, strESTAGuid, strInGUID)
            InstanceID = selElement.Id.IntegerValue

            ' The floor lookup takes the id, the UniqueId and the GUID parameter value but no type
            ' code; floors meshed into a single piece or none are skipped.
            RevitLinesList = AutoDeskModel.FindMeshedFloors(InstanceID, selElement.UniqueId, strInGUID)
            If RevitLinesList.Count <= 1 Then Continue For

            NumberMappedFloors = NumberMappedFloors + 1
            If UBound(MappedFloors) < NumberMappedFloors Then
                ReDim Preserve MappedFloors(100 + NumberMappedFloors)
            End If
            ' Same growth step and 1-based copy as for lines; for example, a floor split into 2
            ' gets NumberETABSObjects = 2 and indices from list items 0 and 1.
            With MappedFloors(NumberMappedFloors)
                .RevitID = InstanceID
                .NumberETABSObjects = RevitLinesList.Count
                .ETABSSelectedindex = 1
                ReDim .ETABSObjectIndex(.NumberETABSObjects)
                For i As Integer = 1 To .NumberETABSObjects
                    .ETABSObjectIndex(i) = RevitLinesList(i - 1)
                Next i
            End With


        Next
        ' Trimming makes UBound(MappedFloors) equal NumberMappedFloors.
        ReDim Preserve MappedFloors(NumberMappedFloors)
        Return True


    End Function 'GetRevitAndETABSFloorMappingList

    Public Function GetRevitAndETABSWallMappingList() As Boolean

        ' Mirrors the floor routine for Wall elements, with the same reset, growth step and final
        ' trim.
        ReDim MappedWalls(100)
        NumberMappedWalls = 0


        Dim RevitWalls As ICollection(Of ElementId)
        Dim selElement As Element
        Dim strInGUID As String
        Dim InstanceID As Integer
        Dim tFamInst As Wall
        Dim EID As ElementId
        Dim RevitLinesList As List(Of Integer)

        'Collect all walls from the revit model
        Dim doc As Document
        RevitWalls = RevitDBUtils.GetElementsOfClass(GetType(Wall), DoRevitSelectedItemsOnly)
        doc = pApplication.ActiveUIDocument.Document

        For Each EID In RevitWalls

            selElement = doc.GetElement(EID)
            tFamInst = TryCast(selElement, Wall)
            If tFamInst Is Nothing Then Continue For


            strInGUID = ""

            Const strESTAGuid = "ETABS GUID"
            RevitDBUtils.GetStringParameter(selElement, strESTAGuid, strInGUID)
            InstanceID = selElement.Id.IntegerValue

            RevitLinesList = AutoDeskModel.FindMeshedWalls(InstanceID, selElement.UniqueId, strInGUID)
            ' Walls that resolve to zero or one meshed wall are not recorded.
            If RevitLinesList.Count <= 1 Then Continue For

            NumberMappedWalls = NumberMappedWalls + 1
            If UBound(MappedWalls) < NumberMappedWalls Then
                ReDim Preserve MappedWalls(100 + NumberMappedWalls)
            End If
            With MappedWalls(NumberMappedWalls)
                .RevitID = InstanceID
                .NumberETABSObjects = RevitLinesList.Count
                .ETABSSelectedindex = 1
                ReDim .ETABSObjectIndex(.NumberETABSObjects)
                For i As Integer = 1 To .NumberETABSObjects
                    .ETABSObjectIndex(i) = RevitLinesList(i - 1)
                Next i
            End With

        Next
        ' Trimmed to the wall count, so UBound(MappedWalls) equals NumberMappedWalls.
        ReDim Preserve MappedWalls(NumberMappedWalls)
        Return True


    End Function 'GetRevitAndETABSWallMappingList


    ''' <summary>
    ''' Finds the indices of the lines that have been meshed from the Revit line with the given unique id
    ''' </summary>
    Private Function FindMeshedLines(ByVal InLineRevitUniqueID As String) As Integer()
        ' Match counter; matches are stored from index 1 upward.
        Dim RevitMeshedLinesindex As Integer = 0 'running index for revit lines

        ' A unique id in the deleted-lines set returns at once with a one-slot array, so UBound of
        ' 0 signals no matches without scanning the lines.
        If AutoDeskModel.deletedLinesUniqueIds.Contains(InLineRevitUniqueID) Then 'new faster way
            Dim tmpArray(0) As Integer
            Return tmpArray
        End If

        Dim RevitMeshedLinesList(100) As Integer 'list of the meshed autodesk lines that correspond to the etabs object

        ' Scans AutoDeskModel's 1-based line list and stores each position k whose Revit GUID
        ' equals the given unique id.
        For k As Integer = 1 To AutoDeskModel.NumberRevitLines 'collect the indices of the lines with this unique id
            If AutoDeskModel.RevitLines(k).GUIDS.RevitGUID = InLineRevitUniqueID Then
                RevitMeshedLinesindex = RevitMeshedLinesindex + 1
                ' Grows the array once the counter reaches UBound; starting at 100, the 100th
                ' match resizes it to 200.
                If UBound(RevitMeshedLinesList) <= RevitMeshedLinesindex Then
                    ReDim Preserve RevitMeshedLinesList(RevitMeshedLinesindex + 100)
                End If
                RevitMeshedLinesList(RevitMeshedLinesindex) = k
            End If
        Next k

        ' Cuts the array to the match count, so the caller reads matches in 1..UBound; with no
        ' matches, UBound is 0.
        ReDim Preserve RevitMeshedLinesList(RevitMeshedLinesindex)
        Return RevitMeshedLinesList
    End Function 'FindMeshedLines

    ''' <summary>
    ''' Finds indices of ETABS floors that have been meshed into revit floors
    ''' </summary>
    Private Function FindMeshedFloors(ByVal InFloorRevitUniqueID As String) As Integer()
        Dim RevitMeshedFloorsindex As Integer = 0

        ' A unique id in the deleted-floors set returns a one-slot array (UBound 0), the same
        ' no-match result as an empty scan.
        If AutoDeskModel.deletedFloorsUniqueIds.Contains(InFloorRevitUniqueID) Then 'new faster way
            Dim tmpArray(0) As Integer
            Return tmpArray
        End If

        Dim RevitMeshedFloorsList(100) As Integer

        For k As Integer = 1 To AutoDeskModel.NumberRevitFloors 'collect the indices of the floors with this unique id
            If AutoDeskModel.RevitFloors(k).GUIDS.RevitGUID = InFloorRevitUniqueID Then
                RevitMeshedFloorsindex = RevitMeshedFloorsindex + 1
                ' Same growth rule as the line helper, written the other way round: the empty
                ' branch means there is still room, and the Else branch adds 100 slots once the
                ' counter reaches UBound.
                If UBound(RevitMeshedFloorsList) > RevitMeshedFloorsindex Then
                Else
                    ReDim Preserve RevitMeshedFloorsList(RevitMeshedFloorsindex + 100)
                End If
                RevitMeshedFloorsList(RevitMeshedFloorsindex) = k
            End If
        Next k

        ' UBound of the returned array equals the number of matching floors.
        ReDim Preserve RevitMeshedFloorsList(RevitMeshedFloorsindex)

        Return RevitMeshedFloorsList

    End Function
    ''' <summary>
    ''' Finds indices of ETABS Walls that have been meshed into revit walls
    ''' </summary>
    Private Function FindMeshedWalls(ByVal InWallRevitUniqueID As String) As Integer()
        Dim RevitMeshedWallsindex As Integer = 0

        ' Unique ids in the deleted-walls set return UBound 0 at once, without scanning the walls.
        If AutoDeskModel.deletedWallsUniqueIds.Contains(InWallRevitUniqueID) Then 'new faster way
            Dim tmpArray(0) As Integer
            Return tmpArray
        End If

        Dim RevitMeshedWallsList(100) As Integer

        For k As Integer = 1 To AutoDeskModel.NumberRevitWalls 'collect the indices of the walls with this unique id
            If AutoDeskModel.RevitWalls(k).GUIDS.RevitGUID = InWallRevitUniqueID Then
                RevitMeshedWallsindex = RevitMeshedWallsindex + 1
                ' There is still room while UBound is above the counter; otherwise the array grows
                ' to counter + 100 before the wall index is stored.
                If UBound(RevitMeshedWallsList) > RevitMeshedWallsindex Then
                Else
                    ReDim Preserve RevitMeshedWallsList(RevitMeshedWallsindex + 100)
                End If
                RevitMeshedWallsList(RevitMeshedWallsindex) = k
            End If
        Next k

        ' The result is 1-based, and UBound equals the number of walls carrying this unique id.
        ReDim Preserve RevitMeshedWallsList(RevitMeshedWallsindex)

        Return RevitMeshedWallsList

    End Function


End Module
