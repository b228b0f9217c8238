''' <summary>
''' Converts models between the version 1 binary file layout and the current AutoDeskModel.
''' OpenVer1AutoDeskModel reads the header and the collection counts with FileGet and rejects any
''' count larger than the file through CheckVer1Count. It then sizes the module-level
''' Ver1AutoDeskModel arrays from those counts, reads each element with its object number, and calls
''' FillAutodeskModelFromVer1AutodeskModel to copy everything into AutoDeskModel, using
''' FillRevitSectionFromVer1RevitSection for every nested section. SaveVer1AutoDeskModel writes the
''' contents of Ver1AutoDeskModel with FilePut in the same section order. Before calling
''' OpenVer1AutoDeskModel, the caller must open the file, read the leading version number and set
''' AutoDeskModel.VersionNo, because that value chooses between the two header variants.
''' </summary>
Module modVer1
    ''' <summary>
    ''' FilePut and FileGet store structure fields in declaration order. Reordering, adding or
    ''' retyping a field in any rvtVer1 structure changes the file layout, and existing files then
    ''' read as shifted values. Changing Integer to Long is one example.
    ''' </summary>
    Private Structure rvtVer1Arcs

        ''' <summary>
        ''' Arc records are stored in RevitArcs with no matching object number array, so in the file
        ''' they are the only section whose elements are not followed by an Integer.
        ''' </summary>
        Dim ID As Integer
        ''' <summary>
        ''' A String field makes the size of each record depend on its text, so records have no
        ''' fixed offsets and must be read in sequence from the start of their section.
        ''' </summary>
        Dim Name As String
        Dim radius As Double
        Dim centerX As Double
        Dim centerY As Double
        Dim centerZ As Double
        Dim startPtX As Double
        Dim startPtY As Double
        Dim startPtZ As Double
        Dim endPtX As Double
        Dim endPtY As Double
        Dim endPtZ As Double
        Dim WallIDNo As Integer
        ''' <summary>
        ''' Copied unchanged into AutoDeskModel.RevitArcs. Nothing in this module tests or changes
        ''' it.
        ''' </summary>
        Dim ClockWise As Boolean
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double

    End Structure

    ''' <summary>
    ''' Area load record. FillAutodeskModelFromVer1AutodeskModel clones nine of its arrays, so each
    ''' of them must hold a value after a record is read from the file.
    ''' </summary>
    Private Structure rvtVer1AreaLoads

        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        ''' <summary>
        ''' The two point counts are copied as they are. Nothing in this module sizes or checks an
        ''' array from them, unlike NumberAreas on walls, floors and footings.
        ''' </summary>
        Dim NumberRefPoints As Integer
        Dim NumberCurvePoints As Integer
        ''' <summary>
        ''' The reference point, curve point and force arrays are stored inside the record, so their
        ''' lengths come from the file and not from NumberRefPoints or NumberCurvePoints.
        ''' </summary>
        Dim RefPointX() As Double
        Dim RefPointY() As Double
        Dim RefPointZ() As Double
        Dim CurvePointX() As Double
        Dim CurvePointY() As Double
        Dim CurvePointz() As Double
        Dim ForceX() As Double
        Dim ForceY() As Double
        Dim ForceZ() As Double
        ''' <summary>
        ''' These nine scalar force components are copied one to one and are not derived from the
        ''' ForceX, ForceY and ForceZ arrays.
        ''' </summary>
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

    ''' <summary>
    ''' Used for both RevitFloors and RevitFootings, so a change here alters both sections of the
    ''' file.
    ''' </summary>
    Private Structure rvtVer1Floors

        'Floor created from array of points
        Dim ID As Integer
        Dim Name As String
        ''' <summary>
        ''' Copied unchanged, but X, Y and Z are cloned whole. The arrays keep whatever length they
        ''' had when read, even if that differs from NumberPoints.
        ''' </summary>
        Dim NumberPoints As Integer
        Dim X() As Double
        Dim Y() As Double
        Dim Z() As Double
        Dim Thickness As Double
        ''' <summary>
        ''' A nested structure. During conversion it goes through
        ''' FillRevitSectionFromVer1RevitSection, and its NumberParameters is checked against the
        ''' file length as soon as the floor or footing is read.
        ''' </summary>
        Dim Section As rvtVer1Section
        ''' <summary>
        ''' Used as the upper bound of .Areas during conversion, and checked with CheckVer1Count
        ''' right after each floor or footing record is read.
        ''' </summary>
        Dim NumberAreas As Integer
        ''' <summary>
        ''' During conversion, each rvtVer1PlaneArea from index 1 to NumberAreas has its four arrays
        ''' cloned into the new model.
        ''' </summary>
        Dim Areas() As rvtVer1PlaneArea

        'Corresponding AutoDesk Floors
        Dim Width As Double
        Dim Length As Double
        Dim Depth As Double
        Dim MatNo As Integer

    End Structure

    ''' <summary>
    ''' Grid records contain only scalar fields, so converting them needs no Clone and no nested
    ''' sizing.
    ''' </summary>
    Private Structure rvtVer1Grids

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

        ''' <summary>
        ''' A single Integer here, while rvtVer1PlaneArea.arcNo is an array. Both are copied without
        ''' being checked against NumberRevitArcs.
        ''' </summary>
        Dim arcNo As Integer
        ''' <summary>
        ''' A Byte takes one byte in the file. It is copied unchanged into AutoDeskModel.RevitGrids.
        ''' </summary>
        Dim IsCurved As Byte

    End Structure

    ''' <summary>
    ''' The object numbers for levels are kept in StoryObjectNo, at the same index as the level.
    ''' </summary>
    Private Structure rvtVer1Levels

        Dim ID As Integer
        Dim Name As String
        Dim Elevation As Double

    End Structure

    ''' <summary>
    ''' Both groups of fields belong to one record, so every line load writes and reads all of them,
    ''' whichever group is in use.
    ''' </summary>
    Private Structure rvtVer1LineLoads

        'Line loads without updating Etabs Model
        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        ''' <summary>
        ''' One byte in the file. Nothing in this module tests it; it is only copied.
        ''' </summary>
        Dim ProjectedLoad As Byte
        Dim X As Double
        Dim Y As Double
        Dim z As Double
        Dim Fx As Double
        Dim Fy As Double
        Dim Fz As Double
        Dim mx As Double
        Dim my As Double
        Dim mz As Double
        'Line loads with updating Etabs Model
        Dim xi As Double
        Dim yi As Double
        Dim zi As Double
        Dim xj As Double
        Dim yj As Double
        Dim zj As Double
        Dim Fxi As Double
        Dim Fyi As Double
        Dim Fzi As Double
        Dim Fxj As Double
        Dim Fyj As Double
        Dim Fzj As Double
        Dim Mxi As Double
        Dim Myi As Double
        Dim Mzi As Double
        Dim Mxj As Double
        Dim Myj As Double
        Dim Mzj As Double

    End Structure

    ''' <summary>
    ''' The line record is the only one with a list of sections. Its auto-section counts are checked
    ''' while reading, because conversion sizes two arrays from them.
    ''' </summary>
    Private Structure rvtVer1Lines  'line object from revit

        Dim ID As Integer
        Dim Name As String
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim Y2 As Double
        Dim z1 As Double
        Dim z2 As Double
        Dim OrientationAngle As Double
        ''' <summary>
        ''' Cloned during conversion, so it must not be Nothing in any line that is read.
        ''' </summary>
        Dim IR() As Integer
        ''' <summary>
        ''' During conversion this sizes both AutoSections and AutoSectionNames to this bound. For
        ''' example, 2 gives indices 0 to 2, and only 1 and 2 are filled.
        ''' </summary>
        Dim NumberAutoSections As Integer
        ''' <summary>
        ''' Read by index from 1 to NumberAutoSections during conversion, so the array stored in the
        ''' file must reach that index.
        ''' </summary>
        Dim AutoSectionNames() As String
        Dim Section As rvtVer1Section
        Dim AutoSections() As rvtVer1Section
        Dim RigidLinkI As rvtVer1RigidLink
        Dim RigidLinkJ As rvtVer1RigidLink
        Dim CamberSize As Double
        ''' <summary>
        ''' Declared as Double and copied as a Double.
        ''' </summary>
        Dim NumberOfstuds As Double
        Dim MaximumShearI As Double
        Dim MaximumShearJ As Double

        'Corresponding AutoDesk Object
        Dim MatNo As Integer

    End Structure

    ''' <summary>
    ''' Load cases hold only scalar fields. Their object numbers are kept in LoadCaseObjectNo at the
    ''' same index.
    ''' </summary>
    Private structure rvtVer1LoadCases

        Dim ID As Integer
        Dim Name As String
        Dim Category As Integer

    End Structure

    ''' <summary>
    ''' Load combination record. The three arrays are cloned whole during conversion and are not
    ''' trimmed to NumberLoadCases.
    ''' </summary>
    Private Structure rvtVer1LoadCombos

        Dim ID As Integer
        Dim Name As String
        Dim NumberLoadCases As Integer
        Dim LoadCases() As String
        ''' <summary>
        ''' Kept as a String array and cloned as one, with no conversion of its elements.
        ''' </summary>
        Dim LoadCaseNos() As String
        Dim Factors() As Double

    End Structure

    ''' <summary>
    ''' Material record. The four property arrays are cloned during conversion, so for any material
    ''' read from a file they must hold a value.
    ''' </summary>
    Private Structure rvtVer1Materials

        Dim ID As Integer
        Dim MaterialName As String
        Dim MaterialType As Integer
        Dim YoungsModulus() As Double
        Dim PoissonModulus() As Double
        Dim ShearModulus() As Double
        Dim ThermalExpCoeff() As Double
        Dim UnitWeight As Double
        Dim DampingRatio As Double
        Dim BendingReinforcement As Double
        Dim ShearReinforcement As Double
        Dim ResistanceCalcStrength As Double
        Dim Behaviour As Integer
        Dim ConcreteCompression As Double
        Dim ConcreteLightWeight As Double
        Dim ConcreteShearStrengthReduction As Double
        Dim SteelMinimumYieldStress As Double
        Dim SteelMinimumTensileStrength As Double
        Dim SteelReductionFactor As Double

        ''' <summary>
        ''' ReDim (3) gives indices 0 to 3. Assigning Nothing to a value type field sets its
        ''' default, which is 0 here. MaterialName gets "" rather than Nothing.
        ''' </summary>
        Public Sub InitializeStructure()
            ID = Nothing
            MaterialName = ""
            MaterialType = Nothing
            ReDim YoungsModulus(3)
            ReDim PoissonModulus(3)
            ReDim ShearModulus(3)
            ReDim ThermalExpCoeff(3)
            UnitWeight = Nothing
            DampingRatio = Nothing
            BendingReinforcement = Nothing
            ShearReinforcement = Nothing
            ResistanceCalcStrength = Nothing
            Behaviour = Nothing
            ConcreteCompression = Nothing
            ConcreteLightWeight = Nothing
            ConcreteShearStrengthReduction = Nothing
            SteelMinimumYieldStress = Nothing
            SteelMinimumTensileStrength = Nothing
            SteelReductionFactor = Nothing

        End Sub

    End Structure

    ''' <summary>
    ''' Each NumberRevit count gives the used length of the matching Revit array and of its ObjectNo
    ''' array. Elements sit at 1 to the count, and index 0 is unused. An element and its object
    ''' number share the same index. Floors and footings both use rvtVer1Floors, and arcs have no
    ''' object number array.
    ''' </summary>
    Private Structure Ver1S_AutoDeskModel

        ''' <summary>
        ''' Not read from the file by OpenVer1AutoDeskModel. It takes the VersionNo argument there,
        ''' and SaveVer1AutoDeskModel writes it first.
        ''' </summary>
        Dim VersionNo As Integer
        ''' <summary>
        ''' Holds the text read in the VersionNo 2 header. When that header is not read, it is "".
        ''' </summary>
        Dim Version As String
        ''' <summary>
        ''' Integer flags take four bytes each in the file. Only the first two are written by
        ''' SaveVer1AutoDeskModel.
        ''' </summary>
        Dim ModelAvailable As Integer
        Dim IsRevitModelAvailable As Integer
        ''' <summary>
        ''' Read only in the VersionNo 2 branch of OpenVer1AutoDeskModel. Otherwise it is set to 0.
        ''' </summary>
        Dim IsUpdatingETABSModel As Integer
        Dim SelectedObjectOnly As Integer
        ''' <summary>
        ''' Each count is the highest used index of its element array, and of its object number
        ''' array where there is one.
        ''' </summary>
        Dim NumberRevitLevels As Integer
        Dim NumberRevitLines As Integer
        Dim NumberRevitWalls As Integer
        Dim NumberRevitGrids As Integer
        Dim NumberRevitFloors As Integer
        Dim NumberRevitFootings As Integer
        Dim NumberRevitArcs As Integer
        Dim NumberRevitMaterials As Integer
        Dim NumberRevitLoadCases As Integer
        Dim NumberRevitLoadCombos As Integer
        Dim NumberRevitPointLoads As Integer
        Dim NumberRevitLineLoads As Integer
        Dim NumberRevitAreaLoads As Integer

        ''' <summary>
        ''' Element arrays indexed from 1. A count of 0 leaves them as they were, so their length
        ''' alone does not tell how many elements are in use.
        ''' </summary>
        Dim RevitLevels() As rvtVer1Levels
        Dim RevitLines() As rvtVer1Lines
        Dim RevitWalls() As rvtVer1Walls
        Dim RevitGrids() As rvtVer1Grids
        Dim RevitFloors() As rvtVer1Floors
        Dim RevitFootings() As rvtVer1Floors
        Dim RevitArcs() As rvtVer1Arcs
        Dim RevitMaterials() As rvtVer1Materials
        Dim RevitLoadCases() As rvtVer1LoadCases
        Dim RevitLoadCombos() As rvtVer1LoadCombos
        Dim RevitPointLoads() As rvtVer1PointLoads
        Dim RevitLineLoads() As rvtVer1LineLoads
        Dim RevitAreaLoads() As rvtVer1AreaLoads

        ''' <summary>
        ''' Object number arrays run in step with their element arrays. For example,
        ''' StoryObjectNo(i) belongs to RevitLevels(i).
        ''' </summary>
        Dim StoryObjectNo() As Integer
        Dim LineObjectNo() As Integer
        Dim GridObjectNo() As Integer
        Dim FloorAreaObjectNo() As Integer
        Dim WallAreaObjectNo() As Integer
        Dim FootingAreaObjectNo() As Integer
        Dim LoadCaseObjectNo() As Integer
        Dim LoadComboObjectNo() As Integer
        Dim PointLoadObjectNo() As Integer
        Dim LineLoadObjectNo() As Integer
        Dim AreaLoadObjectNo() As Integer
        Dim MaterialObjectNo() As Integer

    End Structure

    ''' <summary>
    ''' Module-wide state. OpenVer1AutoDeskModel fills it, and SaveVer1AutoDeskModel and
    ''' FillAutodeskModelFromVer1AutodeskModel read it, so each file loaded replaces what was held
    ''' before.
    ''' </summary>
    Private Ver1AutoDeskModel As Ver1S_AutoDeskModel

    Private Structure rvtVer1Parameter

        Dim DValue As Double
        Dim LValue As Integer
        Dim SValue As String
        Dim Name As String

    End Structure

    ''' <summary>
    ''' A rigid link holds two end points and a Boolean. Conversion copies all seven fields one by
    ''' one.
    ''' </summary>
    Private Structure rvtVer1RigidLink

        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim z1 As Double
        Dim z2 As Double
        Dim alive As Boolean

    End Structure

    ''' <summary>
    ''' Nested section record used by lines, walls, floors and footings. It is converted only
    ''' through FillRevitSectionFromVer1RevitSection.
    ''' </summary>
    Private Structure rvtVer1Section

        Dim Name As String
        Dim Type As String
        Dim ID As Integer

        ''' <summary>
        ''' Checked against the file length wherever a section is read, because conversion sizes
        ''' Parameters from it.
        ''' </summary>
        Dim NumberParameters As Integer
        ''' <summary>
        ''' Conversion reads each element's DValue, LValue, SValue and Name by index, from 1 to
        ''' NumberParameters.
        ''' </summary>
        Dim Parameters() As rvtParameter

        Dim MatNo As Integer

        'Wall Type Structure
        Dim NumberLayers As Integer
        Dim LayerThickness() As Double
        Dim LayerMaterialID() As Integer

    End Structure

    ''' <summary>
    ''' One outline of a wall, floor or footing. Conversion copies NumberPoints and clones the four
    ''' arrays.
    ''' </summary>
    Private Structure rvtVer1PlaneArea

        Dim NumberPoints As Integer
        Dim Ptx() As Double
        Dim Pty() As Double
        Dim Ptz() As Double

        ''' <summary>
        ''' An Integer array cloned together with the point arrays, so it must hold a value in every
        ''' area that is converted.
        ''' </summary>
        Dim arcNo() As Integer

    End Structure

    ''' <summary>
    ''' Has the same fields as the first part of rvtVer1LineLoads but no ProjectedLoad byte, so the
    ''' two record layouts differ from LoadCaseNo onward.
    ''' </summary>
    Private Structure rvtVer1PointLoads

        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        Dim X As Double
        Dim Y As Double
        Dim z As Double
        Dim Fx As Double
        Dim Fy As Double
        Dim Fz As Double
        Dim mx As Double
        Dim my As Double
        Dim mz As Double

    End Structure

    ''' <summary>
    ''' Built like rvtVer1Floors for its first ten fields, then ends with isFooting, MatNo and
    ''' IsOpening instead of Width, Length, Depth and MatNo.
    ''' </summary>
    Private Structure rvtVer1Walls
        Dim ID As Integer
        Dim Name As String
        Dim NumberPoints As Integer
        Dim X() As Double
        Dim Y() As Double
        Dim Z() As Double
        Dim Thickness As Double
        Dim Section As rvtVer1Section
        Dim NumberAreas As Integer
        Dim Areas() As rvtVer1PlaneArea

        ''' <summary>
        ''' Copied unchanged. Walls are still read from the walls section and converted in the walls
        ''' loop whatever this holds.
        ''' </summary>
        Dim isFooting As Boolean
        Dim MatNo As Integer
        ''' <summary>
        ''' A Byte flag copied unchanged during conversion.
        ''' </summary>
        Dim IsOpening As Byte
    End Structure

    ''' <summary>
    ''' Sets every count to zero and gives each array slots 0 and 1. Code that indexes from 1
    ''' therefore does not meet Nothing before a file is loaded.
    ''' </summary>
    Private Sub IntializeVer1AutoDeskModel()

        ' 0.0# is a Double literal. Assigning it to these Integer fields stores the Integer 0.
        Ver1AutoDeskModel.ModelAvailable = 0.0#
        Ver1AutoDeskModel.IsRevitModelAvailable = 0.0#
        Ver1AutoDeskModel.IsUpdatingETABSModel = 0.0#
        Ver1AutoDeskModel.SelectedObjectOnly = 0.0#
        ' With every count at 0, SaveVer1AutoDeskModel would write only header values, and every
        ' element loop elsewhere in the module runs zero times.
        Ver1AutoDeskModel.NumberRevitArcs = 0
        Ver1AutoDeskModel.NumberRevitLevels = 0
        Ver1AutoDeskModel.NumberRevitLines = 0
        Ver1AutoDeskModel.NumberRevitWalls = 0
        Ver1AutoDeskModel.NumberRevitGrids = 0
        Ver1AutoDeskModel.NumberRevitFloors = 0
        Ver1AutoDeskModel.NumberRevitFootings = 0
        Ver1AutoDeskModel.NumberRevitLoadCases = 0
        Ver1AutoDeskModel.NumberRevitLoadCombos = 0
        Ver1AutoDeskModel.NumberRevitPointLoads = 0
        Ver1AutoDeskModel.NumberRevitLineLoads = 0
        Ver1AutoDeskModel.NumberRevitAreaLoads = 0
        Ver1AutoDeskModel.NumberRevitMaterials = 0

        ' ReDim without Preserve discards the old elements, so calling this after a load clears
        ' the loaded collections.
        ReDim Ver1AutoDeskModel.RevitArcs(1)
        ReDim Ver1AutoDeskModel.RevitLevels(1)
        ReDim Ver1AutoDeskModel.RevitLines(1)
        ReDim Ver1AutoDeskModel.RevitWalls(1)
        ReDim Ver1AutoDeskModel.RevitGrids(1)
        ReDim Ver1AutoDeskModel.RevitFloors(1)
        ReDim Ver1AutoDeskModel.RevitFootings(1)
        ReDim Ver1AutoDeskModel.RevitLoadCases(1)
        ReDim Ver1AutoDeskModel.RevitLoadCombos(1)
        ReDim Ver1AutoDeskModel.RevitPointLoads(1)
        ReDim Ver1AutoDeskModel.RevitLineLoads(1)
        ReDim Ver1AutoDeskModel.RevitAreaLoads(1)
        ReDim Ver1AutoDeskModel.RevitMaterials(1)

        ' Only this material slot gets its four property arrays. Every other slot keeps them as
        ' Nothing until it is read from a file.
        Ver1AutoDeskModel.RevitMaterials(1).InitializeStructure()

        ' Object number arrays get the same two slots, which keeps them in step with their element
        ' arrays while no file is loaded.
        ReDim Ver1AutoDeskModel.StoryObjectNo(1)
        ReDim Ver1AutoDeskModel.LineObjectNo(1)
        ReDim Ver1AutoDeskModel.GridObjectNo(1)
        ReDim Ver1AutoDeskModel.FloorAreaObjectNo(1)
        ReDim Ver1AutoDeskModel.WallAreaObjectNo(1)
        ReDim Ver1AutoDeskModel.FootingAreaObjectNo(1)
        ReDim Ver1AutoDeskModel.LoadCaseObjectNo(1)
        ReDim Ver1AutoDeskModel.LoadComboObjectNo(1)
        ReDim Ver1AutoDeskModel.PointLoadObjectNo(1)
        ReDim Ver1AutoDeskModel.LineLoadObjectNo(1)
        ReDim Ver1AutoDeskModel.AreaLoadObjectNo(1)

    End Sub

    ''' <summary>
    ''' Writes the model in the exact order OpenVer1AutoDeskModel reads it. The order is the version
    ''' number, two flags, thirteen counts, then each collection with one object number after every
    ''' element. A change here that the reader does not mirror shifts every value read after it.
    ''' </summary>
    Private Sub SaveVer1AutoDeskModel(ByRef fn As Integer)

        ' The version number goes first. OpenVer1AutoDeskModel expects its caller to have read it
        ' already.
        FilePut(fn, Ver1AutoDeskModel.VersionNo)
        If Ver1AutoDeskModel.VersionNo = 1 Then
        End If
        FilePut(fn, Ver1AutoDeskModel.ModelAvailable)
        FilePut(fn, Ver1AutoDeskModel.IsRevitModelAvailable)
        ' The counts go out before any element because the reader sizes its arrays from them
        ' before it reads the first element.
        FilePut(fn, Ver1AutoDeskModel.NumberRevitLevels)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitLines)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitWalls)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitGrids)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitFloors)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitFootings)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitArcs)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitMaterials)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitLoadCases)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitLoadCombos)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitPointLoads)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitLineLoads)
        FilePut(fn, Ver1AutoDeskModel.NumberRevitAreaLoads)

        ' Each element is followed directly by its object number. The reader takes them back in
        ' pairs in this same collection order.
        For i = 1 To Ver1AutoDeskModel.NumberRevitLevels

            ' Index 0 is never written. A count of 0 or below writes nothing for this collection,
            ' and the next collection follows at once.
            FilePut(fn, Ver1AutoDeskModel.RevitLevels(i))
            FilePut(fn, Ver1AutoDeskModel.StoryObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLines

            ' FilePut writes the whole line record, including its nested sections, rigid links and
            ' arrays, as one unit.
            FilePut(fn, Ver1AutoDeskModel.RevitLines(i))
            FilePut(fn, Ver1AutoDeskModel.LineObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitWalls

            ' Walls come third in the file. Their object numbers come from WallAreaObjectNo, not
            ' from an array named after walls alone.
            FilePut(fn, Ver1AutoDeskModel.RevitWalls(i))
            FilePut(fn, Ver1AutoDeskModel.WallAreaObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitGrids

            FilePut(fn, Ver1AutoDeskModel.RevitGrids(i))
            FilePut(fn, Ver1AutoDeskModel.GridObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFloors

            ' Floors and footings share a record type, so in the file the two sections are told
            ' apart only by their position and their separate counts.
            FilePut(fn, Ver1AutoDeskModel.RevitFloors(i))
            FilePut(fn, Ver1AutoDeskModel.FloorAreaObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFootings

            FilePut(fn, Ver1AutoDeskModel.RevitFootings(i))
            FilePut(fn, Ver1AutoDeskModel.FootingAreaObjectNo(i))

        Next i

        ' Arcs are written alone, with no object number after them.
        For i = 1 To Ver1AutoDeskModel.NumberRevitArcs

            FilePut(fn, Ver1AutoDeskModel.RevitArcs(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitMaterials

            ' MaterialObjectNo must reach index NumberRevitMaterials here. Only
            ' OpenVer1AutoDeskModel sizes it in this module.
            FilePut(fn, Ver1AutoDeskModel.RevitMaterials(i))
            FilePut(fn, Ver1AutoDeskModel.MaterialObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCases

            FilePut(fn, Ver1AutoDeskModel.RevitLoadCases(i))
            FilePut(fn, Ver1AutoDeskModel.LoadCaseObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCombos

            FilePut(fn, Ver1AutoDeskModel.RevitLoadCombos(i))
            FilePut(fn, Ver1AutoDeskModel.LoadComboObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitPointLoads

            FilePut(fn, Ver1AutoDeskModel.RevitPointLoads(i))
            FilePut(fn, Ver1AutoDeskModel.PointLoadObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLineLoads

            FilePut(fn, Ver1AutoDeskModel.RevitLineLoads(i))
            FilePut(fn, Ver1AutoDeskModel.LineLoadObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitAreaLoads

            ' Area loads form the last section this method writes.
            FilePut(fn, Ver1AutoDeskModel.RevitAreaLoads(i))
            FilePut(fn, Ver1AutoDeskModel.AreaLoadObjectNo(i))

        Next i

    End Sub

    ''' <summary>
    ''' On success, AutoDeskModel holds the converted model when this returns. If FileGet or
    ''' CheckVer1Count throws, the exception reaches the caller, Ver1AutoDeskModel is left partly
    ''' overwritten, and the conversion is not run.
    ''' </summary>
    Public Sub OpenVer1AutoDeskModel(ByRef fn As Integer, VersionNo As Integer)

        ' s.textValue is preset to "", so Version ends up as "" whenever the version string is not
        ' read.
        Dim s As strString
        s.textValue = ""
        ' Only stored here. It is copied into AutoDeskModel.VersionNo at the start of the
        ' conversion.
        Ver1AutoDeskModel.VersionNo = VersionNo

        ' The leading version number is not read here, so fn must already sit just past it. This
        ' test uses AutoDeskModel.VersionNo, not the VersionNo argument or
        ' Ver1AutoDeskModel.VersionNo, so the caller has to set AutoDeskModel.VersionNo first.
        ' When it is 2, a version string in strString comes before the flags.
        If AutoDeskModel.VersionNo = 2 Then
            FileGet(fn, s)
        End If
        Ver1AutoDeskModel.Version = s.textValue
        ' These two flags come right after the optional version string in both header variants.
        FileGet(fn, Ver1AutoDeskModel.ModelAvailable)
        FileGet(fn, Ver1AutoDeskModel.IsRevitModelAvailable)
        ' These two flags are part of the layout only when AutoDeskModel.VersionNo is 2.
        ' SaveVer1AutoDeskModel writes neither them nor the version string.
        If AutoDeskModel.VersionNo = 2 Then
            FileGet(fn, Ver1AutoDeskModel.IsUpdatingETABSModel)
            FileGet(fn, Ver1AutoDeskModel.SelectedObjectOnly)
        Else
            ' For the shorter header, the two flags take the value 0 and not whatever an earlier
            ' load left in them.
            Ver1AutoDeskModel.IsUpdatingETABSModel = 0
            Ver1AutoDeskModel.SelectedObjectOnly = 0
        End If
        ' The counts come in the same order as the element sections that follow. Arcs sit between
        ' footings and materials in both.
        FileGet(fn, Ver1AutoDeskModel.NumberRevitLevels)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitLines)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitWalls)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitGrids)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitFloors)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitFootings)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitArcs)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitMaterials)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitLoadCases)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitLoadCombos)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitPointLoads)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitLineLoads)
        FileGet(fn, Ver1AutoDeskModel.NumberRevitAreaLoads)

        ' Every count is checked against the file length before any array is sized from it, so a
        ' damaged header throws EndOfStreamException instead of allocating. Example: a 2,000 byte
        ' file that claims 50,000 levels fails here, before any ReDim. A negative count passes
        ' this check; the > 0 guards and the For loops below then leave that collection untouched.
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitLevels)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitLines)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitWalls)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitGrids)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitFloors)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitFootings)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitArcs)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitMaterials)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitLoadCases)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitLoadCombos)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitPointLoads)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitLineLoads)
        CheckVer1Count(fn, Ver1AutoDeskModel.NumberRevitAreaLoads)

        ' An array is resized only for a positive count. At zero it keeps its earlier size and
        ' contents, and the loops below, which run from 1 to the count, never touch it.
        If Ver1AutoDeskModel.NumberRevitLevels > 0 Then

            ' ReDim to the count gives count + 1 slots. For example, 3 levels give indices 0 to 3,
            ' with 0 unused and 1 to 3 filled by the loop below.
            ReDim Ver1AutoDeskModel.RevitLevels(Ver1AutoDeskModel.NumberRevitLevels)
            ReDim Ver1AutoDeskModel.StoryObjectNo(Ver1AutoDeskModel.NumberRevitLevels)

        End If

        If Ver1AutoDeskModel.NumberRevitLines > 0 Then

            ReDim Ver1AutoDeskModel.RevitLines(Ver1AutoDeskModel.NumberRevitLines)
            ReDim Ver1AutoDeskModel.LineObjectNo(Ver1AutoDeskModel.NumberRevitLines)

        End If

        If Ver1AutoDeskModel.NumberRevitWalls > 0 Then

            ReDim Ver1AutoDeskModel.RevitWalls(Ver1AutoDeskModel.NumberRevitWalls)
            ReDim Ver1AutoDeskModel.WallAreaObjectNo(Ver1AutoDeskModel.NumberRevitWalls)

        End If

        If Ver1AutoDeskModel.NumberRevitGrids > 0 Then

            ReDim Ver1AutoDeskModel.RevitGrids(Ver1AutoDeskModel.NumberRevitGrids)
            ReDim Ver1AutoDeskModel.GridObjectNo(Ver1AutoDeskModel.NumberRevitGrids)

        End If

        If Ver1AutoDeskModel.NumberRevitFloors > 0 Then

            ReDim Ver1AutoDeskModel.RevitFloors(Ver1AutoDeskModel.NumberRevitFloors)
            ReDim Ver1AutoDeskModel.FloorAreaObjectNo(Ver1AutoDeskModel.NumberRevitFloors)
        End If

        If Ver1AutoDeskModel.NumberRevitFootings > 0 Then

            ReDim Ver1AutoDeskModel.RevitFootings(Ver1AutoDeskModel.NumberRevitFootings)
            ReDim Ver1AutoDeskModel.FootingAreaObjectNo(Ver1AutoDeskModel.NumberRevitFootings)

        End If

        If Ver1AutoDeskModel.NumberRevitArcs > 0 Then

            ' Arcs have no object number array, so only the element array is resized.
            ReDim Ver1AutoDeskModel.RevitArcs(Ver1AutoDeskModel.NumberRevitArcs)

        End If

        If Ver1AutoDeskModel.NumberRevitMaterials > 0 Then

            ' These new material slots start with their property arrays as Nothing. The FileGet
            ' calls below replace each whole record, arrays included.
            ReDim Ver1AutoDeskModel.RevitMaterials(Ver1AutoDeskModel.NumberRevitMaterials)
            ReDim Ver1AutoDeskModel.MaterialObjectNo(Ver1AutoDeskModel.NumberRevitMaterials)

        End If

        If Ver1AutoDeskModel.NumberRevitLoadCases > 0 Then

            ReDim Ver1AutoDeskModel.RevitLoadCases(Ver1AutoDeskModel.NumberRevitLoadCases)
            ReDim Ver1AutoDeskModel.LoadCaseObjectNo(Ver1AutoDeskModel.NumberRevitLoadCases)

        End If

        If Ver1AutoDeskModel.NumberRevitLoadCombos > 0 Then

            ReDim Ver1AutoDeskModel.RevitLoadCombos(Ver1AutoDeskModel.NumberRevitLoadCombos)
            ReDim Ver1AutoDeskModel.LoadComboObjectNo(Ver1AutoDeskModel.NumberRevitLoadCombos)

        End If

        If Ver1AutoDeskModel.NumberRevitPointLoads > 0 Then

            ReDim Ver1AutoDeskModel.RevitPointLoads(Ver1AutoDeskModel.NumberRevitPointLoads)
            ReDim Ver1AutoDeskModel.PointLoadObjectNo(Ver1AutoDeskModel.NumberRevitPointLoads)

        End If

        If Ver1AutoDeskModel.NumberRevitLineLoads > 0 Then

            ReDim Ver1AutoDeskModel.RevitLineLoads(Ver1AutoDeskModel.NumberRevitLineLoads)
            ReDim Ver1AutoDeskModel.LineLoadObjectNo(Ver1AutoDeskModel.NumberRevitLineLoads)

        End If

        If Ver1AutoDeskModel.NumberRevitAreaLoads > 0 Then

            ReDim Ver1AutoDeskModel.RevitAreaLoads(Ver1AutoDeskModel.NumberRevitAreaLoads)
            ReDim Ver1AutoDeskModel.AreaLoadObjectNo(Ver1AutoDeskModel.NumberRevitAreaLoads)

        End If

        ' Same pairing as in SaveVer1AutoDeskModel: each element, then its object number.
        For i = 1 To Ver1AutoDeskModel.NumberRevitLevels

            ' FileGet into an array element fills that element in place. The object number that
            ' follows goes into the same index.
            FileGet(fn, Ver1AutoDeskModel.RevitLevels(i))
            FileGet(fn, Ver1AutoDeskModel.StoryObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLines

            ' The whole line record is read first, so the counts checked below are the ones just
            ' taken from the file.
            FileGet(fn, Ver1AutoDeskModel.RevitLines(i))
            FileGet(fn, Ver1AutoDeskModel.LineObjectNo(i))

            ' These nested counts size arrays during FillAutodeskModelFromVer1AutodeskModel. They
            ' are checked as soon as the element is read, before any conversion uses them.
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitLines(i).NumberAutoSections)
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitLines(i).Section.NumberParameters)
            ' For Each over a Nothing array throws, hence the guard. autoSec is a copy of each
            ' element, which is enough for reading its count.
            If Ver1AutoDeskModel.RevitLines(i).AutoSections IsNot Nothing Then
                For Each autoSec As rvtVer1Section In Ver1AutoDeskModel.RevitLines(i).AutoSections
                    CheckVer1Count(fn, autoSec.NumberParameters)
                Next autoSec
            End If

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitWalls

            FileGet(fn, Ver1AutoDeskModel.RevitWalls(i))
            FileGet(fn, Ver1AutoDeskModel.WallAreaObjectNo(i))

            ' Checked here because the wall's NumberAreas and section parameter count size .Areas
            ' and .Parameters during conversion.
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitWalls(i).NumberAreas)
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitWalls(i).Section.NumberParameters)

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitGrids

            FileGet(fn, Ver1AutoDeskModel.RevitGrids(i))
            FileGet(fn, Ver1AutoDeskModel.GridObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFloors

            FileGet(fn, Ver1AutoDeskModel.RevitFloors(i))
            FileGet(fn, Ver1AutoDeskModel.FloorAreaObjectNo(i))

            ' Same check as for walls, before these counts size the floor arrays during
            ' conversion.
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitFloors(i).NumberAreas)
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitFloors(i).Section.NumberParameters)

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFootings

            FileGet(fn, Ver1AutoDeskModel.RevitFootings(i))
            FileGet(fn, Ver1AutoDeskModel.FootingAreaObjectNo(i))

            ' Same check as for walls, before these counts size the footing arrays during
            ' conversion.
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitFootings(i).NumberAreas)
            CheckVer1Count(fn, Ver1AutoDeskModel.RevitFootings(i).Section.NumberParameters)

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitArcs

            ' No object number is read after an arc, matching how SaveVer1AutoDeskModel writes
            ' arcs.
            FileGet(fn, Ver1AutoDeskModel.RevitArcs(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitMaterials

            ' Each material record replaces its slot, including its four property arrays.
            FileGet(fn, Ver1AutoDeskModel.RevitMaterials(i))
            FileGet(fn, Ver1AutoDeskModel.MaterialObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCases

            FileGet(fn, Ver1AutoDeskModel.RevitLoadCases(i))
            FileGet(fn, Ver1AutoDeskModel.LoadCaseObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCombos

            FileGet(fn, Ver1AutoDeskModel.RevitLoadCombos(i))
            FileGet(fn, Ver1AutoDeskModel.LoadComboObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitPointLoads

            FileGet(fn, Ver1AutoDeskModel.RevitPointLoads(i))
            FileGet(fn, Ver1AutoDeskModel.PointLoadObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLineLoads

            FileGet(fn, Ver1AutoDeskModel.RevitLineLoads(i))
            FileGet(fn, Ver1AutoDeskModel.LineLoadObjectNo(i))

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitAreaLoads

            ' Area loads are the last section read. Once this loop ends, all collections are in
            ' Ver1AutoDeskModel and the conversion can run.
            FileGet(fn, Ver1AutoDeskModel.RevitAreaLoads(i))
            FileGet(fn, Ver1AutoDeskModel.AreaLoadObjectNo(i))

        Next i

        'Now convert the version 1.0 AutodeskModel to current 2.0 AutodeskModel
        FillAutodeskModelFromVer1AutodeskModel()
    End Sub

    ''' <summary>
    ''' Copies the version 1 model into AutoDeskModel field by field. Array fields get their own
    ''' arrays through Clone, so later edits to AutoDeskModel do not show in Ver1AutoDeskModel.
    ''' Clone on a Nothing array throws, so every array cloned here must hold a value.
    ''' </summary>
    Public Sub FillAutodeskModelFromVer1AutodeskModel()

        ' This overwrites AutoDeskModel.VersionNo with the argument given to
        ' OpenVer1AutoDeskModel, after the open routine has already used the old value to choose
        ' the header variant.
        AutoDeskModel.VersionNo = Ver1AutoDeskModel.VersionNo
        AutoDeskModel.Version = Ver1AutoDeskModel.Version

        AutoDeskModel.ModelAvailable = Ver1AutoDeskModel.ModelAvailable
        AutoDeskModel.IsRevitModelAvailable = Ver1AutoDeskModel.IsRevitModelAvailable
        AutoDeskModel.IsUpdatingETABSModel = Ver1AutoDeskModel.IsUpdatingETABSModel
        AutoDeskModel.SelectedObjectOnly = Ver1AutoDeskModel.SelectedObjectOnly
        ' The counts are copied before any ReDim, because the ReDims below size from the
        ' AutoDeskModel counts, which now equal the version 1 counts.
        AutoDeskModel.NumberRevitLevels = Ver1AutoDeskModel.NumberRevitLevels
        AutoDeskModel.NumberRevitLines = Ver1AutoDeskModel.NumberRevitLines
        AutoDeskModel.NumberRevitWalls = Ver1AutoDeskModel.NumberRevitWalls
        AutoDeskModel.NumberRevitGrids = Ver1AutoDeskModel.NumberRevitGrids
        AutoDeskModel.NumberRevitFloors = Ver1AutoDeskModel.NumberRevitFloors
        AutoDeskModel.NumberRevitFootings = Ver1AutoDeskModel.NumberRevitFootings
        AutoDeskModel.NumberRevitArcs = Ver1AutoDeskModel.NumberRevitArcs
        AutoDeskModel.NumberRevitMaterials = Ver1AutoDeskModel.NumberRevitMaterials
        AutoDeskModel.NumberRevitLoadCases = Ver1AutoDeskModel.NumberRevitLoadCases
        AutoDeskModel.NumberRevitLoadCombos = Ver1AutoDeskModel.NumberRevitLoadCombos
        AutoDeskModel.NumberRevitPointLoads = Ver1AutoDeskModel.NumberRevitPointLoads
        AutoDeskModel.NumberRevitLineLoads = Ver1AutoDeskModel.NumberRevitLineLoads
        AutoDeskModel.NumberRevitAreaLoads = Ver1AutoDeskModel.NumberRevitAreaLoads

        ' Same rule as in OpenVer1AutoDeskModel: a zero count leaves the AutoDeskModel array as it
        ' was. Only indices 1 to the count are written below.
        If Ver1AutoDeskModel.NumberRevitLevels > 0 Then

            ' Sized from the count just copied, so the converted arrays have the same upper bound
            ' as the version 1 arrays.
            ReDim AutoDeskModel.RevitLevels(AutoDeskModel.NumberRevitLevels)
            ReDim AutoDeskModel.StoryObjectNo(AutoDeskModel.NumberRevitLevels)

        End If

        ' For lines, walls, grids, floors, footings and arcs only the element arrays are resized.
        ' The loops below do not copy object numbers for these collections.
        If Ver1AutoDeskModel.NumberRevitLines > 0 Then

            ReDim AutoDeskModel.RevitLines(AutoDeskModel.NumberRevitLines)

        End If

        If Ver1AutoDeskModel.NumberRevitWalls > 0 Then

            ReDim AutoDeskModel.RevitWalls(AutoDeskModel.NumberRevitWalls)

        End If

        If Ver1AutoDeskModel.NumberRevitGrids > 0 Then

            ReDim AutoDeskModel.RevitGrids(AutoDeskModel.NumberRevitGrids)

        End If

        If Ver1AutoDeskModel.NumberRevitFloors > 0 Then

            ReDim AutoDeskModel.RevitFloors(AutoDeskModel.NumberRevitFloors)

        End If

        If Ver1AutoDeskModel.NumberRevitFootings > 0 Then

            ReDim AutoDeskModel.RevitFootings(AutoDeskModel.NumberRevitFootings)

        End If

        If Ver1AutoDeskModel.NumberRevitArcs > 0 Then

            ReDim AutoDeskModel.RevitArcs(AutoDeskModel.NumberRevitArcs)

        End If

        If Ver1AutoDeskModel.NumberRevitMaterials > 0 Then

            ' From materials onward, the object number arrays are resized too and filled in the
            ' loops below.
            ReDim AutoDeskModel.RevitMaterials(AutoDeskModel.NumberRevitMaterials)
            ReDim AutoDeskModel.MaterialObjectNo(AutoDeskModel.NumberRevitMaterials)

        End If

        If Ver1AutoDeskModel.NumberRevitLoadCases > 0 Then

            ReDim AutoDeskModel.RevitLoadCases(AutoDeskModel.NumberRevitLoadCases)
            ReDim AutoDeskModel.LoadCaseObjectNo(AutoDeskModel.NumberRevitLoadCases)

        End If

        If Ver1AutoDeskModel.NumberRevitLoadCombos > 0 Then

            ReDim AutoDeskModel.RevitLoadCombos(AutoDeskModel.NumberRevitLoadCombos)
            ReDim AutoDeskModel.LoadComboObjectNo(AutoDeskModel.NumberRevitLoadCombos)

        End If

        If Ver1AutoDeskModel.NumberRevitPointLoads > 0 Then

            ReDim AutoDeskModel.RevitPointLoads(AutoDeskModel.NumberRevitPointLoads)
            ReDim AutoDeskModel.PointLoadObjectNo(AutoDeskModel.NumberRevitPointLoads)

        End If

        If Ver1AutoDeskModel.NumberRevitLineLoads > 0 Then

            ReDim AutoDeskModel.RevitLineLoads(AutoDeskModel.NumberRevitLineLoads)
            ReDim AutoDeskModel.LineLoadObjectNo(AutoDeskModel.NumberRevitLineLoads)

        End If

        If Ver1AutoDeskModel.NumberRevitAreaLoads > 0 Then

            ReDim AutoDeskModel.RevitAreaLoads(AutoDeskModel.NumberRevitAreaLoads)
            ReDim AutoDeskModel.AreaLoadObjectNo(AutoDeskModel.NumberRevitAreaLoads)

        End If

        For i = 1 To Ver1AutoDeskModel.NumberRevitLevels

            ' With on an array element edits that element in place. A With on a structure returned
            ' by a function or property would change only a copy.
            With AutoDeskModel.RevitLevels(i)

                ' The With block targets RevitLevels(i), so the object number is still indexed in
                ' full. It is copied at the same index as its level.
                AutoDeskModel.StoryObjectNo(i) = Ver1AutoDeskModel.StoryObjectNo(i)
                .ID = Ver1AutoDeskModel.RevitLevels(i).ID
                .Name = Ver1AutoDeskModel.RevitLevels(i).Name
                .Elevation = Ver1AutoDeskModel.RevitLevels(i).Elevation

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLines

            With AutoDeskModel.RevitLines(i)

                ' Each field is assigned one by one, so the version 1 and current line structures
                ' need only matching field names here, not identical layouts.
                .ID = Ver1AutoDeskModel.RevitLines(i).ID
                .Name = Ver1AutoDeskModel.RevitLines(i).Name
                .x1 = Ver1AutoDeskModel.RevitLines(i).x1
                .x2 = Ver1AutoDeskModel.RevitLines(i).x2
                .y1 = Ver1AutoDeskModel.RevitLines(i).y1
                .Y2 = Ver1AutoDeskModel.RevitLines(i).Y2
                ' Visual Basic names ignore case, so .Z1 and .z1 name the same kind of field on
                ' the two structures.
                .Z1 = Ver1AutoDeskModel.RevitLines(i).z1
                .Z2 = Ver1AutoDeskModel.RevitLines(i).z2
                .OrientationAngle = Ver1AutoDeskModel.RevitLines(i).OrientationAngle
                ' Clone gives AutoDeskModel its own IR array with the same elements, so later
                ' changes to one model's array do not show in the other.
                .IR = Ver1AutoDeskModel.RevitLines(i).IR.Clone
                .NumberAutoSections = Ver1AutoDeskModel.RevitLines(i).NumberAutoSections

                ' .Section is passed ByRef from inside the With on an array element, so the
                ' converted values land in RevitLines(i) itself.
                FillRevitSectionFromVer1RevitSection(.Section, Ver1AutoDeskModel.RevitLines(i).Section)

                ' Sized to the count, so indices 1 to NumberAutoSections are filled and index 0
                ' stays empty. A count of 0 still gives a one element array. The source
                ' AutoSectionNames and AutoSections must reach the same upper bound.
                ReDim .AutoSections(.NumberAutoSections)
                ReDim .AutoSectionNames(.NumberAutoSections)

                For j = 1 To .NumberAutoSections

                    ' Each auto-section name and section is copied at the same index j. Section j
                    ' goes through the same conversion as the main section.
                    .AutoSectionNames(j) = Ver1AutoDeskModel.RevitLines(i).AutoSectionNames(j)
                    FillRevitSectionFromVer1RevitSection(.AutoSections(j), Ver1AutoDeskModel.RevitLines(i).AutoSections(j))

                Next j

                ' A nested With on a field of an array element still edits the element in place,
                ' so the rigid link values stay in AutoDeskModel.
                With AutoDeskModel.RevitLines(i).RigidLinkI

                    .x1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.x1
                    .x2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.x2
                    .y1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.y1
                    .y2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.y2
                    .z1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.z1
                    .z2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.z2
                    .alive = Ver1AutoDeskModel.RevitLines(i).RigidLinkI.alive

                End With

                With AutoDeskModel.RevitLines(i).RigidLinkJ

                    .x1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.x1
                    .x2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.x2
                    .y1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.y1
                    .y2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.y2
                    .z1 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.z1
                    .z2 = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.z2
                    .alive = Ver1AutoDeskModel.RevitLines(i).RigidLinkJ.alive

                End With

                ' The remaining scalar fields of the line are copied unchanged after the nested
                ' sections and links.
                .CamberSize = Ver1AutoDeskModel.RevitLines(i).CamberSize
                .NumberOfstuds = Ver1AutoDeskModel.RevitLines(i).NumberOfstuds
                .MaximumShearI = Ver1AutoDeskModel.RevitLines(i).MaximumShearI
                .MaximumShearJ = Ver1AutoDeskModel.RevitLines(i).MaximumShearJ
                .MatNo = Ver1AutoDeskModel.RevitLines(i).MatNo

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitWalls

            With AutoDeskModel.RevitWalls(i)

                .ID = Ver1AutoDeskModel.RevitWalls(i).ID
                .Name = Ver1AutoDeskModel.RevitWalls(i).Name
                ' NumberPoints is copied as a number, while X, Y and Z below are cloned whole,
                ' whatever their length.
                .NumberPoints = Ver1AutoDeskModel.RevitWalls(i).NumberPoints
                .X = Ver1AutoDeskModel.RevitWalls(i).X.Clone
                .Y = Ver1AutoDeskModel.RevitWalls(i).Y.Clone
                .Z = Ver1AutoDeskModel.RevitWalls(i).Z.Clone
                .Thickness = Ver1AutoDeskModel.RevitWalls(i).Thickness

                FillRevitSectionFromVer1RevitSection(.Section, Ver1AutoDeskModel.RevitWalls(i).Section)

                ' Copied before the ReDim below so that the new Areas array and the loop both use
                ' the source count.
                .NumberAreas = Ver1AutoDeskModel.RevitWalls(i).NumberAreas

                ' Same one-based sizing as the other arrays, so Areas(0) stays empty. The source
                ' Areas must reach index NumberAreas.
                ReDim .Areas(.NumberAreas)

                For j = 1 To .NumberAreas

                    ' Each area's fields are set one by one, and each of its four arrays is
                    ' cloned. None of a source area's arrays may be Nothing.
                    .Areas(j).NumberPoints = Ver1AutoDeskModel.RevitWalls(i).Areas(j).NumberPoints
                    .Areas(j).Ptx = Ver1AutoDeskModel.RevitWalls(i).Areas(j).Ptx.Clone
                    .Areas(j).Pty = Ver1AutoDeskModel.RevitWalls(i).Areas(j).Pty.Clone
                    .Areas(j).Ptz = Ver1AutoDeskModel.RevitWalls(i).Areas(j).Ptz.Clone
                    .Areas(j).arcNo = Ver1AutoDeskModel.RevitWalls(i).Areas(j).arcNo.Clone

                Next j

                ' These three wall-only fields are copied unchanged.
                .isFooting = Ver1AutoDeskModel.RevitWalls(i).isFooting
                .MatNo = Ver1AutoDeskModel.RevitWalls(i).MatNo
                .IsOpening = Ver1AutoDeskModel.RevitWalls(i).IsOpening

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitGrids

            With AutoDeskModel.RevitGrids(i)

                ' Grids carry only scalars, so every field is a plain copy with no Clone.
                .ID = Ver1AutoDeskModel.RevitGrids(i).ID
                .Name = Ver1AutoDeskModel.RevitGrids(i).Name
                .OriginX = Ver1AutoDeskModel.RevitGrids(i).OriginX
                .OriginY = Ver1AutoDeskModel.RevitGrids(i).OriginY
                .OriginZ = Ver1AutoDeskModel.RevitGrids(i).OriginZ
                .normalX = Ver1AutoDeskModel.RevitGrids(i).normalX
                .normalY = Ver1AutoDeskModel.RevitGrids(i).normalY
                .normalZ = Ver1AutoDeskModel.RevitGrids(i).normalZ
                .StartPointX = Ver1AutoDeskModel.RevitGrids(i).StartPointX
                .StartPointY = Ver1AutoDeskModel.RevitGrids(i).StartPointY
                .StartPointZ = Ver1AutoDeskModel.RevitGrids(i).StartPointZ
                .EndPointX = Ver1AutoDeskModel.RevitGrids(i).EndPointX
                .EndPointY = Ver1AutoDeskModel.RevitGrids(i).EndPointY
                .EndPointZ = Ver1AutoDeskModel.RevitGrids(i).EndPointZ
                ' Copied as a single Integer. It is not checked against the arc count.
                .arcNo = Ver1AutoDeskModel.RevitGrids(i).arcNo
                .IsCurved = Ver1AutoDeskModel.RevitGrids(i).IsCurved

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFloors

            With AutoDeskModel.RevitFloors(i)

                ' Converted the same way as walls, apart from the floor-only Width, Length and
                ' Depth fields at the end.
                .ID = Ver1AutoDeskModel.RevitFloors(i).ID
                .Name = Ver1AutoDeskModel.RevitFloors(i).Name
                .NumberPoints = Ver1AutoDeskModel.RevitFloors(i).NumberPoints
                .X = Ver1AutoDeskModel.RevitFloors(i).X.Clone
                .Y = Ver1AutoDeskModel.RevitFloors(i).Y.Clone
                .Z = Ver1AutoDeskModel.RevitFloors(i).Z.Clone
                .Thickness = Ver1AutoDeskModel.RevitFloors(i).Thickness

                FillRevitSectionFromVer1RevitSection(.Section, Ver1AutoDeskModel.RevitFloors(i).Section)

                .NumberAreas = Ver1AutoDeskModel.RevitFloors(i).NumberAreas

                ' Same bound as for walls: NumberAreas 2 gives Areas(0 to 2), and only 1 and 2 are
                ' filled.
                ReDim .Areas(.NumberAreas)

                For j = 1 To .NumberAreas

                    .Areas(j).NumberPoints = Ver1AutoDeskModel.RevitFloors(i).Areas(j).NumberPoints
                    .Areas(j).Ptx = Ver1AutoDeskModel.RevitFloors(i).Areas(j).Ptx.Clone
                    .Areas(j).Pty = Ver1AutoDeskModel.RevitFloors(i).Areas(j).Pty.Clone
                    .Areas(j).Ptz = Ver1AutoDeskModel.RevitFloors(i).Areas(j).Ptz.Clone
                    .Areas(j).arcNo = Ver1AutoDeskModel.RevitFloors(i).Areas(j).arcNo.Clone

                Next j

                ' The four trailing floor fields are copied unchanged.
                .Width = Ver1AutoDeskModel.RevitFloors(i).Width
                .Length = Ver1AutoDeskModel.RevitFloors(i).Length
                .Depth = Ver1AutoDeskModel.RevitFloors(i).Depth
                .MatNo = Ver1AutoDeskModel.RevitFloors(i).MatNo

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitFootings

            With AutoDeskModel.RevitFootings(i)

                ' This loop matches the floors loop except for the arrays it reads and writes,
                ' because both use rvtVer1Floors.
                .ID = Ver1AutoDeskModel.RevitFootings(i).ID
                .Name = Ver1AutoDeskModel.RevitFootings(i).Name
                .NumberPoints = Ver1AutoDeskModel.RevitFootings(i).NumberPoints
                .X = Ver1AutoDeskModel.RevitFootings(i).X.Clone
                .Y = Ver1AutoDeskModel.RevitFootings(i).Y.Clone
                .Z = Ver1AutoDeskModel.RevitFootings(i).Z.Clone
                .Thickness = Ver1AutoDeskModel.RevitFootings(i).Thickness

                FillRevitSectionFromVer1RevitSection(.Section, Ver1AutoDeskModel.RevitFootings(i).Section)

                .NumberAreas = Ver1AutoDeskModel.RevitFootings(i).NumberAreas

                ReDim .Areas(.NumberAreas)

                For j = 1 To .NumberAreas

                    .Areas(j).NumberPoints = Ver1AutoDeskModel.RevitFootings(i).Areas(j).NumberPoints
                    .Areas(j).Ptx = Ver1AutoDeskModel.RevitFootings(i).Areas(j).Ptx.Clone
                    .Areas(j).Pty = Ver1AutoDeskModel.RevitFootings(i).Areas(j).Pty.Clone
                    .Areas(j).Ptz = Ver1AutoDeskModel.RevitFootings(i).Areas(j).Ptz.Clone
                    .Areas(j).arcNo = Ver1AutoDeskModel.RevitFootings(i).Areas(j).arcNo.Clone

                Next j

                .Width = Ver1AutoDeskModel.RevitFootings(i).Width
                .Length = Ver1AutoDeskModel.RevitFootings(i).Length
                .Depth = Ver1AutoDeskModel.RevitFootings(i).Depth
                .MatNo = Ver1AutoDeskModel.RevitFootings(i).MatNo

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitArcs

            With AutoDeskModel.RevitArcs(i)

                ' Every arc field is a scalar, so the whole record is copied with plain
                ' assignments.
                .ID = Ver1AutoDeskModel.RevitArcs(i).ID
                .Name = Ver1AutoDeskModel.RevitArcs(i).Name
                .radius = Ver1AutoDeskModel.RevitArcs(i).radius
                .centerX = Ver1AutoDeskModel.RevitArcs(i).centerX
                .centerY = Ver1AutoDeskModel.RevitArcs(i).centerY
                .centerZ = Ver1AutoDeskModel.RevitArcs(i).centerZ
                .startPtX = Ver1AutoDeskModel.RevitArcs(i).startPtX
                .startPtY = Ver1AutoDeskModel.RevitArcs(i).startPtY
                .startPtZ = Ver1AutoDeskModel.RevitArcs(i).startPtZ
                .endPtX = Ver1AutoDeskModel.RevitArcs(i).endPtX
                .endPtY = Ver1AutoDeskModel.RevitArcs(i).endPtY
                .endPtZ = Ver1AutoDeskModel.RevitArcs(i).endPtZ
                .WallIDNo = Ver1AutoDeskModel.RevitArcs(i).WallIDNo
                .ClockWise = Ver1AutoDeskModel.RevitArcs(i).ClockWise
                .normalX = Ver1AutoDeskModel.RevitArcs(i).normalX
                .normalY = Ver1AutoDeskModel.RevitArcs(i).normalY
                .normalZ = Ver1AutoDeskModel.RevitArcs(i).normalZ

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitMaterials

            ' Materials are the first collection in this method whose object numbers are copied
            ' inside the loop.
            AutoDeskModel.MaterialObjectNo(i) = Ver1AutoDeskModel.MaterialObjectNo(i)

            With AutoDeskModel.RevitMaterials(i)

                .ID = Ver1AutoDeskModel.RevitMaterials(i).ID
                .MaterialName = Ver1AutoDeskModel.RevitMaterials(i).MaterialName
                .MaterialType = Ver1AutoDeskModel.RevitMaterials(i).MaterialType
                ' Each of the four property arrays is cloned whole, so the converted material
                ' keeps the array length that was read, not a fixed four slots.
                .YoungsModulus = Ver1AutoDeskModel.RevitMaterials(i).YoungsModulus.Clone
                .PoissonModulus = Ver1AutoDeskModel.RevitMaterials(i).PoissonModulus.Clone
                .ShearModulus = Ver1AutoDeskModel.RevitMaterials(i).ShearModulus.Clone
                .ThermalExpCoeff = Ver1AutoDeskModel.RevitMaterials(i).ThermalExpCoeff.Clone
                .UnitWeight = Ver1AutoDeskModel.RevitMaterials(i).UnitWeight
                .DampingRatio = Ver1AutoDeskModel.RevitMaterials(i).DampingRatio
                .BendingReinforcement = Ver1AutoDeskModel.RevitMaterials(i).BendingReinforcement
                .ShearReinforcement = Ver1AutoDeskModel.RevitMaterials(i).ShearReinforcement
                .ResistanceCalcStrength = Ver1AutoDeskModel.RevitMaterials(i).ResistanceCalcStrength
                .Behaviour = Ver1AutoDeskModel.RevitMaterials(i).Behaviour
                .ConcreteCompression = Ver1AutoDeskModel.RevitMaterials(i).ConcreteCompression
                .ConcreteLightWeight = Ver1AutoDeskModel.RevitMaterials(i).ConcreteLightWeight
                .ConcreteShearStrengthReduction = Ver1AutoDeskModel.RevitMaterials(i).ConcreteShearStrengthReduction
                .SteelMinimumYieldStress = Ver1AutoDeskModel.RevitMaterials(i).SteelMinimumYieldStress
                .SteelMinimumTensileStrength = Ver1AutoDeskModel.RevitMaterials(i).SteelMinimumTensileStrength
                .SteelReductionFactor = Ver1AutoDeskModel.RevitMaterials(i).SteelReductionFactor

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCases

            ' The object number is copied at the same index as its load case.
            AutoDeskModel.LoadCaseObjectNo(i) = Ver1AutoDeskModel.LoadCaseObjectNo(i)

            With AutoDeskModel.RevitLoadCases(i)

                .ID = Ver1AutoDeskModel.RevitLoadCases(i).ID
                .Name = Ver1AutoDeskModel.RevitLoadCases(i).Name
                .Category = Ver1AutoDeskModel.RevitLoadCases(i).Category

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLoadCombos

            AutoDeskModel.LoadComboObjectNo(i) = Ver1AutoDeskModel.LoadComboObjectNo(i)

            With AutoDeskModel.RevitLoadCombos(i)

                .ID = Ver1AutoDeskModel.RevitLoadCombos(i).ID
                .Name = Ver1AutoDeskModel.RevitLoadCombos(i).Name
                ' The count is copied as a number, and the three arrays are cloned whole, so their
                ' lengths come from the file, not from NumberLoadCases.
                .NumberLoadCases = Ver1AutoDeskModel.RevitLoadCombos(i).NumberLoadCases
                .LoadCases = Ver1AutoDeskModel.RevitLoadCombos(i).LoadCases.Clone
                .LoadCaseNos = Ver1AutoDeskModel.RevitLoadCombos(i).LoadCaseNos.Clone
                .Factors = Ver1AutoDeskModel.RevitLoadCombos(i).Factors.Clone

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitPointLoads

            ' The object number is copied at the same index as its point load.
            AutoDeskModel.PointLoadObjectNo(i) = Ver1AutoDeskModel.PointLoadObjectNo(i)

            With AutoDeskModel.RevitPointLoads(i)

                .ID = Ver1AutoDeskModel.RevitPointLoads(i).ID
                .LoadCaseName = Ver1AutoDeskModel.RevitPointLoads(i).LoadCaseName
                .LoadCaseNo = Ver1AutoDeskModel.RevitPointLoads(i).LoadCaseNo
                .X = Ver1AutoDeskModel.RevitPointLoads(i).X
                .Y = Ver1AutoDeskModel.RevitPointLoads(i).Y
                ' .Z and .z name the same kind of field on both sides, since Visual Basic names
                ' ignore case.
                .Z = Ver1AutoDeskModel.RevitPointLoads(i).z
                .Fx = Ver1AutoDeskModel.RevitPointLoads(i).Fx
                .Fy = Ver1AutoDeskModel.RevitPointLoads(i).Fy
                .Fz = Ver1AutoDeskModel.RevitPointLoads(i).Fz
                .mx = Ver1AutoDeskModel.RevitPointLoads(i).mx
                .my = Ver1AutoDeskModel.RevitPointLoads(i).my
                .mz = Ver1AutoDeskModel.RevitPointLoads(i).mz

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitLineLoads

            ' The object number is copied at the same index as its line load.
            AutoDeskModel.LineLoadObjectNo(i) = Ver1AutoDeskModel.LineLoadObjectNo(i)

            With AutoDeskModel.RevitLineLoads(i)

                .ID = Ver1AutoDeskModel.RevitLineLoads(i).ID
                .LoadCaseName = Ver1AutoDeskModel.RevitLineLoads(i).LoadCaseName
                .LoadCaseNo = Ver1AutoDeskModel.RevitLineLoads(i).LoadCaseNo
                .ProjectedLoad = Ver1AutoDeskModel.RevitLineLoads(i).ProjectedLoad
                .X = Ver1AutoDeskModel.RevitLineLoads(i).X
                .Y = Ver1AutoDeskModel.RevitLineLoads(i).Y
                .Z = Ver1AutoDeskModel.RevitLineLoads(i).z
                .Fx = Ver1AutoDeskModel.RevitLineLoads(i).Fx
                .Fy = Ver1AutoDeskModel.RevitLineLoads(i).Fy
                .Fz = Ver1AutoDeskModel.RevitLineLoads(i).Fz
                .mx = Ver1AutoDeskModel.RevitLineLoads(i).mx
                .my = Ver1AutoDeskModel.RevitLineLoads(i).my
                .mz = Ver1AutoDeskModel.RevitLineLoads(i).mz
                ' The second group of line load fields is copied in the same pass, so both groups
                ' reach AutoDeskModel whichever one is used.
                .xi = Ver1AutoDeskModel.RevitLineLoads(i).xi
                .yi = Ver1AutoDeskModel.RevitLineLoads(i).yi
                .zi = Ver1AutoDeskModel.RevitLineLoads(i).zi
                .xj = Ver1AutoDeskModel.RevitLineLoads(i).xj
                .yj = Ver1AutoDeskModel.RevitLineLoads(i).yj
                .zj = Ver1AutoDeskModel.RevitLineLoads(i).zj
                .Fxi = Ver1AutoDeskModel.RevitLineLoads(i).Fxi
                .Fyi = Ver1AutoDeskModel.RevitLineLoads(i).Fyi
                .Fzi = Ver1AutoDeskModel.RevitLineLoads(i).Fzi
                .Fxj = Ver1AutoDeskModel.RevitLineLoads(i).Fxj
                .Fyj = Ver1AutoDeskModel.RevitLineLoads(i).Fyj
                .Fzj = Ver1AutoDeskModel.RevitLineLoads(i).Fzj
                .Mxi = Ver1AutoDeskModel.RevitLineLoads(i).Mxi
                .Myi = Ver1AutoDeskModel.RevitLineLoads(i).Myi
                .Mzi = Ver1AutoDeskModel.RevitLineLoads(i).Mzi
                .Mxj = Ver1AutoDeskModel.RevitLineLoads(i).Mxj
                .Myj = Ver1AutoDeskModel.RevitLineLoads(i).Myj
                .Mzj = Ver1AutoDeskModel.RevitLineLoads(i).Mzj

            End With

        Next i

        For i = 1 To Ver1AutoDeskModel.NumberRevitAreaLoads

            ' The object number is copied at the same index as its area load.
            AutoDeskModel.AreaLoadObjectNo(i) = Ver1AutoDeskModel.AreaLoadObjectNo(i)

            With AutoDeskModel.RevitAreaLoads(i)

                .ID = Ver1AutoDeskModel.RevitAreaLoads(i).ID
                .LoadCaseName = Ver1AutoDeskModel.RevitAreaLoads(i).LoadCaseName
                .LoadCaseNo = Ver1AutoDeskModel.RevitAreaLoads(i).LoadCaseNo
                .NumberRefPoints = Ver1AutoDeskModel.RevitAreaLoads(i).NumberRefPoints
                .NumberCurvePoints = Ver1AutoDeskModel.RevitAreaLoads(i).NumberCurvePoints
                ' These nine Clone calls give the converted load its own arrays. Any of them being
                ' Nothing stops the conversion with an exception.
                .RefPointX = Ver1AutoDeskModel.RevitAreaLoads(i).RefPointX.Clone
                .RefPointY = Ver1AutoDeskModel.RevitAreaLoads(i).RefPointY.Clone
                .RefPointZ = Ver1AutoDeskModel.RevitAreaLoads(i).RefPointZ.Clone
                .CurvePointX = Ver1AutoDeskModel.RevitAreaLoads(i).CurvePointX.Clone
                .CurvePointY = Ver1AutoDeskModel.RevitAreaLoads(i).CurvePointY.Clone
                .CurvePointz = Ver1AutoDeskModel.RevitAreaLoads(i).CurvePointz.Clone
                .ForceX = Ver1AutoDeskModel.RevitAreaLoads(i).ForceX.Clone
                .ForceY = Ver1AutoDeskModel.RevitAreaLoads(i).ForceY.Clone
                .ForceZ = Ver1AutoDeskModel.RevitAreaLoads(i).ForceZ.Clone
                ' The scalar force components and the load totals after them are plain copies.
                .Force1x = Ver1AutoDeskModel.RevitAreaLoads(i).Force1x
                .Force2x = Ver1AutoDeskModel.RevitAreaLoads(i).Force2x
                .Force3x = Ver1AutoDeskModel.RevitAreaLoads(i).Force3x
                .Force1y = Ver1AutoDeskModel.RevitAreaLoads(i).Force1y
                .Force2y = Ver1AutoDeskModel.RevitAreaLoads(i).Force2y
                .Force3y = Ver1AutoDeskModel.RevitAreaLoads(i).Force3y
                .Force1z = Ver1AutoDeskModel.RevitAreaLoads(i).Force1z
                .Force2z = Ver1AutoDeskModel.RevitAreaLoads(i).Force2z
                .Force3z = Ver1AutoDeskModel.RevitAreaLoads(i).Force3z
                .area = Ver1AutoDeskModel.RevitAreaLoads(i).area
                .LoadX = Ver1AutoDeskModel.RevitAreaLoads(i).LoadX
                .LoadY = Ver1AutoDeskModel.RevitAreaLoads(i).LoadY
                .LoadZ = Ver1AutoDeskModel.RevitAreaLoads(i).LoadZ

            End With

        Next i

    End Sub

    'Every element takes at least one byte of the file, so no count can exceed its length
    Private Sub CheckVer1Count(ByVal fn As Integer, ByVal count As Integer)
        ' LOF gives the file length in bytes. Example: with LOF 500, a count of 500 passes and 501
        ' throws.
        If count > LOF(fn) Then
            ' There is no handler in OpenVer1AutoDeskModel, so this exception ends the read and
            ' the conversion never starts.
            Throw New System.IO.EndOfStreamException()
        End If
    End Sub

    ''' <summary>
    ''' Sec is ByRef, so the caller's structure field receives the values, for example .Section
    ''' inside a With on an array element. Ver1Sec is a copy of the structure, but the arrays it
    ''' holds are still the same arrays as in the source.
    ''' </summary>
    Private Sub FillRevitSectionFromVer1RevitSection(ByRef Sec As rvtSection, ByVal Ver1Sec As rvtVer1Section)

        ' Scalar section fields are plain copies into the caller's structure.
        Sec.Name = Ver1Sec.Name
        Sec.Type = Ver1Sec.Type
        Sec.ID = Ver1Sec.ID
        ' Copied first because the ReDim and loop below take their bound from
        ' Sec.NumberParameters.
        Sec.NumberParameters = Ver1Sec.NumberParameters
        ' Index 0 is unused. The parameters go in 1 to NumberParameters, and the source Parameters
        ' must reach the same index.
        ReDim Sec.Parameters(Sec.NumberParameters)

        ' For example, NumberParameters 3 gives Parameters(0 to 3). Indices 1 to 3 are copied, and
        ' a count of 0 leaves one empty slot and copies nothing.
        For i = 1 To Sec.NumberParameters

            With Sec.Parameters(i)

                ' Each parameter is copied field by field, so the source and target parameter
                ' types need only share these four field names.
                .DValue = Ver1Sec.Parameters(i).DValue
                .LValue = Ver1Sec.Parameters(i).LValue
                .SValue = Ver1Sec.Parameters(i).SValue
                .Name = Ver1Sec.Parameters(i).Name

            End With

        Next i

        ' MatNo and NumberLayers are plain copies and do not size anything here.
        Sec.MatNo = Ver1Sec.MatNo
        Sec.NumberLayers = Ver1Sec.NumberLayers
        ' Clone is called on both layer arrays, so neither may be Nothing in the source section.
        Sec.LayerThickness = Ver1Sec.LayerThickness.Clone
        Sec.LayerMaterialID = Ver1Sec.LayerMaterialID.Clone

    End Sub

End Module
