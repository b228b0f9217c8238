' Reads the active document's materials into module-level lookup maps, then uses those maps to
' update or create materials from an imported array of rvtMaterials records.
' ImportGetRevitMaterials has to run first: it rebuilds m_materialsMap, m_structuralMaterialsMap,
' m_materialPropertySets and four maps keyed by a strength or modulus value.
' ImportAddZENLELIXMaterial reads all of them. For each record it either modifies an existing
' structural material of the same name, or duplicates a template material chosen by class and by
' exact numeric match, attaches a structural property set and registers the result in
' m_materialsMap. GetMaterialType reads a material's asset class, CreatePropertySet builds a new
' asset for a record type, and ModifyMaterialPropertySet writes a record's values into a property
' set's parameters.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.DB

Partial Module modImportNew

	''' <summary>
	''' Returns True in every case. Clearing every map first means a repeated call keeps nothing
	''' from an earlier document state. A failure on one material only adds a warning, and the loop
	''' goes on.
	''' </summary>
	Public Function ImportGetRevitMaterials() As Boolean
		m_materialsMap.Clear()
		m_structuralMaterialsMap.Clear()
		m_concreteMaterialsByGradeMap.Clear()
		m_steelMaterialsByGradeMap.Clear()
		m_woodMaterialsByEMap.Clear()
		m_otherMaterialsByEMap.Clear()
		m_materialPropertySets.Clear()

		' Property sets are indexed by name before the materials are read, so a set that no
		' material uses can still be found by name later. With duplicate names, the last one read
		' wins.
		Dim propertySetElements As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(PropertySetElement), False)
		Dim doc = pApplication.ActiveUIDocument.Document
		For Each propertySetId As ElementId In propertySetElements
			Dim element As Element = doc.GetElement(propertySetId)
			Dim propertySet As PropertySetElement = TryCast(element, PropertySetElement)
			If propertySet IsNot Nothing Then m_materialPropertySets(propertySet.Name) = propertySet
		Next

		Dim materialElements As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Autodesk.Revit.DB.Material), False)
		For Each materialElementId In materialElements
			Dim materialElement As Element = doc.GetElement(materialElementId)

			Dim material As Autodesk.Revit.DB.Material = TryCast(materialElement, Autodesk.Revit.DB.Material)
			If material Is Nothing Then Continue For
			Try
				' Each material is recorded by name before the structural checks. Materials
				' without a property set or structural asset therefore appear in m_materialsMap
				' but not in m_structuralMaterialsMap.
				m_materialsMap(material.Name) = material

				Dim propertySet As PropertySetElement = RetrieveMaterialPropertySetElement(material)
				If propertySet Is Nothing Then Continue For

				Dim asset As StructuralAsset = propertySet.GetStructuralAsset()
				If ((asset Is Nothing)) Then Continue For

				Dim materialType = asset.StructuralAssetClass
				m_structuralMaterialsMap(material.Name) = material
				m_materialPropertySets(propertySet.Name) = propertySet

				' The grade maps are keyed by exact Double values, and zero values are skipped so
				' unset strengths do not all collide on key 0. When two materials share a value,
				' the later one overwrites the earlier.
				Select Case materialType
					Case StructuralAssetClass.Concrete
						Dim compressivestrength As Double = asset.ConcreteCompression
						If (compressivestrength <> 0) Then m_concreteMaterialsByGradeMap(compressivestrength) = material
					Case StructuralAssetClass.Metal
						Dim yieldstress As Double = asset.MinimumYieldStress
						If (yieldstress <> 0) Then m_steelMaterialsByGradeMap(yieldstress) = material
					Case StructuralAssetClass.Wood
						Dim eX As XYZ = asset.YoungModulus
						' Wood is keyed by the X component of its Young's modulus, and the
						' remaining classes below use the same key.
						If (eX(0) <> 0) Then m_woodMaterialsByEMap(eX(0)) = material
					Case Else
						Dim eX As XYZ = asset.YoungModulus
						If (eX(0) <> 0) Then m_otherMaterialsByEMap(eX(0)) = material
				End Select
			Catch error_local As System.Exception
				AddWarning(error_local.Message, material.Id.IntegerValue, "sort Revit materials")
			End Try
		Next

		Return True
	End Function

	''' <summary>
	''' Returns the raw value 0 when there is no material or no structural asset. Otherwise it
	''' resolves the asset element and delegates to the overload below.
	''' </summary>
	Public Function GetMaterialType(material As Autodesk.Revit.DB.Material) As StructuralAssetClass
		If material Is Nothing Then Return 0
		If material.StructuralAssetId = ElementId.InvalidElementId Then Return 0
		Dim propElem As PropertySetElement = TryCast(pApplication.ActiveUIDocument.Document.GetElement(material.StructuralAssetId), PropertySetElement)
		Return GetMaterialType(propElem)
	End Function

	Public Function GetMaterialType(propElem As PropertySetElement) As StructuralAssetClass
		If (propElem Is Nothing) Then Return 0
		' The class is stored as an integer parameter, and Option Strict Off lets AsInteger
		' convert to the enum on return.
		Dim mecClass As Parameter = propElem.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS)
		If (mecClass IsNot Nothing) Then Return mecClass.AsInteger()
		Return 0
	End Function
	''' <summary>
	''' Records are read from index 1 through NumberMaterials, and index 0 is never used. A zero
	''' count returns True without touching the document. An empty structural map returns False
	''' before any record is handled.
	''' </summary>
	Public Function ImportAddZENLELIXMaterial(NumberMaterials As Integer, ByRef ZENLELIXMaterials() As rvtMaterials, DoRefresh As Boolean) As Boolean
		If NumberMaterials = 0 Then Return True
		Dim concrete As Autodesk.Revit.DB.Material = Nothing, metal As Autodesk.Revit.DB.Material = Nothing, wood As Autodesk.Revit.DB.Material = Nothing, other As Autodesk.Revit.DB.Material = Nothing
		Dim materialType As StructuralAssetClass

		If Not (m_structuralMaterialsMap.Count <> 0) Then Return False
		' Keeps one default material per class. Because the loop overwrites, the last material of
		' each class in the map's enumeration order becomes the default.
		For Each material As Autodesk.Revit.DB.Material In m_structuralMaterialsMap.Values
			materialType = GetMaterialType(material)
			If materialType = StructuralAssetClass.Concrete Then
				concrete = material
			ElseIf materialType = StructuralAssetClass.Metal Then
				metal = material
			ElseIf materialType = StructuralAssetClass.Wood Then
				wood = material
			ElseIf materialType = StructuralAssetClass.Generic Then
				other = material
			End If
		Next

		' When neither a generic nor a wood default exists, the first material whose name contains
		' "Structure" or "STRUCTURE" becomes the fallback for other types.
		If other Is Nothing AndAlso wood Is Nothing Then
			For Each pair In m_materialsMap
				If (pair.Key.Contains("Structure") Or pair.Key.Contains("STRUCTURE")) Then
					other = pair.Value
					Exit For
				End If
			Next
		End If

		For Index As Integer = 1 To NumberMaterials

			Try
				' A name that already exists is modified only if that material has a structural
				' asset. A non-structural material of the same name is left unchanged, and no new
				' material is created.
				If m_materialsMap.ContainsKey(ZENLELIXMaterials(Index).MaterialName) Then
					If m_structuralMaterialsMap.ContainsKey(ZENLELIXMaterials(Index).MaterialName) Then
						ModifyRevitMaterialFromZENLELIXMaterial(m_materialsMap(ZENLELIXMaterials(Index).MaterialName), ZENLELIXMaterials(Index))
					End If
				Else
					' The map cannot be empty here, since every structural material was also added
					' to m_materialsMap. Its first entry is the template when no class default or
					' value match applies.
					Dim templateMaterial As Autodesk.Revit.DB.Material = (From pair In m_materialsMap).First.Value

					Select Case ZENLELIXMaterials(Index).MaterialType
						Case 1
							If concrete IsNot Nothing Then templateMaterial = concrete
							Try
								' Converts with the same 0.334554 divisor that
								' ModifyMaterialPropertySet uses for concrete compression, then
								' looks for an exact key. For example, 10 gives about 29.8905, and
								' only a material whose stored value equals that Double exactly
								' replaces the concrete default.
								Dim compressiveStrength As Double = ZENLELIXMaterials(Index).ConcreteCompression / 0.334554
								If (m_concreteMaterialsByGradeMap.ContainsKey(compressiveStrength)) Then templateMaterial = m_concreteMaterialsByGradeMap(compressiveStrength)
							Catch ex As Exception
							End Try
						Case 2
							If (metal IsNot Nothing) Then templateMaterial = metal
							Try
								Dim yieldStress As Double = ZENLELIXMaterials(Index).SteelMinimumYieldStress / 0.334554
								If (m_steelMaterialsByGradeMap.ContainsKey(yieldStress)) Then templateMaterial = m_steelMaterialsByGradeMap(yieldStress)
							Catch ex As Exception
							End Try
						' Types other than 1 and 2 prefer the "other" default over wood. With
						' neither available, the template stays the first map entry. The record's
						' first Young's modulus component is matched against the X-component keys.
						Case Else
							If (other IsNot Nothing) Then
								templateMaterial = other
								Try
									Dim eVal As Double = ZENLELIXMaterials(Index).YoungsModulus(1) / 0.334554
									If (m_otherMaterialsByEMap.ContainsKey(eVal)) Then templateMaterial = m_otherMaterialsByEMap(eVal)
								Catch ex As Exception
								End Try
							ElseIf (wood IsNot Nothing) Then
								templateMaterial = wood
								Try
									Dim eVal As Double = ZENLELIXMaterials(Index).YoungsModulus(1) / 0.334554
									If (m_woodMaterialsByEMap.ContainsKey(eVal)) Then templateMaterial = m_woodMaterialsByEMap(eVal)
								Catch ex As Exception
								End Try
							End If
					End Select

					Dim material As Autodesk.Revit.DB.Material = templateMaterial.Duplicate(ZENLELIXMaterials(Index).MaterialName)
					Dim structAssetId As ElementId = templateMaterial.StructuralAssetId
					Dim propertySet As PropertySetElement = Nothing
					' A property set that already carries the record's name is reused as is.
					' Otherwise the template's structural asset element is duplicated under the
					' record's name.
					If m_materialPropertySets.ContainsKey(ZENLELIXMaterials(Index).MaterialName) Then
						propertySet = m_materialPropertySets(ZENLELIXMaterials(Index).MaterialName)
					Else
						Dim existingSet As PropertySetElement = Nothing
						If structAssetId <> ElementId.InvalidElementId Then existingSet = TryCast(pApplication.ActiveUIDocument.Document.GetElement(structAssetId), PropertySetElement)
						propertySet = If(existingSet IsNot Nothing, existingSet.Duplicate(pApplication.ActiveUIDocument.Document, ZENLELIXMaterials(Index).MaterialName), Nothing)
					End If

					Dim propSetId As ElementId = ElementId.InvalidElementId
					' Order of choice: the named or duplicated set, then the template's own asset
					' id (shared with the template), then a new set. If CreatePropertySet returns
					' Nothing, reading .Id throws, the empty Catch swallows it, and propSetId
					' stays invalid.
					If propertySet IsNot Nothing Then
						propSetId = propertySet.Id
					ElseIf structAssetId <> ElementId.InvalidElementId Then
						propSetId = structAssetId
					Else
						Try
							propertySet = CreatePropertySet(ZENLELIXMaterials(Index).MaterialName, ZENLELIXMaterials(Index).MaterialType)
							propSetId = propertySet.Id
						Catch ex As Exception
						End Try
					End If

					' Only a material given a structural aspect is modified and registered in
					' m_materialsMap. Otherwise the duplicated material remains in the document,
					' and only a warning is recorded.
					If propSetId <> ElementId.InvalidElementId Then
						material.SetMaterialAspectByPropertySet(MaterialAspect.Structural, propSetId)
						ModifyRevitMaterialFromZENLELIXMaterial(material, ZENLELIXMaterials(Index))
						m_materialsMap(ZENLELIXMaterials(Index).MaterialName) = material
					Else
						AddWarning("Missing structural assets", material.Id.IntegerValue, "set material '" & ZENLELIXMaterials(Index).MaterialName & "' mechanical properties")
					End If
				End If
			Catch error_local As Exception
				' Errors for a whole record are reported with element id 0, because the new
				' material may not exist yet.
				AddWarning(error_local.Message, 0, "add material '" & ZENLELIXMaterials(Index).MaterialName & "'")
			End Try

			' The status label shows progress per record, for example "Processing
			' Material...(3/10)".
			If DoRefresh Then
				StatusForm.Activate()
				StatusForm.lbl.Text = "Processing Material...(" & Trim(Str(Index)) & "/" & Trim(Str(NumberMaterials)) & ")"
				StatusForm.Refresh()
			End If
		Next Index

		Return True
	End Function

	''' <summary>
	''' Record type 1 maps to Concrete, 2 to Metal and any other value to Generic. Any failure while
	''' creating the asset or element returns Nothing.
	''' </summary>
	Private Function CreatePropertySet(ByVal matName As String, ByVal mt As Integer) As PropertySetElement
		Try
			Dim propertySetType As StructuralAssetClass = StructuralAssetClass.Generic
			Select Case mt
				Case 1
					propertySetType = StructuralAssetClass.Concrete
				Case 2
					propertySetType = StructuralAssetClass.Metal
			End Select

			Dim asset As New StructuralAsset(matName, propertySetType)
			Return PropertySetElement.Create(pApplication.ActiveUIDocument.Document, asset)
		Catch error_local As Exception
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns False for a missing set or any exception, and True otherwise. The asset class is
	''' changed only toward Concrete or Metal, so other record types keep the set's current class.
	''' </summary>
	Private Function ModifyMaterialPropertySet(ByVal propertySet As PropertySetElement, ByVal ZENLELIXMaterial As rvtMaterials) As Boolean
		If ((propertySet Is Nothing)) Then Return False
		Try
			Dim assetPropertyType As StructuralAssetClass = StructuralAssetClass.Undefined
			If (ZENLELIXMaterial.MaterialType = 1) Then
				assetPropertyType = StructuralAssetClass.Concrete
			ElseIf (ZENLELIXMaterial.MaterialType = 2) Then
				assetPropertyType = StructuralAssetClass.Metal
			End If

			Dim modifiableAssetClass As Boolean = False
			Dim thisAssetPropertyType As StructuralAssetClass = StructuralAssetClass.Undefined
			If (propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS) IsNot Nothing) Then
				thisAssetPropertyType = propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS).AsInteger()
				If (assetPropertyType = StructuralAssetClass.Concrete) Then
					' The value returned by SetIntParameter replaces thisAssetPropertyType, which
					' later decides whether concrete or steel fields are written.
					If (thisAssetPropertyType <> StructuralAssetClass.Concrete) Then thisAssetPropertyType = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS), assetPropertyType, modifiableAssetClass)
				ElseIf (assetPropertyType = StructuralAssetClass.Metal) Then
					If (thisAssetPropertyType <> assetPropertyType) Then thisAssetPropertyType = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS), assetPropertyType, modifiableAssetClass)
				End If
			End If

			Dim modifiableBehaviour As Boolean = False
			' When the result of writing Behaviour is 0, only the first component of each property
			' is written, through parameters cast from numeric ids. Otherwise all three direction
			' components are written.
			Dim userModifiable As Integer = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR), ZENLELIXMaterial.Behaviour, modifiableBehaviour)

			' The same Double is passed as the third argument of every Young's modulus call. The
			' flag modifiable2 is shared by the second and third components of every property.
			Dim modulusOfElasticity As Double = 2101522.2204724409
			Dim modifiable As Boolean = False
			Dim modifiable2 As Boolean = False
			If userModifiable = 0 Then
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140401, BuiltInParameter)), ZENLELIXMaterial.YoungsModulus(1) / 0.334554, modulusOfElasticity, modifiable)
			Else
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1), ZENLELIXMaterial.YoungsModulus(1) / 0.334554, modulusOfElasticity, modifiable)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD2), ZENLELIXMaterial.YoungsModulus(2) / 0.334554, modulusOfElasticity, modifiable2)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD3), ZENLELIXMaterial.YoungsModulus(3) / 0.334554, modulusOfElasticity, modifiable2)
			End If

			Dim userModifiablePoisson As Double = 0.001
			Dim modifiablePoisson As Boolean = False
			If userModifiable = 0 Then
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140412, BuiltInParameter)), ZENLELIXMaterial.PoissonModulus(1), userModifiablePoisson, modifiablePoisson)
			Else
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1), ZENLELIXMaterial.PoissonModulus(1), userModifiablePoisson, modifiablePoisson)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD2), ZENLELIXMaterial.PoissonModulus(2), userModifiablePoisson, modifiable2)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD3), ZENLELIXMaterial.PoissonModulus(3), userModifiablePoisson, modifiable2)
			End If

			Dim userModifiableShear As Double = 210152.2204724409
			Dim modifiableShear As Boolean = False
			If userModifiable = 0 Then
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140413, BuiltInParameter)), ZENLELIXMaterial.ShearModulus(1) / 0.334554, userModifiableShear, modifiableShear)
			Else
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1), ZENLELIXMaterial.ShearModulus(1) / 0.334554, userModifiableShear, modifiableShear)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD2), ZENLELIXMaterial.ShearModulus(2) / 0.334554, userModifiableShear, modifiable2)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD3), ZENLELIXMaterial.ShearModulus(3) / 0.334554, userModifiableShear, modifiable2)
			End If

			' The written value is ThermalExpCoeff times 9/5, and the third argument is capped at
			' 1. For example, a coefficient of 1e-5 writes 1.8e-5 and passes 1.8e-9.
			Dim userModifiableThermalExpansion As Double = Math.Min(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 50000, 1)
			Dim modifiableThermalExpCoeff1 As Boolean = False
			If userModifiable = 0 Then
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140415, BuiltInParameter)), ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5, userModifiableThermalExpansion, modifiableThermalExpCoeff1)
			Else
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1), ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5, userModifiableThermalExpansion, modifiableThermalExpCoeff1)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF2), ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5, userModifiableThermalExpansion, modifiable2)
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF3), ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5, userModifiableThermalExpansion, modifiable2)
			End If

			Dim userModifiableUnitWeight As Double = 14.593904199475062
			Dim modifiableUnitWeight As Boolean = False
			' Unit weight is divided by 0.010764, unlike the 0.334554 divisor used for the moduli
			' and strengths.
			RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT), ZENLELIXMaterial.UnitWeight / 0.010764, userModifiableUnitWeight, modifiableUnitWeight)

			' Concrete fields reuse userModifiableShear and userModifiablePoisson as third
			' arguments. Steel fields reuse userModifiableShear for both the yield and tensile
			' calls.
			If (thisAssetPropertyType = StructuralAssetClass.Concrete) Then
				Dim modifiableConcreteComp As Boolean = False
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION), ZENLELIXMaterial.ConcreteCompression / 0.334554, userModifiableShear, modifiableConcreteComp)
				Dim modifiableConcreteLtWt As Boolean = False
				' ConcreteLightWeight is converted with CInt before being written as an integer
				' parameter.
				RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT), CInt(ZENLELIXMaterial.ConcreteLightWeight), modifiableConcreteLtWt)
				Dim modifiableConcreteShear As Boolean = False
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION), ZENLELIXMaterial.ConcreteShearStrengthReduction, userModifiablePoisson, modifiableConcreteShear)
			ElseIf (thisAssetPropertyType = StructuralAssetClass.Metal) Then
				Dim modifiableSteelYield As Boolean = False
				RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS), ZENLELIXMaterial.SteelMinimumYieldStress / 0.334554, userModifiableShear, modifiableSteelYield)
				Dim modifiableSteelTensile As Boolean = False : RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH), ZENLELIXMaterial.SteelMinimumTensileStrength / 0.334554, userModifiableShear, modifiableSteelTensile)
			End If

			Return True
		Catch error_local As Exception
			Return False
		End Try
	End Function
End Module
