' Copies Revit family-type and material data into the exporter's own records. Each section routine
' first sizes a 1-based parameter array and names its slots. It then walks the family symbol's
' parameters, uppercases each name, passes it through ImperialFamilyOrParameterName, and stores
' the value wherever the result matches a slot name. ImportOneFootingModel appends to the
' module-level RevitProjectFootings array and its counter, and ConvertForceUnitsToKipAndFt
' rescales the gathered point, line and area loads in place. The material routines find a
' material's structural asset and map its values, falling back to a parameter-based import when
' there is no asset.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage


Partial Module modExport

#Region "Import Properties below here"
#Region "Data"

#End Region

#Region "Sections"

    ''' <summary>
    ''' Fills a four-slot inverted-tee record. ReDim to NumberParameters gives bounds 0 To 4, so
    ''' index 0 goes unused and slots 1 to 4 line up with the names set below. A slot whose name
    ''' never turns up among the symbol's parameters keeps whatever ReDim gave it. If two Revit
    ''' parameters normalize to the same name, the later one in iteration order wins.
    ''' </summary>
    Private Sub ImportOneSectionPrecastInvertedTeeParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 4 'Need 4 Parameter
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "H1"
        Section.Parameters(2).Name = "H"
        Section.Parameters(3).Name = "B"
        Section.Parameters(4).Name = "SEAT"

        For Each param In famSym.Parameters

            ' The Case labels are compared against the uppercased, normalized name, so any new
            ' label must be written in uppercase to ever match.
            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName

                Case "H1" 'Top of Tee
                    Section.Parameters(1).DValue = param.AsDouble
                Case "H" 'Depth
                    Section.Parameters(2).DValue = param.AsDouble
                Case "B" 'Width
                    Section.Parameters(3).DValue = param.AsDouble
                Case "SEAT"
                    Section.Parameters(4).DValue = param.AsDouble
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Uses the same slot layout and names as the inverted-tee routine, so code reading H1, H, B,
    ''' SEAT by position sees the same order for both shapes.
    ''' </summary>
    Private Sub ImportOneSectionPrecastLShapedBeamParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 4 'Need 4 Parameter
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "H1"
        Section.Parameters(2).Name = "H"
        Section.Parameters(3).Name = "B"
        Section.Parameters(4).Name = "SEAT"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName

                Case "H1" 'Top of Tee
                    Section.Parameters(1).DValue = param.AsDouble
                Case "H" 'Depth
                    Section.Parameters(2).DValue = param.AsDouble
                Case "B"
                    Section.Parameters(3).DValue = param.AsDouble
                Case "SEAT"
                    Section.Parameters(4).DValue = param.AsDouble
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Select Case compares whole strings, so a Revit parameter called DEPTH fills only slot 4 and
    ''' never the SLAB DEPTH slot, even though one name contains the other.
    ''' </summary>
    Private Sub ImportOneSectionPrecastSingleTeeParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 4 'Need 4 Parameter
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "WIDTH"
        Section.Parameters(2).Name = "STEM WIDTH"
        Section.Parameters(3).Name = "SLAB DEPTH"
        Section.Parameters(4).Name = "DEPTH"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName

                Case "WIDTH"
                    Section.Parameters(1).DValue = param.AsDouble
                Case "STEM WIDTH"
                    Section.Parameters(2).DValue = param.AsDouble
                Case "SLAB DEPTH"
                    Section.Parameters(3).DValue = param.AsDouble
                Case "DEPTH"
                    Section.Parameters(4).DValue = param.AsDouble
            End Select

        Next

    End Sub

    ''' <summary>
    ''' A round concrete section stores its one dimension under B, while the round bar routine uses
    ''' D, so consumers must read slot 1 according to the shape.
    ''' </summary>
    Private Sub ImportOneSectionConcreteRoundParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 1 'Basically just the diameter
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "B"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName


                Case "B"
                    Section.Parameters(1).DValue = param.AsDouble

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Same as the round concrete routine; a square section differs only in which routine the
    ''' caller chooses.
    ''' </summary>
    Private Sub ImportOneSectionConcreteSquareParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 1
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "B"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName


                Case "B"
                    Section.Parameters(1).DValue = param.AsDouble

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Accepts two spellings per dimension: H or DEPTH fills slot 2, and B or WIDTH fills slot 1.
    ''' If a symbol carries both B and WIDTH, whichever comes later in Parameters overwrites the
    ''' other.
    ''' </summary>
    Private Sub ImportOneSectionPrecastRectangularParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 3
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "B"
        Section.Parameters(2).Name = "H"
        Section.Parameters(3).Name = "CHAMFER"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName


                Case "CHAMFER"
                    Section.Parameters(3).DValue = param.AsDouble

                Case "H", "DEPTH"
                    Section.Parameters(2).DValue = param.AsDouble

                Case "B", "WIDTH"
                    Section.Parameters(1).DValue = param.AsDouble

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Has one slot named D; any other parameter, B included, is ignored.
    ''' </summary>
    Private Sub ImportOneSectionRoundBarParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 1 'Basically just the diameter
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "D"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName

                Case "D"
                    Section.Parameters(1).DValue = param.AsDouble

            End Select

        Next

    End Sub

    ''' <summary>
    ''' A plate keeps B in slot 1 and D in slot 2; nothing else on the symbol is read.
    ''' </summary>
    Private Sub ImportOneSectionPlateParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)
        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 2 'Few parameters (Have to define anyways)
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "B"
        Section.Parameters(2).Name = "D"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName


                Case "B"
                    Section.Parameters(1).DValue = param.AsDouble
                Case "D"
                    Section.Parameters(2).DValue = param.AsDouble
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Seven slots: B and D, then SY, SX, IY, IX and A, all read straight from the symbol as
    ''' doubles. The section properties therefore come from the family type and are not worked out
    ''' from B and D here.
    ''' </summary>
    Private Sub ImportOneSectionWoodParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)

        Dim param As Parameter
        Dim pName As String

        Section.NumberParameters = 7 'Few parameters (Have to define anyways)
        ReDim Section.Parameters(Section.NumberParameters)

        Section.Parameters(1).Name = "B"
        Section.Parameters(2).Name = "D"
        Section.Parameters(3).Name = "SY"
        Section.Parameters(4).Name = "SX"
        Section.Parameters(5).Name = "IY"
        Section.Parameters(6).Name = "IX"
        Section.Parameters(7).Name = "A"

        For Each param In famSym.Parameters

            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName

                Case "B"
                    Section.Parameters(1).DValue = param.AsDouble
                Case "D"
                    Section.Parameters(2).DValue = param.AsDouble
                Case "SY"
                    Section.Parameters(3).DValue = param.AsDouble
                Case "SX"
                    Section.Parameters(4).DValue = param.AsDouble
                Case "IY"
                    Section.Parameters(5).DValue = param.AsDouble
                Case "IX"
                    Section.Parameters(6).DValue = param.AsDouble
                Case "A"
                    Section.Parameters(7).DValue = param.AsDouble
            End Select

        Next

    End Sub

