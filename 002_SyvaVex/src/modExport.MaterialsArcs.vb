' Converts Revit structural materials and arcs into entries of the module's shared 1-based tables
' (RevitProjectMaterials and RevitProjectArcs), reusing an existing entry when one already
' matches. Material imports look up a Revit material through an instance, its symbol or a floor,
' search the table by Revit id, and only on a miss grow the array and append a new slot. Growth
' always happens before the count is raised, and the new slot's index is the new count, so callers
' get back a table position, with 0 meaning no material or arc. Arcs are matched on radius,
' center, both end points and normal before a new one is appended.
Option Strict Off
Option Explicit On


Imports System.Collections.Generic
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Module modExport

    ''' <summary>
    ''' A raw weight density of 100 becomes 100 * 0.157087 = 15.7087 once SetDoubleFromParameter
    ''' applies this factor.
    ''' </summary>
    Private Const cLbsPerCuFt_2_KNPerCuM As Double = 0.157087 ' lb/ft³ to kN/m³
    ''' <summary>
    ''' The factor is about 6.8948, so a raw value of 50 becomes about 344.74.
    ''' </summary>
    Private Const cPsi_2_KPscM As Double = 1.0# / 0.145038 ' psi to kN/m², as for the concrete compression below

    ''' <summary>
    ''' Pairs a curve with a start point; the constructor stores both references exactly as given.
    ''' </summary>
    Friend Structure CurveAndStartPoint
        Public mCurve As Curve
        Public mstartPoint As XYZ
        Friend Sub New(c As Curve, p As XYZ)
            mCurve = c
            mstartPoint = p
        End Sub
    End Structure

#Region "Revit Materials"

