' Synchronises an existing Revit material's structural asset with values from an imported
' rvtMaterials record, and makes sure the family types chosen for imported column, beam and brace
' sections exist in the active document. The material routine writes each property group in its
' own Try block and reads the value back. It collects the names of properties whose stored value
' still differs by more than 1%, so one summary warning can follow the per-exception warnings. The
' section routine walks the column, beam and brace dictionaries in that order with one shared
' progress counter, resolving each selected family and type through FindIfSectionExistsInProject,
' then a family load, then AddConcreteSection. Option Compare Text makes every = and <> on strings
' in this file case-insensitive.
Option Compare Text

Imports Autodesk.Revit.DB
Imports SyvaVex.modVer3
Imports Autodesk.Revit.UI
Imports SyvaVex.modGlobal

Partial Module modImportNew

    ''' <summary>
    ''' When the material has no structural asset to edit, this returns the result of
    ''' ModifyMaterialPropertySet; otherwise it returns True once all groups have been attempted,
    ''' and failures reach the caller only through AddWarning. Several groups divide the incoming
    ''' value by a fixed factor, compare it with the asset's current value, and write only when the
    ''' gap exceeds a tolerance.
    ''' </summary>
    Public Function ModifyRevitMaterialFromZENLELIXMaterial(ByRef mat2 As Material, ByVal ZENLELIXMaterial As rvtMaterials) As Boolean

        Dim tPropertySetElem As PropertySetElement
        'And properties from ZENLELIX material are applied to the Revit material
        Dim bGoodMaterialPropertySet As Boolean
        Dim rvtStructuralAsset As StructuralAsset
        Dim vectorXYZ As XYZ
        Dim vReal As Double
        Dim rvtAssetClass As StructuralAssetClass
        Dim atLeast1Changed As Boolean = False
        Dim modifiedValues As List(Of String)
        Dim decValue As Double
        Dim vecXYZ1 As XYZ
        Dim ratioX As Double
        Dim ratioY As Double
        Dim ratioZ As Double
        ' Equal to the divisor in the Young's modulus reading below, and reused as the skip
        ' tolerance for shear modulus, concrete compression and metal strengths, so changing it
        ' widens or narrows all of those checks at once.
        Dim toleranceYoungsModulusES As Double = 2101522.204724409 '12/29/2011 I changed 'toleranceYoungsModulus' to a value with extra decimals, as it removes the warning about Revit changing YM for steel
        Dim tolerancePoissonModulus As Double = 0.001
        Dim tolFactorSteelUnitWeight As Double = 14.593904199475062
        ' Because of Option Compare Text, a name that differs only in letter case counts as equal
        ' and is left unchanged.
        If Not mat2.Name = ZENLELIXMaterial.MaterialName Then mat2.Name = ZENLELIXMaterial.MaterialName
        ' The asset is reached through the element referenced by StructuralAssetId; if that
        ' element is missing or is not a PropertySetElement, TryCast yields Nothing and so does
        ' the asset.
        tPropertySetElem = TryCast(pApplication.ActiveUIDocument.Document.GetElement(mat2.StructuralAssetId), PropertySetElement)
        rvtStructuralAsset = If(tPropertySetElem Is Nothing, Nothing, tPropertySetElem.GetStructuralAsset)
        ' The property set is handed over before any asset edits, even when it is Nothing; its
        ' Boolean becomes the return value only on the early exit below.
        bGoodMaterialPropertySet = ModifyMaterialPropertySet(tPropertySetElem, ZENLELIXMaterial)
        If rvtStructuralAsset Is Nothing Then Return bGoodMaterialPropertySet
        rvtAssetClass = rvtStructuralAsset.StructuralAssetClass
        Try
            Dim tBehavior = rvtStructuralAsset.Behavior
            ' If this assignment throws, a warning is logged and the later groups still run; the
            ' branches below choose scalar or vector writes from the incoming Behaviour, not from
            ' the asset's.
            If Not tBehavior = ZENLELIXMaterial.Behaviour Then rvtStructuralAsset.Behavior = ZENLELIXMaterial.Behaviour
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " behavior")
        End Try
        ' Holds display names of properties whose read-back value misses the requested one by more
        ' than 1%; it drives the summary warning at the end.
        modifiedValues = New List(Of String)
        ' 1 means stored as requested; each group overwrites the ratios it then tests.
        ratioX = 1 : ratioY = 1 : ratioZ = 1
        Try
            'Young's modulus
            vectorXYZ = rvtStructuralAsset.YoungModulus
            Dim rvtYoungModulus = vectorXYZ(0) / 2101522.204724409
            ' Isotropic materials use only index 1 of the incoming arrays and a scalar setter, and
            ' the write is skipped when the current X component is already within
            ' toleranceYoungsModulusES of the divided value.
            If ZENLELIXMaterial.Behaviour = eMaterialBehavior.Isotropic Then 'ECM1 - always remember ecm2 is isotropic but ecm1 can be 0
                If Math.Abs(vectorXYZ.Item(0) - ZENLELIXMaterial.YoungsModulus(1) / 0.334554) > toleranceYoungsModulusES Then
                    rvtStructuralAsset.SetYoungModulus(ZENLELIXMaterial.YoungsModulus(1) / 0.334554)
                    vecXYZ1 = rvtStructuralAsset.YoungModulus
                    ' Requested value over stored value; a stored zero falls back to the requested
                    ' value itself, so requesting 0.3 and reading back 0 gives a ratio of 0.3, and
                    ' |0.3 - 1| = 0.7 > 0.01 flags the property.
                    ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.YoungsModulus(1) / 0.334554) / vecXYZ1(0), ZENLELIXMaterial.YoungsModulus(1) / 0.334554)
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Young's Modulus")
                End If
            Else
                ' Non-isotropic materials write all three components from indices 1 to 3 with no
                ' tolerance test, and any axis off by more than 1% flags the property once.
                vectorXYZ = New XYZ(ZENLELIXMaterial.YoungsModulus(1) / 0.334554, ZENLELIXMaterial.YoungsModulus(2) / 0.334554, ZENLELIXMaterial.YoungsModulus(3) / 0.334554)
                rvtStructuralAsset.YoungModulus = vectorXYZ
                vecXYZ1 = rvtStructuralAsset.YoungModulus
                ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.YoungsModulus(1) / 0.334554) / vecXYZ1(0), ZENLELIXMaterial.YoungsModulus(1) / 0.334554)
                ratioY = If(vecXYZ1(1) <> 0, (ZENLELIXMaterial.YoungsModulus(2) / 0.334554) / vecXYZ1(1), ZENLELIXMaterial.YoungsModulus(2) / 0.334554)
                ratioZ = If(vecXYZ1(2) <> 0, (ZENLELIXMaterial.YoungsModulus(3) / 0.334554) / vecXYZ1(2), ZENLELIXMaterial.YoungsModulus(3) / 0.334554)
                If Math.Abs(ratioX - 1) > 0.01 Or Math.Abs(ratioY - 1) > 0.01 Or Math.Abs(ratioZ - 1) > 0.01 Then modifiedValues.Add("Young's Modulus")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " Young's modulus")
        End Try

        Try
            'Poisson modulus
            vectorXYZ = rvtStructuralAsset.PoissonRatio
            If ZENLELIXMaterial.Behaviour = eMaterialBehavior.Isotropic Then
                ' A zero incoming Poisson ratio is treated as no value and leaves the asset
                ' untouched; Poisson ratios are written as given, with no divisor.
                If ZENLELIXMaterial.PoissonModulus(1) <> 0 AndAlso Math.Abs(vectorXYZ.Item(0) - ZENLELIXMaterial.PoissonModulus(1)) > tolerancePoissonModulus Then
                    rvtStructuralAsset.SetPoissonRatio(ZENLELIXMaterial.PoissonModulus(1))
                    vecXYZ1 = rvtStructuralAsset.PoissonRatio
                    ratioX = If(vecXYZ1(0) <> 0, ZENLELIXMaterial.PoissonModulus(1) / vecXYZ1(0), ZENLELIXMaterial.PoissonModulus(1))
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Poisson's Ratio")
                End If
            Else
                ' Unlike the isotropic branch, zero components are written here.
                vectorXYZ = New XYZ(ZENLELIXMaterial.PoissonModulus(1), ZENLELIXMaterial.PoissonModulus(2), ZENLELIXMaterial.PoissonModulus(3))
                rvtStructuralAsset.PoissonRatio = vectorXYZ
                vecXYZ1 = rvtStructuralAsset.PoissonRatio
                ratioX = If(vecXYZ1(0) <> 0, ZENLELIXMaterial.PoissonModulus(1) / vecXYZ1(0), ZENLELIXMaterial.PoissonModulus(1))
                ratioY = If(vecXYZ1(1) <> 0, ZENLELIXMaterial.PoissonModulus(2) / vecXYZ1(1), ZENLELIXMaterial.PoissonModulus(2))
                ratioZ = If(vecXYZ1(2) <> 0, ZENLELIXMaterial.PoissonModulus(3) / vecXYZ1(2), ZENLELIXMaterial.PoissonModulus(3))
                If Math.Abs(ratioX - 1) > 0.01 Or Math.Abs(ratioY - 1) > 0.01 Or Math.Abs(ratioZ - 1) > 0.01 Then modifiedValues.Add("Poisson's Ratio")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " Poisson's ratio")
        End Try

        Try
            'Shear modulus
            vectorXYZ = rvtStructuralAsset.ShearModulus
            If ZENLELIXMaterial.Behaviour = eMaterialBehavior.Isotropic Then
                ' Same zero skip as Poisson's ratio, but the tolerance is the one used for Young's
                ' modulus.
                If ZENLELIXMaterial.ShearModulus(1) <> 0 AndAlso Math.Abs(vectorXYZ.Item(0) - ZENLELIXMaterial.ShearModulus(1) / 0.334554) > toleranceYoungsModulusES Then
                    rvtStructuralAsset.SetShearModulus(ZENLELIXMaterial.ShearModulus(1) / 0.334554)
                    vecXYZ1 = rvtStructuralAsset.ShearModulus
                    ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.ShearModulus(1) / 0.334554) / vecXYZ1(0), ZENLELIXMaterial.ShearModulus(1) / 0.334554)
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Shear Modulus")
                End If
            Else
                ' All three shear components are written, zeros included, each divided by the same
                ' factor as Young's modulus.
                vectorXYZ = New XYZ(ZENLELIXMaterial.ShearModulus(1) / 0.334554, ZENLELIXMaterial.ShearModulus(2) / 0.334554, ZENLELIXMaterial.ShearModulus(3) / 0.334554)
                rvtStructuralAsset.ShearModulus = vectorXYZ
                vecXYZ1 = rvtStructuralAsset.ShearModulus
                ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.ShearModulus(1) / 0.334554) / vecXYZ1(0), ZENLELIXMaterial.ShearModulus(1) / 0.334554)
                ratioY = If(vecXYZ1(1) <> 0, (ZENLELIXMaterial.ShearModulus(2) / 0.334554) / vecXYZ1(1), ZENLELIXMaterial.ShearModulus(2) / 0.334554)
                ratioZ = If(vecXYZ1(2) <> 0, (ZENLELIXMaterial.ShearModulus(3) / 0.334554) / vecXYZ1(2), ZENLELIXMaterial.ShearModulus(3) / 0.334554)
                If Math.Abs(ratioX - 1) > 0.01 Or Math.Abs(ratioY - 1) > 0.01 Or Math.Abs(ratioZ - 1) > 0.01 Then modifiedValues.Add("Shear Modulus")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " shear modulus")
        End Try

        Try
            'thermal expansion coeff
            Dim tolerance_ThermalExpansionCoeff = Math.Min(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 50000, 1)
            vectorXYZ = rvtStructuralAsset.ThermalExpansionCoefficient
            If ZENLELIXMaterial.Behaviour = eMaterialBehavior.Isotropic Then
                If Math.Abs(vectorXYZ.Item(0) - (ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5)) > tolerance_ThermalExpansionCoeff Then
                    rvtStructuralAsset.SetThermalExpansionCoefficient((ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5))
                    vecXYZ1 = rvtStructuralAsset.ThermalExpansionCoefficient
                    ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5) / vecXYZ1(0), (ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5))
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Coeff. of Thermal Expansion")
                End If
            Else
                ' Each axis is multiplied by 9/5 and written with no tolerance test.
                vectorXYZ = New XYZ((ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5), (ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5), (ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5))
                rvtStructuralAsset.ThermalExpansionCoefficient = vectorXYZ
                vecXYZ1 = rvtStructuralAsset.ThermalExpansionCoefficient
                ratioX = If(vecXYZ1(0) <> 0, (ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5) / vecXYZ1(0), (ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5))
                ratioY = If(vecXYZ1(1) <> 0, (ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5) / vecXYZ1(1), (ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5))
                ratioZ = If(vecXYZ1(2) <> 0, (ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5) / vecXYZ1(2), (ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5))
                If Math.Abs(ratioX - 1) > 0.01 Or Math.Abs(ratioY - 1) > 0.01 Or Math.Abs(ratioZ - 1) > 0.01 Then modifiedValues.Add("Coeff. of Thermal Expansion")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " thermal expansion coefficient")
        End Try

        Try
            'Density
            decValue = rvtStructuralAsset.Density
            ' Density is always a scalar, whatever the behaviour; the unit weight is divided by
            ' its own factor, and tolFactorSteelUnitWeight is the allowed gap.
            If Math.Abs(decValue - ZENLELIXMaterial.UnitWeight / 0.34632093599999997) > tolFactorSteelUnitWeight Then
                rvtStructuralAsset.Density = ZENLELIXMaterial.UnitWeight / 0.34632093599999997
                vReal = rvtStructuralAsset.Density
                ratioX = If(vReal <> 0, (ZENLELIXMaterial.UnitWeight / 0.34632093599999997) / vReal, ZENLELIXMaterial.UnitWeight / 0.34632093599999997)
                If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Unit Weight")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " unit weight")
        End Try

        Try
            ' Only a positive damping ratio is written; zero or negative leaves the asset's value
            ' as it is, and nothing is read back.
            If ZENLELIXMaterial.DampingRatio > 0 Then rvtStructuralAsset.DampingRatio = ZENLELIXMaterial.DampingRatio
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " damping ratio")
        End Try

        ' The class-specific strengths follow the asset class already on the Revit material, not
        ' anything in the incoming record; any class other than these three gets none of them.
        If rvtAssetClass = StructuralAssetClass.Concrete Then
            Try
                'compressive strength CydeRen - need tools to match materials that do not exist (e.g special structural, steel duct, etc...)
                decValue = rvtStructuralAsset.ConcreteCompression
                ' Compression, lightweight and shear reduction share one Try, so an exception in
                ' compression skips the other two, and the warning names compressive strength
                ' only.
                If Math.Abs(decValue - ZENLELIXMaterial.ConcreteCompression / 0.334554) > toleranceYoungsModulusES Then
                    rvtStructuralAsset.ConcreteCompression = ZENLELIXMaterial.ConcreteCompression / 0.334554
                    vReal = rvtStructuralAsset.ConcreteCompression
                    ratioX = If(vReal <> 0, ZENLELIXMaterial.ConcreteCompression / 0.334554 / vReal, ZENLELIXMaterial.ConcreteCompression / 0.334554)
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Compressive Strength")
                End If
                Dim bLightWeight = rvtStructuralAsset.Lightweight
                ' Any nonzero ConcreteLightWeight counts as True.
                If Not bLightWeight = If(ZENLELIXMaterial.ConcreteLightWeight = 0, False, True) Then rvtStructuralAsset.Lightweight = If(ZENLELIXMaterial.ConcreteLightWeight = 0, False, True)
                'shear strength
                decValue = rvtStructuralAsset.ConcreteShearStrengthReduction
                ' Shear strength reduction reuses the 0.001 Poisson tolerance and has no
                ' read-back, so it never adds to modifiedValues.
                If Math.Abs(decValue - ZENLELIXMaterial.ConcreteShearStrengthReduction) > tolerancePoissonModulus Then
                    rvtStructuralAsset.ConcreteShearStrengthReduction = ZENLELIXMaterial.ConcreteShearStrengthReduction
                End If
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " compressive strength")
            End Try
        ElseIf rvtAssetClass = StructuralAssetClass.Metal Then
            ' Yield and tensile strength share one Try; if yield throws, tensile is not attempted
            ' and the warning names yield stress only.
            Try    'need to develop a methodology to match steel specs in CydeRen
                decValue = rvtStructuralAsset.MinimumYieldStress
                ' Metal assets skip the write when the current value is already within tolerance;
                ' generic assets below do not.
                If Math.Abs(decValue - ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554) > toleranceYoungsModulusES Then
                    rvtStructuralAsset.MinimumYieldStress = ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554
                    vReal = rvtStructuralAsset.MinimumYieldStress
                    ratioX = If(vReal <> 0, ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554 / vReal, ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554)
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Yield Stress")
                End If
                decValue = rvtStructuralAsset.MinimumTensileStrength
                If Math.Abs(decValue - ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554) > toleranceYoungsModulusES Then
                    rvtStructuralAsset.MinimumTensileStrength = ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554
                    vReal = rvtStructuralAsset.MinimumTensileStrength
                    ratioX = If(vReal <> 0, ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554 / vReal, ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554)
                    If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Tensile Strength")
                End If
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " yield stress")
            End Try
        ElseIf rvtAssetClass = StructuralAssetClass.Generic Then
            Try    'need to develop a methodology to match steel specs in CydeRen
                decValue = rvtStructuralAsset.MinimumYieldStress
                ' Generic assets write yield and tensile strength without comparing with the
                ' current value, each in its own Try, so one failing does not stop the other.
                rvtStructuralAsset.MinimumYieldStress = ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554
                vReal = rvtStructuralAsset.MinimumYieldStress
                ratioX = If(vReal <> 0, ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554 / vReal, ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554)
                If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Yield Stress")
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " yield stress")
            End Try
            Try
                decValue = rvtStructuralAsset.MinimumTensileStrength
                rvtStructuralAsset.MinimumTensileStrength = ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554
                vReal = rvtStructuralAsset.MinimumTensileStrength
                ratioX = If(vReal <> 0, ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554 / vReal, ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554)
                If Math.Abs(ratioX - 1) > 0.01 Then modifiedValues.Add("Tensile Strength")
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & "  minimum tensile strength")
            End Try
        End If
        'if atleast 1 value was not properly modified add a warning in the log file for the material
        If modifiedValues.Count = 1 Then
            ' One or two flagged names are spelled out, three or more collapse into "mechanical
            ' properties", and an empty list adds nothing; an empty message is passed where
            ' exception text goes elsewhere.
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " " & modifiedValues.First)
        ElseIf modifiedValues.Count = 2 Then
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " " & modifiedValues.First & " and " & modifiedValues(1))
        ElseIf modifiedValues.Count >= 3 Then
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " mechanical properties")
        End If
        ' True even if groups logged warnings, so callers learn of those only through AddWarning's
        ' output.
        Return True
    End Function

    ''' <summary>
    ''' Ensures each selected section has a usable family type, in three passes: columns, beams,
    ''' then braces. For each section found in the matching Selected*Types dictionary, it looks for
    ''' the family and type in the document, tries to load the family if absent, and, when still
    ''' absent and the section carries parameters, creates one with AddConcreteSection. An error in
    ''' one section becomes a warning, and the loop continues.
    ''' </summary>
    Public Sub ImportAddZENLELIXSections()
        Dim count As Integer
        Dim famSymbol As FamilySymbol = Nothing
        'The frame sections are moved from the created text file to the XML data on this subroutine
        XMLMainElementAdd("Add-New-FrameSection", "4", 0, Nothing, Nothing)
        count = 0
        ' Denominator for the progress label; unselected sections still count, since the counter
        ' rises before the selection test.
        Dim total = ZENLELIXColumnSections.Count + ZENLELIXBeamSections.Count + ZENLELIXBraceSections.Count
        For Each zenlelixSecKVP As KeyValuePair(Of String, rvtSection) In ZENLELIXColumnSections
            Dim zenlelixSecItemValue As rvtSection = zenlelixSecKVP.Value
            Try
                count += 1
                ' The label is refreshed on the first section and on every fifth count, and only
                ' when a status form exists.
                If StatusForm IsNot Nothing AndAlso (count = 1 Or count Mod 5 = 0) Then
                    StatusForm.Activate()
                    StatusForm.lbl.Text = "Processing Frame Member Section...(" & Trim(Str(count)) & "/" & Trim(Str(total)) & ")"
                    StatusForm.Refresh()
                End If
                Dim sectionName = zenlelixSecKVP.Key
                ' Sections with no user mapping are skipped without a warning.
                If Not SelectedColumnTypes.ContainsKey(sectionName) Then Continue For
                Dim combi = SelectedColumnTypes.Item(sectionName)
                ' An empty family name logs a warning naming the first name of the first
                ' AvailableColumnTypes entry, then moves on; if AvailableColumnTypes is empty,
                ' First throws and the Catch turns that into a warning.
                If String.IsNullOrEmpty(combi.fName) Then
                    Dim replacingAvail As KeyValuePair(Of String, String()) = AvailableColumnTypes.First
                    Dim valuesNames As String() = replacingAvail.Value
                    AddWarning("", 0, "Replacing unavailable '" & sectionName & "' with default column type '" & valuesNames(0) & "'")
                    Continue For
                End If
                ' The first lookup avoids loading a family the document already holds.
                famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Column)
                If famSymbol Is Nothing Then
                    ' A failed load warns only when the section has no parameters, because
                    ' parameterised sections fall through to AddConcreteSection; after a
                    ' successful load, the lookup is repeated to get the new symbol.
                    If Not LoadFamilyNameForColumn(combi.fName, combi.tName) Then
                        If zenlelixSecItemValue.NumberParameters = 0 Then AddWarning("'" & sectionName & "' unavailable in the Revit Structure project", 0, " add Revit Structure families for ZenleLix column section names")
                    Else
                        famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Column)
                    End If
                End If
                ' Columns pass 1 to AddConcreteSection; beams and braces pass 2.
                If famSymbol Is Nothing AndAlso zenlelixSecItemValue.NumberParameters > 0 Then famSymbol = AddConcreteSection(zenlelixSecItemValue, 1)
            Catch ex As Exception
                AddWarning(ex.Message, 0, " add Revit Structure families for ZenleLix column section names")
            End Try
        Next
        ' Rebuilt after the column pass, so the cached column types include any family loaded or
        ' created above.
        ProjectColumnFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralColumns)
        For Each zenlelixSecKVP As KeyValuePair(Of String, rvtSection) In ZENLELIXBeamSections
            count += 1
            Try
                If StatusForm IsNot Nothing AndAlso (count = 1 Or count Mod 5 = 0) Then
                    StatusForm.Activate()
                    count += 1
                    StatusForm.lbl.Text = "Processing Frame Member Section...(" & Trim(Str(count)) & "/" & Trim(Str(total)) & ")"
                    StatusForm.Refresh()
                End If
                Dim sectionName = zenlelixSecKVP.Key
                Dim zenlelixSecItemValue As rvtSection = zenlelixSecKVP.Value
                If Not SelectedBeamTypes.ContainsKey(sectionName) Then Continue For
                Dim combi = SelectedBeamTypes.Item(sectionName)
                If String.IsNullOrEmpty(combi.fName) Then
                    Dim replacingAvail As KeyValuePair(Of String, String()) = AvailableFramingTypes.First
                    Dim valuesNames As String() = replacingAvail.Value
                    AddWarning("", 0, "Replacing unavailable '" & sectionName & "' with default beam type '" & valuesNames(0) & "'")
                    Continue For
                End If
                famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Beam)
                If famSymbol Is Nothing Then
                    If Not LoadFamilyNameForBeam(combi.fName, combi.tName) Then
                        If zenlelixSecItemValue.NumberParameters = 0 Then AddWarning("'" & sectionName & " unavailable in the Revit Structure project", 0, " add Revit Structure families for ZenleLix beam section names")
                    Else
                        famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Beam)
                    End If
                End If
                If famSymbol Is Nothing AndAlso zenlelixSecItemValue.NumberParameters > 0 Then famSymbol = AddConcreteSection(zenlelixSecItemValue, 2)
            Catch ex As Exception
                AddWarning(ex.Message, 0, " add Revit Structure families for ZenleLix beam section names")
            End Try
        Next
        For Each zenlelixSecItem In ZENLELIXBraceSections
            Dim sectionName As String = zenlelixSecItem.Key
            Dim zenlelixSecItemValue As rvtSection = zenlelixSecItem.Value
            Try
                count += 1
                If StatusForm IsNot Nothing AndAlso (count = 1 Or count Mod 5 = 0) Then
                    StatusForm.Activate()
                    count += 1
                    StatusForm.lbl.Text = "Processing Frame Member Section...(" & Trim(Str(count)) & "/" & Trim(Str(total)) & ")"
                    StatusForm.Refresh()
                End If
                If Not SelectedBraceTypes.ContainsKey(sectionName) Then Continue For
                Dim combi = SelectedBraceTypes.Item(sectionName)
                If String.IsNullOrEmpty(combi.fName) Then
                    Dim replacingAvail As KeyValuePair(Of String, String()) = AvailableFramingTypes.First
                    Dim valuesNames As String() = replacingAvail.Value
                    AddWarning("", 0, " Replacing unavailable '" & sectionName & "' with default brace type '" & valuesNames(0) & "'")
                    Continue For
                End If
                famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Brace)
                If famSymbol Is Nothing Then
                    ' Braces are looked up with LineType.Brace but loaded through
                    ' LoadFamilyNameForBeam and defaulted from AvailableFramingTypes, the same as
                    ' beams.
                    If Not LoadFamilyNameForBeam(combi.fName, combi.tName) Then
                        If zenlelixSecItemValue.NumberParameters = 0 Then AddWarning("'" & sectionName & " unavailable in the Revit Structure project", 0, " add Revit Structure families for ZenleLix brace section names")
                    Else
                        famSymbol = FindIfSectionExistsInProject(combi.fName, combi.tName, LineType.Brace)
                    End If
                End If
                If famSymbol Is Nothing AndAlso zenlelixSecItemValue.NumberParameters > 0 Then famSymbol = AddConcreteSection(zenlelixSecItemValue, 2)
            Catch ex As Exception
                AddWarning(ex.Message, 0, " add Revit Structure families for ZenleLix brace section names")
            End Try
        Next
        ' Beams and braces are both structural framing, so one refresh after both passes covers
        ' them.
        ProjectFramingFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralFraming)
        ' Forces a full collection and blocks until the finalizers it queued have run.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Two-step lookup: the family is found by name and line type, then the type by name inside it,
    ''' and callers treat a Nothing result as not present. lt is an Integer, so callers' LineType
    ''' values arrive as their numeric value.
    ''' </summary>
    Public Function FindIfSectionExistsInProject(ByVal familyName As String, ByVal typeName As String, ByVal lt As Integer) As FamilySymbol
        Dim existSymbol As FamilySymbol
        Dim fam As Family = FindSectionsFamily(familyName, lt)
        existSymbol = FindIfSymbolExistsInFamily(typeName, fam)
        Return existSymbol
    End Function
End Module
