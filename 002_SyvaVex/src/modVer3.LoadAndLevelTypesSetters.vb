' Declares the value structures that carry Revit load cases, load combinations, point, line and
' area loads, levels, grids, sections, plane outlines and mapping records, and adds setters to
' S_AutoDeskModel that hand collected Revit data to the model. Each setter stores a
' caller-supplied count and array into the model's fields. Every setter except the arc setter then
' rebuilds a per-item object-number table sized from that count. Arrays are kept by reference, so
' the model and the caller share the same elements after a setter returns.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports System
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports System.Math
Imports Autodesk.Revit.Creation.Document
Imports System.Char


Partial Module modVer3

	''' <summary>
	''' Holds one object's identifier on the Revit side and on the ETABS side; each exported record
	''' below embeds one as its GUIDS field.
	''' </summary>
	Public Structure StrGUIDS
		Dim RevitGUID As String
		Dim ETABSGUID As String
	End Structure

	Public Structure rvtLoadCases
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim Name As String
		Dim Category As Integer
	End Structure

	''' <summary>
	''' Array fields of a structure start as Nothing, so whoever fills a combination must ReDim
	''' LoadCases, LoadCaseNos and Factors before writing to them.
	''' </summary>
	Public Structure rvtLoadCombos
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim Name As String
		Dim NumberLoadCases As Integer
		Dim LoadCases() As String
		Dim LoadCaseNos() As String
		Dim Factors() As Double
	End Structure

	''' <summary>
	''' A line load carries one coordinate, force and moment set plus separate i-end and j-end
	''' reference points, loads and moments.
	''' </summary>
	Public Structure rvtLineLoads
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim LoadCaseName As String
		Dim LoadCaseNo As Integer
		Dim ProjectedLoad As Byte
		Dim X As Double 'Coordinate
		Dim y As Double
		Dim z As Double
		Dim Fx As Double 'Force
		Dim Fy As Double
		Dim Fz As Double
		Dim mx As Double 'Moment
		Dim my As Double
		Dim mz As Double
		Dim xi As Double 'Ref.pt i-end
		Dim yi As Double
		Dim zi As Double
		Dim xj As Double 'Ref.pt j-end
		Dim yj As Double
		Dim zj As Double
		Dim Fxi As Double 'Load at i-end
		Dim Fyi As Double
		Dim Fzi As Double
		Dim Fxj As Double 'Load at j-end
		Dim Fyj As Double
		Dim Fzj As Double
		Dim Mxi As Double 'Moment at i-end
		Dim Myi As Double
		Dim Mzi As Double
		Dim Mxj As Double 'Moment at j-end
		Dim Myj As Double
		Dim Mzj As Double
	End Structure

    ''' <summary>
    ''' The reference-point, curve-point and force arrays are Nothing until allocated;
    ''' NumberRefPoints and NumberCurvePoints are plain counts that nothing here ties to those array
    ''' lengths.
    ''' </summary>
    Public Structure rvtAreaLoads
        Dim GUIDS As StrGUIDS
        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        Dim NumberRefPoints As Integer
        Dim NumberCurvePoints As Integer
        Dim RefPointX() As Double
        Dim RefPointY() As Double
        Dim RefPointZ() As Double
        Dim CurvePointX() As Double
        Dim CurvePointY() As Double
        Dim CurvePointz() As Double
        Dim ForceX() As Double
        Dim ForceY() As Double
        Dim ForceZ() As Double
        Dim Force1x As Double
        Dim Force2x As Double
        Dim Force3x As Double
        Dim Force1y As Double
        Dim Force2y As Double
        Dim Force3y As Double
        Dim Force1z As Double
        Dim Force2z As Double
        Dim Force3z As Double
        Dim area As Double
        Dim LoadX As Double
        Dim LoadY As Double
        Dim LoadZ As Double
    End Structure

	Public Structure rvtPointLoads
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
		Dim X As Double 'Coordinate
		Dim y As Double
		Dim z As Double
		Dim Fx As Double 'Force
		Dim Fy As Double
		Dim Fz As Double
		Dim mx As Double 'Moment
		Dim my As Double
		Dim mz As Double
	End Structure

	Public Structure rvtLevels
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim Name As String
		Dim Elevation As Double
	End Structure

	Public Structure rvtGrids
		Dim GUIDS As StrGUIDS
		Dim ID As Integer
		Dim Name As String
		Dim OriginX As Double
		Dim OriginY As Double
		Dim OriginZ As Double
		Dim normalX As Double
		Dim normalY As Double
		Dim normalZ As Double
		Dim StartPointX As Double
		Dim StartPointY As Double
		Dim StartPointZ As Double
		Dim EndPointX As Double
		Dim EndPointY As Double
		Dim EndPointZ As Double
		Dim arcNo As Integer
		Dim IsCurved As Byte
	End Structure

	Public Structure rvtParameter
		Dim DValue As Double
		Dim LValue As Integer
		Dim SValue As String
		Dim Name As String
	End Structure

	''' <summary>
	''' Parameters and the two layer arrays must be allocated by the code that builds a section.
	''' </summary>
	Public Structure rvtSection
		Dim Name As String
		Dim Type As String
		Dim ID As Integer
		Dim NumberParameters As Integer
		Dim Parameters() As rvtParameter
		Dim MatNo As Integer
		Dim NumberLayers As Integer
		Dim LayerThickness() As Double
		Dim LayerMaterialID() As Integer
	End Structure

	''' <summary>
	''' The four arrays hold one outline point per index.
	''' </summary>
	Public Structure rvtPlaneArea
		Dim NumberPoints As Integer
		Dim Ptx() As Double
		Dim Pty() As Double
		Dim Ptz() As Double
		Dim arcNo() As Integer
	End Structure

	Public Structure strMappingObject
		Dim name As String
		Dim RevitID As Integer
		Dim NumberETABSObjects As Integer
		Dim ETABSObjectIndex() As Integer
		Dim ETABSSelectedindex As Integer
	End Structure

	Public Structure strString
		Dim DummyInt As Integer
		Dim textValue As String
		Dim DummyInt2 As Integer
	End Structure

    Public Structure rvtETABSColumnSlpiceInfo
        Dim mIsCustom As Integer
        Dim mSpliceHeight As Double
    End Structure

    Friend Structure rvtLevelSpliceInfo
        Dim isSplice As Integer
        Dim SpliceHeight As Double
    End Structure


    Partial Public Structure S_AutoDeskModel


        'Collect the objects that will be exported to ETABS from Revit
        Public Sub SetRevitArcs(ByVal NoArcs As Integer, ByVal Arcs() As SyvaVex.rvtArcs)

            ' The count is stored exactly as passed and is never compared with Arcs.Length, so
            ' callers must keep the two consistent. Unlike the other setters, this one resizes no
            ' object-number table.
            NumberRevitArcs = NoArcs

            If Arcs IsNot Nothing Then
                RevitArcs = Arcs
            Else
                ' ReDim with bound 0 creates one default element, so code that reads index 0 finds
                ' an element instead of a Nothing array.
                ReDim RevitArcs(0)
            End If

        End Sub

        'Load Cases for the structure 
        Public Sub SetRevitLoadCases(ByVal NoLoadCases As Integer, ByVal LoadCases() As SyvaVex.rvtLoadCases)

            NumberRevitLoadCases = NoLoadCases

            If LoadCases IsNot Nothing Then
                ' Arrays are reference types, so this shares the caller's array rather than
                ' copying it.
                RevitLoadCases = LoadCases
            Else
                ReDim RevitLoadCases(0)
            End If
            ' ReDim with bound N gives N+1 slots, indices 0 to N. For example, NoLoadCases = 3
            ' yields four entries. Without Preserve, any numbers from an earlier call are
            ' discarded.
            ReDim LoadCaseObjectNo(NumberRevitLoadCases) 'no objects here
        End Sub

        'Load combinations for the structure 
		Public Sub SetRevitLoadCombos(ByVal NoLoadCombos As Integer, ByVal LoadCombos() As SyvaVex.rvtLoadCombos)

			NumberRevitLoadCombos = NoLoadCombos

			If LoadCombos IsNot Nothing Then
				RevitLoadCombos = LoadCombos
			Else
				ReDim RevitLoadCombos(0)
			End If
			' The table is sized from the stored combination count, not from the array length. A
			' count of 0 still leaves one slot.
			ReDim LoadComboObjectNo(NumberRevitLoadCombos) 'no objects here
        End Sub

        'Point loads for the structure 
		Public Sub SetRevitPointLoads(ByVal NoPointLoads As Integer, ByVal PointLoads() As SyvaVex.rvtPointLoads)

			NumberRevitPointLoads = NoPointLoads

			If PointLoads IsNot Nothing Then
				RevitPointLoads = PointLoads
			Else
                ReDim RevitPointLoads(0)
            End If
			' Each call resets the point-load object numbers to zero. Set them only after this
			' setter has run.
			ReDim PointLoadObjectNo(NumberRevitPointLoads) 'no objects here
        End Sub

        'Line loads for the structure 
        Public Sub SetRevitLineLoads(ByVal NoLineLoads As Integer, ByVal LineLoads() As SyvaVex.rvtLineLoads)

            NumberRevitLineLoads = NoLineLoads

            If LineLoads IsNot Nothing Then
                RevitLineLoads = LineLoads
            Else
                ReDim RevitLineLoads(0)
            End If
            ' The table is sized from NumberRevitLineLoads, the value just stored, so it follows
            ' the caller's count even when LineLoads was Nothing.
            ReDim LineLoadObjectNo(NumberRevitLineLoads) 'no objects here
        End Sub

        'Area loads for the structure 
        Public Sub SetRevitAreaLoads(ByVal NoAreaLoads As Integer, ByVal AreaLoads() As SyvaVex.rvtAreaLoads)

            NumberRevitAreaLoads = NoAreaLoads

            If AreaLoads IsNot Nothing Then
                RevitAreaLoads = AreaLoads
            Else
                ReDim RevitAreaLoads(0)
            End If
            ' This gives NumberRevitAreaLoads + 1 entries and clears any area-load object numbers
            ' recorded before.
            ReDim AreaLoadObjectNo(NumberRevitAreaLoads) 'no objects here
        End Sub

        'Material properties for the structure 
		Public Sub SetRevitMaterials(ByVal NoMaterials As Integer, ByVal Materials() As SyvaVex.rvtMaterials)

			NumberRevitMaterials = NoMaterials

			If Materials IsNot Nothing Then
				RevitMaterials = Materials
			Else
				ReDim RevitMaterials(0)
			End If
			' The material table is rebuilt from the new count on every call.
			ReDim MaterialObjectNo(NumberRevitMaterials) 'no objects here
        End Sub
    End Structure


End Module