#Region "Import Material List"

    ''' <summary>
    ''' Fills outMaterial from the material's structural parameters, scaling each value through
    ''' SetDoubleFromParameter with a per-field coefficient, so a parameter that is missing or
    ''' unreadable leaves the field at whatever Initialize set.
    ''' </summary>
    Private Sub ImportOneMaterialFromRevitMaterialParameters(ByVal inMaterial As Material, ByRef outMaterial As rvtMaterials)

        Dim stuctureAssetClass As StructuralAssetClass

        ' Initialize must run first, because every later step only overwrites a field when its
        ' parameter can be read.
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue ' get revit materialID
        outMaterial.MaterialName = inMaterial.Name ' get revit materialName

        ' set the material type
        stuctureAssetClass = StructuralAssetClass.Undefined
        ' The class is stored as an integer and cast to the enum; with no parameter the class
        ' stays Undefined, so no type is mapped.
        Dim p0 As Parameter = inMaterial.Parameter(BuiltInParameter.ELEM_STRUCTURAL_MATERIAL_CLASS_PARAM)
        If (p0 IsNot Nothing) AndAlso Not (p0 Is Nothing) Then
            stuctureAssetClass = CType(p0.AsInteger(), StructuralAssetClass)
        End If

        ' Only Concrete (1) and Metal (2) are mapped, as in the asset path. Any other class, or a missing class
        ' parameter, leaves the MaterialType set by Initialize.
        Select Case stuctureAssetClass
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
        End Select

        ' Behaviour decides which parameter set is read below; 0 is treated as isotropic.
        SetIntegerFromParameter(outMaterial.Behaviour, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_TYPE_PARAM)) ' behavior
        ' Isotropic case: one value is read and copied to directions 2 and 3, so a raw Young's
        ' modulus of 2.0 gives 2.0 * 0.334554 = 0.669108 in all three slots.
        If outMaterial.Behaviour = 0 Then ' is the material assumed to be isotropic if yes
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_YOUNGS_MODULUS), 0.334554) ' Youngs modulus 1 direction
            outMaterial.YoungsModulus(2) = outMaterial.YoungsModulus(1) ' set youngs Modulus 2 direction
            outMaterial.YoungsModulus(3) = outMaterial.YoungsModulus(1) ' set youngs Modulus 3 direction
            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_POISSION), 1.0#) ' set Poissons Modulus 1 direction
            outMaterial.PoissonModulus(2) = outMaterial.PoissonModulus(1) ' set Poissons Modulus 2 direction
            outMaterial.PoissonModulus(3) = outMaterial.PoissonModulus(1) ' set Poissons Modulus 3 direction
            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_SHEAR_MOD), 0.334554) ' set shear Modulus 1 direction
            outMaterial.ShearModulus(2) = outMaterial.ShearModulus(1) ' set shear Modulus 2 direction
            outMaterial.ShearModulus(3) = outMaterial.ShearModulus(1) ' set shear Modulus 3 direction
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_KoT), 1.0# / 1.8) ' set Thermal Expansion Coeff 1 direction
            outMaterial.ThermalExpCoeff(2) = outMaterial.ThermalExpCoeff(1)
            outMaterial.ThermalExpCoeff(3) = outMaterial.ThermalExpCoeff(1)
        Else ' assume the material is not isotropic
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_YOUNGS_MOD1), 0.334554) ' Youngs modulus 1 direction
            SetDoubleFromParameter(outMaterial.YoungsModulus(2), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_YOUNGS_MOD2), 0.334554) ' Youngs modulus 2 direction
            SetDoubleFromParameter(outMaterial.YoungsModulus(3), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_YOUNGS_MOD3), 0.334554) ' Youngs modulus 3 direction
            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_POISSON1), 1.0#) ' set Poissons Modulus 1 direction
            SetDoubleFromParameter(outMaterial.PoissonModulus(2), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_POISSON2), 1.0#) ' set Poissons Modulus 2 direction
            SetDoubleFromParameter(outMaterial.PoissonModulus(3), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_POISSON3), 1.0#) ' set Poissons Modulus 3 direction
            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_SHEAR_MOD1), 0.334554) ' set shear Modulus 1 direction
            SetDoubleFromParameter(outMaterial.ShearModulus(2), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_SHEAR_MOD2), 0.334554) ' set shear Modulus 2 direction
            SetDoubleFromParameter(outMaterial.ShearModulus(3), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_SHEAR_MOD3), 0.334554) ' set shear Modulus 3 direction
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_KOT1), 1.0# / 1.8) ' set Thermal Expansion Coeff 1 direction
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(2), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_KOT2), 1.0# / 1.8) 'set Thermal Expansion Coeff 2 direction
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(3), inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_AX_KOT3), 1.0# / 1.8) ' set Thermal Expansion Coeff 3 direction
        End If

        ' Weight density uses the lb/ft³ factor declared at the top of the module.
        SetDoubleFromParameter(outMaterial.UnitWeight, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_WEIGHT_DENSITY), cLbsPerCuFt_2_KNPerCuM)
        SetDoubleFromParameter(outMaterial.DampingRatio, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_DAMPING_RATIO), 1.0#)

        'Revit Ver 3 additional paramters
        If (inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_BENDING_REINFORCEMENT) IsNot Nothing) Then
            ' These three values are taken unscaled, and only when the parameter is present.
            SetDoubleFromParameter(outMaterial.BendingReinforcement, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_BENDING_REINFORCEMENT), 1.0#)
        End If

        If (inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_SHEAR_REINFORCEMENT) IsNot Nothing) Then
            SetDoubleFromParameter(outMaterial.ShearReinforcement, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_SHEAR_REINFORCEMENT), 1.0#)
        End If

        If (inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_RESISTANCE_CALC_STRENGTH) IsNot Nothing) Then
            SetDoubleFromParameter(outMaterial.ResistanceCalcStrength, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_RESISTANCE_CALC_STRENGTH), 1.0#)
        End If

        SetDoubleFromParameter(outMaterial.ConcreteCompression, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_CONCRETE_COMPRESSION), 1.0# / 0.145038)
        ' The local starts at 0 and is always assigned to ConcreteLightWeight, so unlike the other
        ' fields a missing or unreadable parameter sets it to 0 rather than leaving the Initialize
        ' value.
        Dim materialIsLightWeightConcrete As Integer = 0
        SetIntegerFromParameter(materialIsLightWeightConcrete, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_LIGHT_WEIGHT_CONCRETE))
        outMaterial.ConcreteLightWeight = materialIsLightWeightConcrete
        SetDoubleFromParameter(outMaterial.ConcreteShearStrengthReduction, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_SHEAR_REDUCTION), 1.0#)
        ' Both steel strengths use the same psi factor as the concrete compression.
        SetDoubleFromParameter(outMaterial.SteelMinimumYieldStress, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_MIN_YIELD_STRESS), cPsi_2_KPscM)
        SetDoubleFromParameter(outMaterial.SteelMinimumTensileStrength, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_MIN_TENSILE_STRENGTH), cPsi_2_KPscM)
        SetDoubleFromParameter(outMaterial.SteelReductionFactor, inMaterial.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_REDUCTION_FACTOR), 1.0#)


    End Sub


    ''' <summary>
    ''' Writes param.AsDouble() * coeff into field; a null parameter or any exception from the read
    ''' leaves field unchanged, so the caller's prior value acts as the default.
    ''' </summary>
    Private Sub SetDoubleFromParameter(ByRef field As Double, param As Parameter, coeff As Double)
        If param Is Nothing Then
            Return
        End If
        Try
            field = param.AsDouble() * coeff

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Integer counterpart of SetDoubleFromParameter, with no scaling and the same rule that a null
    ''' or failing parameter leaves field untouched.
    ''' </summary>
    Private Sub SetIntegerFromParameter(ByRef field As Integer, param As Parameter)
        If param Is Nothing Then
            Return
        End If
        Try
            field = param.AsInteger()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the table number of the first Material among the symbol's material ids, adding it
    ''' when new, or 0 if there are no ids or none resolves to a Material.
    ''' </summary>
    Friend Function ImportOneMaterialFromFamilySym(famSym As FamilySymbol) As Integer

        Dim foundMaterial As Material
        Dim materialNumber As Integer = 0

        ' False asks Revit to leave out paint materials.
        Dim materialIDs As ICollection(Of ElementId) = famSym.GetMaterialIds(False)
        If materialIDs Is Nothing Then ' there is no material associated with this object
            Return 0
        End If

        ' Ids whose element is not a Material are skipped; the first one that is decides the
        ' result and any later ids are ignored.
        For Each m_ID As ElementId In materialIDs ' go through each material id
            Dim aMaterial As Element = pApplication.ActiveUIDocument.Document.GetElement(m_ID)
            foundMaterial = TryCast(aMaterial, Material)

            If Not (foundMaterial Is Nothing) Then
                materialNumber = GetMaterialNumber(foundMaterial.Id.IntegerValue)
                If materialNumber = -1 Then ' if this material is not in the ZenleLix analysis model then add it

                    ' Capacity is reserved before the count goes up, because
                    ' MemoryPreserveMaterial checks count + increment against the current maximum.
                    MemoryPreserveMaterial(1)
                    NumberRevitProjectMaterials += 1 ' include a count for a new material that will be added in this routine
                    materialNumber = NumberRevitProjectMaterials
                    ImportOneMaterialFromRevitMaterial(foundMaterial, RevitProjectMaterials(NumberRevitProjectMaterials))
                End If

                Return materialNumber
            End If

        Next

        Return materialNumber

    End Function


    ''' <summary>
    ''' Finds the instance's material from its structural material parameter, a scan of its
    ''' parameters, its category, or finally its symbol, and returns the table number, adding the
    ''' material when it is not yet present.
    ''' </summary>
    Friend Function ImportOneMaterialFromFamilyInstance(famInstance As FamilyInstance) As Integer

        Dim materialNumber As Integer = 0

        Try

            Dim foundMaterial As Material = Nothing

            Dim materialInfo As New rvtMaterials
            Dim revitMaterialID As ElementId = ElementId.InvalidElementId

            ' When this parameter exists its value is used even if it is the invalid id, which
            ' then leads to the category material below.
            Dim p0 As Parameter = famInstance.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM)
            If p0 IsNot Nothing Then
                revitMaterialID = p0.AsElementId()
            Else
                ' try to match parameter from more general list of internal parameters for beams and columns
                For Each p As Parameter In famInstance.Parameters
                    If p Is Nothing Then
                        Continue For
                    End If

                    Dim pInst = p
                    Dim pName As String = pInst.Definition.Name

                    Dim pDef = pInst.Definition
                    ' The loop has no exit, so when several parameters match, the last one wins;
                    ' the name test runs only for parameters that fail the group and type test.
                    If pInst.StorageType = StorageType.ElementId AndAlso CInt(pDef.ParameterGroup) = -5000105 AndAlso ' -5000105 is STRUCTURAL
                        pDef.ParameterType = ParameterType.Material Then

                        revitMaterialID = p.AsElementId()

                    ElseIf pName = "Column Material" Or pName = "Beam Material" Then
                        revitMaterialID = p.AsElementId()
                    End If


                Next
            End If

            ' With no id found, the category's material is used instead.
            If revitMaterialID = ElementId.InvalidElementId Then
                foundMaterial = famInstance.Category.Material ' get material info 
            Else
                Dim elem As Element = pApplication.ActiveUIDocument.Document.GetElement(revitMaterialID)
                ' CType throws if the element is not a Material; the exception is caught below and
                ' reported as a warning.
                foundMaterial = CType(elem, Material)
            End If

            If foundMaterial Is Nothing Then

                ' Only when neither the parameter nor the category gives a material does the
                ' symbol's material list decide.
                Return ImportOneMaterialFromFamilySym(famInstance.Symbol)

            End If

            materialNumber = GetMaterialNumber(foundMaterial.Id.IntegerValue)
            If materialNumber = -1 Then ' if this material is not in the ZenleLix analysis model then add it

                MemoryPreserveMaterial(1)
                NumberRevitProjectMaterials += 1 ' include a count for a new material that will be added in this routine
                materialNumber = NumberRevitProjectMaterials
                ImportOneMaterialFromRevitMaterial(foundMaterial, RevitProjectMaterials(NumberRevitProjectMaterials))
            End If


        Catch ex As Exception
            ' The warning carries the instance id; the returned number is 0 if the failure came
            ' before a slot was claimed, otherwise the newly claimed number.
            AddWarning(ex.Message, famInstance.Id.IntegerValue, " retrieve material properties")
        End Try

        Return materialNumber

    End Function


    ''' <summary>
    ''' Returns the table number for a floor's material, 0 for a null material or a failed import,
    ''' and the existing number when the id is already in the table.
    ''' </summary>
    Private Function ImportOneMaterialFromFloor(amaterial As Autodesk.Revit.DB.Material) As Integer

        If amaterial Is Nothing Then
            Return 0
        End If

        Dim materialNumber As Integer = GetMaterialNumber(amaterial.Id.IntegerValue)
        If materialNumber <> -1 Then ' if this material is already in the ZenleLix analysis model then return it
            Return materialNumber
        End If


        Try
            MemoryPreserveMaterial(1)
            NumberRevitProjectMaterials += 1 ' include a count for a new material that will be added in this routine
            materialNumber = NumberRevitProjectMaterials
            ImportOneMaterialFromRevitMaterial(amaterial, RevitProjectMaterials(NumberRevitProjectMaterials))

            materialNumber = NumberRevitProjectMaterials

        Catch ex As Exception
            ' On failure the slot already claimed stays counted, but 0 is returned.
            AddWarning(ex.Message, amaterial.Id.IntegerValue, " retrieve material properties")
            Return 0
        End Try

        Return materialNumber

    End Function

    ''' <summary>
    ''' Get the material Number based on the Revit ID number
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMaterialNumber(id As Integer) As Integer


        ' Linear search over slots 1 to the count; the first matching id wins, slot 0 is never
        ' checked, and an empty table gives -1.
        For j As Integer = 1 To NumberRevitProjectMaterials
            If (RevitProjectMaterials(j).ID = id) Then Return j
        Next

        Return -1

    End Function