#End Region

#Region "Footings"

    ''' <summary>
    ''' Returns False when the instance is Nothing, is not a structural footing, has no analytical
    ''' model, or throws while its record is filled. Otherwise it appends one entry to
    ''' RevitProjectFootings and returns True.
    ''' </summary>
    Private Function ImportOneFootingModel(ByRef familyInstance As FamilyInstance) As Boolean

        Dim famSym As FamilySymbol
        Dim Footing_Width As Double
        Dim Footing_Length As Double
        Dim Footing_Depth As Double
        Dim param As Parameter
        Dim pName As String
        Dim anaModel As AnalyticalModel

        ImportOneFootingModel = True

        If (familyInstance Is Nothing) OrElse _
            (familyInstance.StructuralType <> Global.Autodesk.Revit.DB.Structure.StructuralType.Footing) Then
            Return False
        End If

        ' This call comes after the type check but before the analytical-model check, so a footing
        ' with no analytical model still reaches it before the method returns False.
        XMLMainElementAdd("Footing", "6", 0, Nothing, Nothing)

        anaModel = familyInstance.GetAnalyticalModel
        If anaModel Is Nothing Then Return False

        famSym = familyInstance.Symbol

        ' Any dimension the symbol lacks stays 0. THICKNESS and DEPTH both feed Footing_Depth, and
        ' if both exist the later one wins.
        For Each param In famSym.Parameters
            pName = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case pName
                Case "WIDTH"
                    Footing_Width = param.AsDouble
                Case "LENGTH"
                    Footing_Length = param.AsDouble
                Case "THICKNESS", "DEPTH"
                    Footing_Depth = param.AsDouble
            End Select
        Next param

        ' The counter goes up before the array grows, so the new entry sits at index
        ' NumberRevitProjectFootings. After the third footing, for example, the bounds are 0 To 3
        ' with index 0 unused.
        NumberRevitProjectFootings += 1
        ReDim Preserve RevitProjectFootings(0 To NumberRevitProjectFootings)
        Try
            With RevitProjectFootings(NumberRevitProjectFootings)
                .GUIDS.RevitGUID = familyInstance.UniqueId
                .ID = familyInstance.Id.IntegerValue
                .Name = familyInstance.Name
                ' A footing is recorded as one point, the analytical model's location, held in
                ' slot 1 of X, y and z.
                .NumberPoints = 1
                ReDim .X(.NumberPoints)
                ReDim .y(.NumberPoints)
                ReDim .z(.NumberPoints)
                .X(1) = anaModel.GetPoint.X
                .y(1) = anaModel.GetPoint.Y
                .z(1) = anaModel.GetPoint.Z
                .Width = Footing_Width
                .Depth = Footing_Depth
                .Length = Footing_Length
                ' Progress is refreshed on the first footing, on every fifth one, and from
                ' MaxRevitFootings onward. With MaxRevitFootings = 12 the line updates at 1, 5, 10
                ' and 12. The list must already hold at least eight items for Items(7) to exist.
                If NumberRevitProjectFootings = 1 Or NumberRevitProjectFootings Mod 5 = 0 Or NumberRevitProjectFootings >= MaxRevitFootings Then
                    sForm.lstActivity.Items(7) = "  Total Footings Processed...(" & Trim(Str(NumberRevitProjectFootings)) & "/" & Trim(Str(MaxRevitFootings)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            End With
        Catch ex As Exception
            ' Any failure inside the Try, the progress update included, undoes the append. The
            ' counter drops back and ReDim Preserve trims the array, so the half-filled entry does
            ' not survive.
            AddWarning(ex.Message, familyInstance.Id.IntegerValue, " export footing")
            NumberRevitProjectFootings -= 1
            ReDim Preserve RevitProjectFootings(0 To NumberRevitProjectFootings)
            Return False
        End Try

        ' Reached only on success, where the function value is still the True set at the start.
        Return ImportOneFootingModel

    End Function

    ''' <summary>
    ''' Rescales every gathered load in place by dividing by 3.28084, then by 4.44822162, then by
    ''' 1000. For example, 1000 becomes 1000 / 3.28084 / 4.44822162 / 1000, about 0.0685. The stored
    ''' values are overwritten, so a second call would rescale values that were already converted.
    ''' </summary>
    Public Sub ConvertForceUnitsToKipAndFt()

        Dim i As Integer

        ' Each array is walked from 1, matching the 1-based layout used elsewhere in this module,
        ' and forces and moments get the same factor.
        For i = 1 To NumberRevitProjectPointLoads
            With RevitProjectPointLoads(i)
                .Fx = .Fx / 3.28084 / 4.44822162 / 1000
                .Fy = .Fy / 3.28084 / 4.44822162 / 1000
                .Fz = .Fz / 3.28084 / 4.44822162 / 1000
                .mx = .mx / 3.28084 / 4.44822162 / 1000
                .my = .my / 3.28084 / 4.44822162 / 1000
                .mz = .mz / 3.28084 / 4.44822162 / 1000
            End With
        Next

        ' Both ends of a line load, i and j, are scaled by the same factor, so the ratio between
        ' the two ends does not change.
        For i = 1 To NumberRevitProjectLineLoads
            With RevitProjectLineLoads(i)
                .Fxi = .Fxi / 3.28084 / 4.44822162 / 1000
                .Fyi = .Fyi / 3.28084 / 4.44822162 / 1000
                .Fzi = .Fzi / 3.28084 / 4.44822162 / 1000
                .Mxi = .Mxi / 3.28084 / 4.44822162 / 1000
                .Myi = .Myi / 3.28084 / 4.44822162 / 1000
                .Mzi = .Mzi / 3.28084 / 4.44822162 / 1000
                .Fxj = .Fxj / 3.28084 / 4.44822162 / 1000
                .Fyj = .Fyj / 3.28084 / 4.44822162 / 1000
                .Fzj = .Fzj / 3.28084 / 4.44822162 / 1000
                .Mxj = .Mxj / 3.28084 / 4.44822162 / 1000
                .Myj = .Myj / 3.28084 / 4.44822162 / 1000
                .Mzj = .Mzj / 3.28084 / 4.44822162 / 1000
            End With
        Next

        For i = 1 To NumberRevitProjectAreaLoads
            With RevitProjectAreaLoads(i)
                .LoadX = .LoadX / 3.28084 / 4.44822162 / 1000
                .LoadY = .LoadY / 3.28084 / 4.44822162 / 1000
                .LoadZ = .LoadZ / 3.28084 / 4.44822162 / 1000
            End With
        Next

    End Sub

