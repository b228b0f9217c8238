// Stands in for the host's API (Autodesk.Revit.DB elements): families, types, instances, levels, grids,
// walls, floors, openings, layered structures and materials, each keeping what it was given.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Revit.DB
{
    public partial class ElementType : Element
    {
        // A copy of this type under a new name; names are unique among types of one class (and family).
        public virtual ElementType Duplicate(string name)
        {
            if (Document.Elements.OfType<ElementType>().Any(t => t.GetType() == GetType() && t.Name == name && SameFamily(t)))
                throw new ArgumentException("The name " + name + " is already in use.");
            return CopyAs<ElementType>(name);
        }

        internal virtual bool SameFamily(ElementType other) { return true; }
    }

    public partial class InsertableObject : ElementType { }

    public partial class FamilySymbol : InsertableObject
    {
        public FamilySymbol(Family family) { Family = family; Category = family.FamilyCategory; }
        public Family Family { get; private set; }
        internal override bool SameFamily(ElementType other) { return ((FamilySymbol)other).Family == Family; }
    }

    public partial class Family : Element
    {
        public Category FamilyCategory { get; set; }

        public ISet<ElementId> GetFamilySymbolIds()
        {
            return new HashSet<ElementId>(Document.Elements.OfType<FamilySymbol>().Where(s => s.Family == this).Select(s => s.Id));
        }

        // Whether the family's types carry a structural section: set by the host's side.
        public bool StructuralSection { get; set; }
        public bool HasStructuralSection() { return StructuralSection; }
    }

    public partial class Instance : Element { }

    public partial class FamilyInstance : Instance
    {
        private AnalyticalModel analytical;

        internal FamilyInstance(FamilySymbol symbol, StructuralType structuralType, Location location)
        {
            Symbol = symbol;
            StructuralType = structuralType;
            Location = location;
        }

        public StructuralType StructuralType { get; private set; }
        public FamilySymbol Symbol { get; set; }
        public override string Name { get { return Symbol.Name; } set { } }

        public override AnalyticalModel GetAnalyticalModel()
        {
            if (StructuralType == StructuralType.NonStructural) return null;
            return analytical ?? (analytical = new AnalyticalModel(this));
        }

        public override ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            var ids = base.GetMaterialIds(returnPaintMaterials);
            return ids.Count > 0 ? ids : Symbol.GetMaterialIds(returnPaintMaterials);
        }
    }

    public partial class Level : Element
    {
        public double Elevation { get; set; }
    }

    public partial class Grid : Element
    {
        internal Grid(Curve curve) { Location = new LocationCurve(curve); }
        public Curve Curve { get { return ((LocationCurve)Location).Curve; } }
        public bool IsCurved { get { return Curve is Arc; } }
    }

    public partial class Material : Element
    {
        public Material() { StructuralAssetId = ElementId.InvalidElementId; }

        public ElementId StructuralAssetId { get; private set; }

        public Material Duplicate(string name)
        {
            if (Document.Elements.OfType<Material>().Any(m => m.Name == name)) throw new ArgumentException("The name " + name + " is already in use.");
            return CopyAs<Material>(name);
        }

        public void SetMaterialAspectByPropertySet(MaterialAspect aspect, ElementId propertySet)
        {
            // Only the structural aspect is kept in this stub, and any other aspect is dropped. In
            // Revit, the thermal aspect also sets the material's thermal asset.
            if (aspect == MaterialAspect.Structural) StructuralAssetId = propertySet;
        }
    }

    public partial class StructuralAsset
    {
        public StructuralAsset(string name, StructuralAssetClass structuralAssetClass)
        {
            Name = name;
            StructuralAssetClass = structuralAssetClass;
            YoungModulus = PoissonRatio = ShearModulus = ThermalExpansionCoefficient = new XYZ();
        }

        internal string Name { get; set; }
        public StructuralBehavior Behavior { get; set; }
        public double ConcreteBendingReinforcement { get; set; }
        public double ConcreteCompression { get; set; }
        public double ConcreteShearReinforcement { get; set; }
        public double ConcreteShearStrengthReduction { get; set; }
        public double DampingRatio { get; set; }
        public double Density { get; set; }
        public bool Lightweight { get; set; }
        public double MetalReductionFactor { get; set; }
        public double MetalResistanceCalculationStrength { get; set; }
        public double MinimumTensileStrength { get; set; }
        public double MinimumYieldStress { get; set; }
        public XYZ PoissonRatio { get; set; }
        public XYZ ShearModulus { get; set; }
        public StructuralAssetClass StructuralAssetClass { get; set; }
        public XYZ ThermalExpansionCoefficient { get; set; }
        public XYZ YoungModulus { get; set; }

        public void SetPoissonRatio(double value) { PoissonRatio = new XYZ(value, value, value); }
        public void SetShearModulus(double value) { ShearModulus = new XYZ(value, value, value); }
        public void SetThermalExpansionCoefficient(double value) { ThermalExpansionCoefficient = new XYZ(value, value, value); }
        public void SetYoungModulus(double value) { YoungModulus = new XYZ(value, value, value); }

        internal StructuralAsset Copy() { return (StructuralAsset)MemberwiseClone(); }
    }

    // A property set keeps its asset; the asset's values also show as its PHY_MATERIAL_PARAM_* parameters,
    // and what is set on those parameters comes back in GetStructuralAsset.
    public partial class PropertySetElement : Element
    {
        private StructuralAsset asset;

        private static readonly BuiltInParameter[][] Vectors =
        {
            new[] { BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1, BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD2, BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD3 },
            new[] { BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1, BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD2, BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD3 },
            new[] { BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1, BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD2, BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD3 },
            new[] { BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1, BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF2, BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF3 },
        };

        private static XYZ[] VectorsOf(StructuralAsset a) { return new[] { a.YoungModulus, a.PoissonRatio, a.ShearModulus, a.ThermalExpansionCoefficient }; }

        public static PropertySetElement Create(Document document, StructuralAsset structuralAsset)
        {
            var ps = document.Add(new PropertySetElement { Name = structuralAsset.Name });
            ps.Store(structuralAsset);
            return ps;
        }

        private void Store(StructuralAsset a)
        {
            asset = a.Copy();
            XYZ[] v = VectorsOf(a);
            for (int i = 0; i < Vectors.Length; i++)
                for (int k = 0; k < 3; k++) this[Vectors[i][k]].Set(v[i][k]);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR].Set((int)a.Behavior);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS].Set((int)a.StructuralAssetClass);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT].Set(a.Lightweight ? 1 : 0);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION].Set(a.ConcreteCompression);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION].Set(a.ConcreteShearStrengthReduction);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH].Set(a.MinimumTensileStrength);
            this[BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS].Set(a.MinimumYieldStress);
        }

        public PropertySetElement Duplicate(Document document, string name)
        {
            // The document argument is never read in this stub. Revit creates the duplicate in
            // that document.
            var copy = CopyAs<PropertySetElement>(name);
            copy.asset = GetStructuralAsset();
            copy.asset.Name = name;
            return copy;
        }

        public StructuralAsset GetStructuralAsset()
        {
            StructuralAsset a = asset.Copy();
            Func<int, XYZ> vec = i => new XYZ(this[Vectors[i][0]].AsDouble(), this[Vectors[i][1]].AsDouble(), this[Vectors[i][2]].AsDouble());
            a.YoungModulus = vec(0);
            a.PoissonRatio = vec(1);
            a.ShearModulus = vec(2);
            a.ThermalExpansionCoefficient = vec(3);
            a.Behavior = (StructuralBehavior)this[BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR].AsInteger();
            a.StructuralAssetClass = (StructuralAssetClass)this[BuiltInParameter.PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS].AsInteger();
            a.Lightweight = this[BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT].AsInteger() != 0;
            a.ConcreteCompression = this[BuiltInParameter.PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION].AsDouble();
            a.ConcreteShearStrengthReduction = this[BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION].AsDouble();
            a.MinimumTensileStrength = this[BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH].AsDouble();
            a.MinimumYieldStress = this[BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS].AsDouble();
            return a;
        }
    }

    public partial class HostObject : Element { }

    public partial class HostObjAttributes : ElementType
    {
        private CompoundStructure structure = new CompoundStructure();

        /// <summary>
        /// This stub always returns a structure, which is empty for a type that was never given
        /// one. Revit returns null for a type that has no compound structure.
        /// </summary>
        public CompoundStructure GetCompoundStructure() { return structure.Copy(); }
        public void SetCompoundStructure(CompoundStructure structure) { this.structure = structure.Copy(); }

        public override ElementType Duplicate(string name)
        {
            var copy = (HostObjAttributes)base.Duplicate(name);
            copy.structure = structure.Copy();
            return copy;
        }

        public override ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            return structure.GetLayers().Select(l => l.MaterialId).Where(id => id != ElementId.InvalidElementId).Distinct().ToList();
        }
    }

    public partial class WallType : HostObjAttributes { }
    public partial class FloorType : HostObjAttributes { }

    public partial class Wall : HostObject
    {
        private AnalyticalModel analytical;

        public static Wall Create(Document document, Curve curve, ElementId levelId, bool structural)
        {
            // The structural argument is ignored in this stub, so the wall is not marked as
            // structural. Revit's Wall.Create makes the wall structural when that argument is
            // true.
            var wall = document.Add(new Wall { Location = new LocationCurve(curve), LevelId = levelId, WallType = DefaultType(document), Category = document.Settings.Categories[BuiltInCategory.OST_Walls] });
            wall[BuiltInParameter.WALL_BASE_CONSTRAINT].Set(levelId);
            return wall;
        }

        // A wall on a closed profile: its base line is the lowest edge of the profile.
        public static Wall Create(Document document, IList<Curve> profile, bool structural)
        {
            Curve baseCurve = profile.OrderBy(c => c.GetEndPoint(0).Z + c.GetEndPoint(1).Z).First();
            var wall = Create(document, baseCurve, ElementId.InvalidElementId, structural);
            wall.Profile = profile.ToList();
            return wall;
        }

        private static WallType DefaultType(Document document) { return document.Elements.OfType<WallType>().FirstOrDefault(); }

        internal List<Curve> Profile { get; private set; }
        public WallType WallType { get; set; }
        public double Width { get { return WallType == null ? 0 : WallType.GetCompoundStructure().GetLayers().Sum(l => l.Width); } }

        public override AnalyticalModel GetAnalyticalModel() { return analytical ?? (analytical = new AnalyticalModel(this)); }

        public override ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            return WallType == null ? new List<ElementId>() : WallType.GetMaterialIds(returnPaintMaterials);
        }
    }

    public partial class CeilingAndFloor : HostObject { }

    public partial class Floor : CeilingAndFloor
    {
        private AnalyticalModel analytical;

        internal Floor(CurveArray profile, FloorType floorType, Level level)
        {
            Profile = profile;
            FloorType = floorType;
            LevelId = level == null ? ElementId.InvalidElementId : level.Id;
        }

        internal CurveArray Profile { get; private set; }
        public FloorType FloorType { get; set; }

        public override AnalyticalModel GetAnalyticalModel() { return analytical ?? (analytical = new AnalyticalModel(this)); }

        public override ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            return FloorType == null ? new List<ElementId>() : FloorType.GetMaterialIds(returnPaintMaterials);
        }
    }

    public partial class Opening : Element
    {
        internal Opening(Element host, CurveArray boundaryCurves, IList<XYZ> boundaryRect)
        {
            Host = host;
            BoundaryCurves = boundaryCurves;
            BoundaryRect = boundaryRect;
            if (host != null) LevelId = host.LevelId;
        }

        internal Element Host { get; private set; }
        public CurveArray BoundaryCurves { get; private set; }
        public IList<XYZ> BoundaryRect { get; private set; }
    }

    public partial class CompoundStructureLayer
    {
        public CompoundStructureLayer()
        {
            MaterialId = ElementId.InvalidElementId;
            DeckProfileId = ElementId.InvalidElementId;
            DeckEmbeddingType = StructDeckEmbeddingType.Invalid;
        }

        public CompoundStructureLayer(double width, MaterialFunctionAssignment function, ElementId materialId) : this()
        {
            Width = width;
            Function = function;
            MaterialId = materialId;
        }

        public StructDeckEmbeddingType DeckEmbeddingType { get; set; }
        public ElementId DeckProfileId { get; set; }
        public MaterialFunctionAssignment Function { get; set; }
        public ElementId MaterialId { get; set; }
        public double Width { get; set; }

        internal CompoundStructureLayer Copy() { return (CompoundStructureLayer)MemberwiseClone(); }
    }

    public partial class CompoundStructure
    {
        private List<CompoundStructureLayer> layers = new List<CompoundStructureLayer>();

        internal CompoundStructure() { }

        public static CompoundStructure CreateSimpleCompoundStructure(IList<CompoundStructureLayer> layers)
        {
            var s = new CompoundStructure();
            s.SetLayers(layers);
            return s;
        }

        public IList<CompoundStructureLayer> GetLayers() { return layers.Select(l => l.Copy()).ToList(); }
        public void SetLayers(IList<CompoundStructureLayer> layers) { this.layers = layers.Select(l => l.Copy()).ToList(); }
        internal CompoundStructure Copy() { return CreateSimpleCompoundStructure(layers); }

        // A layer may go at index (0..count) if it has a width, or is a membrane of no width.
        public bool IsLayerValid(int layerIdx, CompoundStructureLayer layer)
        {
            if (layerIdx < 0 || layerIdx > layers.Count || layer == null) return false;
            return layer.Function == MaterialFunctionAssignment.Membrane ? layer.Width == 0 : layer.Width > 0;
        }

        public bool IsValid(Document doc, out IDictionary<int, CompoundStructureError> errMap, out IDictionary<int, int> twoLayerErrorsMap)
        {
            errMap = new Dictionary<int, CompoundStructureError>();
            // This stub never adds anything to twoLayerErrorsMap and checks each layer only on its
            // own. Revit also reports errors that involve two layers.
            twoLayerErrorsMap = new Dictionary<int, int>();
            for (int i = 0; i < layers.Count; i++)
            {
                CompoundStructureLayer l = layers[i];
                if (l.Function == MaterialFunctionAssignment.Membrane && l.Width > 0) errMap[i] = CompoundStructureError.MembraneThick;
                else if (l.Function != MaterialFunctionAssignment.Membrane && l.Width <= 0) errMap[i] = CompoundStructureError.ZeroThickness;
                else if (l.MaterialId != ElementId.InvalidElementId && !(doc.GetElement(l.MaterialId) is Material)) errMap[i] = CompoundStructureError.InvalidMaterialId;
                else if (l.DeckProfileId != ElementId.InvalidElementId && !(doc.GetElement(l.DeckProfileId) is FamilySymbol)) errMap[i] = CompoundStructureError.InvalidProfileId;
            }
            return errMap.Count == 0;
        }
    }
}