#End Region

#Region "Preserve Materials"


    ''' <summary>
    ''' Grows the table only when count + Increment exceeds the maximum, with 100 spare slots: count
    ''' 10, maximum 10 and Increment 1 give a new maximum of 111, with existing entries kept by
    ''' Preserve.
    ''' </summary>
    Private Sub MemoryPreserveMaterial(Increment As Integer)
        If NumberRevitProjectMaterials + Increment <= MaxRevitMaterials Then Exit Sub

        MaxRevitMaterials = NumberRevitProjectMaterials + Increment + 100
        ReDim Preserve RevitProjectMaterials(MaxRevitMaterials)

    End Sub

#End Region

#End Region

    ' find if we have already imported this arc
    Public Function ImportOneArc(arc As Autodesk.Revit.DB.Arc) As Integer

        ' get the information on the arc to check quickly whether or not this arc is already in the arc collection
        If arc Is Nothing Then Return 0

        ' The arc's data is copied into locals once, so the search loop and AddOneRevitArc work on
        ' plain numbers; a null arc returns 0 before this.
        Dim centerX As Double
        Dim centerY As Double
        Dim centerZ As Double
        Dim startPtX As Double
        Dim startPtY As Double
        Dim startPtZ As Double
        Dim endPtX As Double
        Dim endPtY As Double
        Dim endPtZ As Double
        Dim radius As Double
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double

        With arc
            centerX = .Center.X
            centerY = .Center.Y
            centerZ = .Center.Z

            startPtX = .GetEndPoint(0).X
            startPtY = .GetEndPoint(0).Y
            startPtZ = .GetEndPoint(0).Z

            endPtX = .GetEndPoint(1).X
            endPtY = .GetEndPoint(1).Y
            endPtZ = .GetEndPoint(1).Z

            radius = .Radius

            normalX = .Normal.X
            normalY = .Normal.Y
            normalZ = .Normal.Z
        End With


        Dim blnFoundSameArc As Boolean = False
        Dim blnRadiusSame As Boolean
        Dim blncenterSame As Boolean
        Dim blnstartSame As Boolean
        Dim blnendSame As Boolean
        Dim i As Integer

        ' An entry matches only if radius, center, start, end and normal all agree, with start
        ' compared to start, so the same arc with its ends swapped is added as a new entry.
        For i = 1 To NumberRevitProjectArcs

            blnRadiusSame = False
            blncenterSame = False
            blnstartSame = False
            blnendSame = False

            ' Radius is compared exactly, while the three points go through
            ' CydeRenGeom.SamePoints.
            If radius = RevitProjectArcs(i).radius Then

                blnRadiusSame = True

                If CydeRenGeom.SamePoints(RevitProjectArcs(i).centerX, RevitProjectArcs(i).centerY, RevitProjectArcs(i).centerZ, centerX, centerY, centerZ) Then

                    blncenterSame = True

                    If CydeRenGeom.SamePoints(RevitProjectArcs(i).startPtX, RevitProjectArcs(i).startPtY, RevitProjectArcs(i).startPtZ, startPtX, startPtY, startPtZ) Then

                        blnstartSame = True

                        If CydeRenGeom.SamePoints(RevitProjectArcs(i).endPtX, RevitProjectArcs(i).endPtY, RevitProjectArcs(i).endPtZ, endPtX, endPtY, endPtZ) Then

                            blnendSame = True

                            ' Each normal component must agree within 0.00001, so an arc with
                            ' normal (0,0,1) does not match one with (0,0,-1).
                            If (Math.Abs(RevitProjectArcs(i).normalX - normalX) < 0.00001) Then
                                If (Math.Abs(RevitProjectArcs(i).normalY - normalY) < 0.00001) Then
                                    If (Math.Abs(RevitProjectArcs(i).normalZ - normalZ) < 0.00001) Then
                                        Return i
                                    End If
                                End If
                            End If
                            ' Once radius, center and both ends match, only the normal remains.
                            ' If the normal differs, the search goes on with later entries.
                            Continue For

                        End If
                    End If
                End If
            End If
        Next

        ' No match was found, so the arc is appended with WallIDNo 0; its number is the new count.
        AddOneRevitArc(radius, centerX, centerY, centerZ, startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ, 0, normalX, normalY, normalZ)

        Return NumberRevitProjectArcs

    End Function

    ''' <summary>
    ''' Appends one arc at index count + 1, growing the array as needed, clearing ID and Name, and
    ''' deriving ClockWise from the normal.
    ''' </summary>
    Private Sub AddOneRevitArc(ByRef radius As Double, ByRef centerX As Double, ByRef centerY As Double, ByRef centerZ As Double, ByRef startPtX As Double, ByRef startPtY As Double, ByRef startPtZ As Double, ByRef endPtX As Double, ByRef endPtY As Double, ByRef endPtZ As Double, ByRef WallIDNo As Integer, ByRef normalX As Double, ByRef normalY As Double, ByRef normalZ As Double)

        Dim i As Integer

        NumberRevitProjectArcs += 1

        ' Growth leaves 100 spare slots: with count 5 and maximum 5, adding one sets the maximum
        ' to 106.
        If NumberRevitProjectArcs > MaxRevitArcs Then

            MaxRevitArcs = NumberRevitProjectArcs + 100
            ReDim Preserve RevitProjectArcs(MaxRevitArcs)
        End If

        i = NumberRevitProjectArcs

        RevitProjectArcs(i).ID = 0
        RevitProjectArcs(i).Name = ""
        RevitProjectArcs(i).radius = radius
        RevitProjectArcs(i).centerX = centerX
        RevitProjectArcs(i).centerY = centerY
        RevitProjectArcs(i).centerZ = centerZ

        RevitProjectArcs(i).startPtX = startPtX
        RevitProjectArcs(i).startPtY = startPtY
        RevitProjectArcs(i).startPtZ = startPtZ

        RevitProjectArcs(i).endPtX = endPtX
        RevitProjectArcs(i).endPtY = endPtY
        RevitProjectArcs(i).endPtZ = endPtZ

        RevitProjectArcs(i).WallIDNo = WallIDNo
        RevitProjectArcs(i).normalX = normalX
        RevitProjectArcs(i).normalY = normalY
        RevitProjectArcs(i).normalZ = normalZ

        ' ClockWise is False only for a positive normal Z; a normal with Z of 0 or below, such as
        ' (0,0,-1) or (1,0,0), gives True.
        If RevitProjectArcs(i).normalZ > 0.0# Then
            RevitProjectArcs(i).ClockWise = False
        Else
            RevitProjectArcs(i).ClockWise = True
        End If

    End Sub

End Module