#End Region

#Region "Materials"

    ''' <summary>
    ''' materialType stays 0 whenever no asset is found, so callers should test the returned asset
    ''' for Nothing rather than relying on the class value.
    ''' </summary>
    Public Function RetrieveMaterialStructuralAsset(ByVal inMaterial As Material, ByRef materialType As StructuralAssetClass) As StructuralAsset

        ' This function obtains the structural asset for the input material and returns it.
        ' (Note, only an Autodesk.Revit.DB.StructuralAsset object can be returned here;
        '  a different property set type could also be returned which implicitly means
        '  that a material type is returned for which a structural data is not defined.

        ' Initialize.
        materialType = 0
        RetrieveMaterialStructuralAsset = Nothing

        ' Find the property set element of the structural asset for the input material.
        Dim propertyElem As PropertySetElement = RetrieveMaterialPropertySetElement(inMaterial)
        If propertyElem Is Nothing Then
            Return RetrieveMaterialStructuralAsset
        End If

        ' Extract the structural asset from the property set element.
        RetrieveMaterialStructuralAsset = propertyElem.GetStructuralAsset()
        If Not RetrieveMaterialStructuralAsset Is Nothing Then
            materialType = RetrieveMaterialStructuralAsset.StructuralAssetClass
        End If

    End Function

    ''' <summary>
    ''' Looks up the material's StructuralAssetId in the active document of pApplication, so the
    ''' material must belong to that document. TryCast returns Nothing when the element found is not
    ''' a PropertySetElement.
    ''' </summary>
    Public Function RetrieveMaterialPropertySetElement(ByVal inMaterial As Material) As PropertySetElement

        ' This function obtains the property set element (Autodesk.Revit.DB.PropertySetElement)
        ' for the input material and returns it.

        Dim propId As Integer = inMaterial.StructuralAssetId.IntegerValue

        ' The property set element for the material asset can be found in the Document.
        RetrieveMaterialPropertySetElement = TryCast(pApplication.ActiveUIDocument.Document.GetElement(inMaterial.StructuralAssetId), PropertySetElement)

    End Function

    ''' <summary>
    ''' Builds outMaterial from the structural asset when there is one. Without one it passes both
    ''' arguments to ImportOneMaterialFromRevitMaterialParameters and returns, skipping everything
    ''' below.
    ''' </summary>
    Private Sub ImportOneMaterialFromRevitMaterial(ByVal inMaterial As Material, ByRef outMaterial As rvtMaterials)

        ' The Generic starting value does not last: RetrieveMaterialStructuralAsset sets the class
        ' to 0 before its lookup and writes the asset's class only when an asset is found.
        Dim propertyClass As StructuralAssetClass = StructuralAssetClass.Generic
        Dim structAsset As StructuralAsset = RetrieveMaterialStructuralAsset(inMaterial, propertyClass)

        If structAsset Is Nothing Then
            Call ImportOneMaterialFromRevitMaterialParameters(inMaterial, outMaterial)
            Exit Sub
        End If

        ' Initialize is called before any field is filled, so it cannot overwrite the assignments
        ' that follow.
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue
        outMaterial.GUIDS.RevitGUID = inMaterial.UniqueId
        outMaterial.MaterialName = inMaterial.Name

        ' MaterialType codes are 1 for concrete, 2 for metal, and 0 for every other asset class,
        ' Generic included.
        Select Case propertyClass
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
            Case Else
                outMaterial.MaterialType = 0
        End Select

        outMaterial.Behaviour = structAsset.Behavior

        ' Each axis of the modulus is multiplied by 0.334554, so an asset value of 1,000,000
        ' becomes 334,554. The Poisson ratios below are copied unscaled because they have no
        ' units.
        outMaterial.YoungsModulus(1) = structAsset.YoungModulus.X * 0.334554
        outMaterial.YoungsModulus(2) = structAsset.YoungModulus.Y * 0.334554
        outMaterial.YoungsModulus(3) = structAsset.YoungModulus.Z * 0.334554

        outMaterial.PoissonModulus(1) = structAsset.PoissonRatio.X
        outMaterial.PoissonModulus(2) = structAsset.PoissonRatio.Y
        outMaterial.PoissonModulus(3) = structAsset.PoissonRatio.Z

        outMaterial.ShearModulus(1) = structAsset.ShearModulus.X * 0.334554
        outMaterial.ShearModulus(2) = structAsset.ShearModulus.Y * 0.334554
        outMaterial.ShearModulus(3) = structAsset.ShearModulus.Z * 0.334554

        ' Multiplying by 5/9 turns, for example, 1.8E-05 into 1.0E-05.
        outMaterial.ThermalExpCoeff(1) = structAsset.ThermalExpansionCoefficient.X * 5.0# / 9.0#
        outMaterial.ThermalExpCoeff(2) = structAsset.ThermalExpansionCoefficient.Y * 5.0# / 9.0#
        outMaterial.ThermalExpCoeff(3) = structAsset.ThermalExpansionCoefficient.Z * 5.0# / 9.0#

        ' Unit weight is density times 0.010764 times 32.174, a combined factor of about 0.3463,
        ' so a density of 100 gives about 34.63.
        outMaterial.UnitWeight = structAsset.Density * 0.010764 * 32.174
        outMaterial.DampingRatio = structAsset.DampingRatio

        ' Concrete fills only the concrete fields. Metal and Generic share the yield and tensile
        ' strengths, and only Metal adds the reduction factor and resistance strength. Any other
        ' asset class gets none of these strength fields.
        If propertyClass = StructuralAssetClass.Concrete Then
            outMaterial.BendingReinforcement = structAsset.ConcreteBendingReinforcement * 0.334554
            outMaterial.ShearReinforcement = structAsset.ConcreteShearReinforcement * 0.334554
            outMaterial.ConcreteCompression = structAsset.ConcreteCompression * 0.334554
            outMaterial.ConcreteLightWeight = structAsset.Lightweight
            outMaterial.ConcreteShearStrengthReduction = structAsset.ConcreteShearStrengthReduction
        ElseIf propertyClass = StructuralAssetClass.Metal Or propertyClass = StructuralAssetClass.Generic Then
            outMaterial.SteelMinimumYieldStress = structAsset.MinimumYieldStress * 0.334554
            outMaterial.SteelMinimumTensileStrength = structAsset.MinimumTensileStrength * 0.334554
            If propertyClass = StructuralAssetClass.Metal Then
                outMaterial.SteelReductionFactor = structAsset.MetalReductionFactor
                outMaterial.ResistanceCalcStrength = structAsset.MetalResistanceCalculationStrength
            End If
        End If

    End Sub

#End Region


#End Region

End Module
