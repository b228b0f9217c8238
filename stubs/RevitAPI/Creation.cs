// Stands in for the host's API (Autodesk.Revit.Creation): creation calls add elements to the document that
// keep what they were given.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Revit.Creation
{
    public partial class Application
    {
        public CategorySet NewCategorySet() { return new CategorySet(); }
        public CurveArray NewCurveArray() { return new CurveArray(); }
        public InstanceBinding NewInstanceBinding(CategorySet categorySet) { return new InstanceBinding(categorySet); }
    }

    public partial class ItemFactoryBase
    {
        internal readonly DB.Document Doc;
        internal ItemFactoryBase(DB.Document document) { Doc = document; }

        private Category CategoryOf(FamilySymbol symbol, StructuralType type)
        {
            if (symbol.Family.FamilyCategory != null) return symbol.Family.FamilyCategory;
            var bic = type == StructuralType.Column ? BuiltInCategory.OST_StructuralColumns
                    : type == StructuralType.Footing ? BuiltInCategory.OST_StructuralFoundation
                    : BuiltInCategory.OST_StructuralFraming;
            return Doc.Settings.Categories[bic];
        }

        private FamilyInstance Place(Location location, FamilySymbol symbol, Level level, StructuralType type)
        {
            var fi = new FamilyInstance(symbol, type, location) { Category = CategoryOf(symbol, type) };
            if (level != null)
            {
                fi.LevelId = level.Id;
                fi[type == StructuralType.Column || type == StructuralType.Footing ? BuiltInParameter.FAMILY_BASE_LEVEL_PARAM : BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM].Set(level.Id);
            }
            return Doc.Add(fi);
        }

        public FamilyInstance NewFamilyInstance(Curve curve, FamilySymbol symbol, Level level, StructuralType structuralType)
        {
            return Place(new LocationCurve(curve), symbol, level, structuralType);
        }

        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, Level level, StructuralType structuralType)
        {
            return Place(new LocationPoint(location), symbol, level, structuralType);
        }

        public Opening NewOpening(Element famInstElement, CurveArray profile, bool iUsePerpendicular)
        {
            return Doc.Add(new Opening(famInstElement, profile, null));
        }

        public Opening NewOpening(Wall wall, XYZ pntStart, XYZ pntEnd)
        {
            return Doc.Add(new Opening(wall, null, new List<XYZ> { pntStart, pntEnd }) { Category = Doc.Settings.Categories[BuiltInCategory.OST_SWallRectOpening] });
        }
    }

    public partial class Document : ItemFactoryBase
    {
        internal Document(DB.Document document) : base(document) { }

        // Area load over the curves (closed loops in order); each reference point is an end of one of the curves.
        public AreaLoad NewAreaLoad(CurveArray loops, int[] refPntIdxs, int[] refPntEnds, XYZ forceVector1, XYZ forceVector2, XYZ forceVector3, bool isProjected, object symbol)
        {
            List<Curve> curves = loops.Cast<Curve>().ToList();
            var refs = refPntIdxs.Select((c, i) => curves[c].GetEndPoint(refPntEnds[i])).ToList();
            var load = Doc.Add(new AreaLoad(AreaLoad.Loops(curves), refs));
            load.SetVector(forceVector1, BuiltInParameter.LOAD_AREA_FORCE_FX1, BuiltInParameter.LOAD_AREA_FORCE_FY1, BuiltInParameter.LOAD_AREA_FORCE_FZ1);
            load.SetVector(forceVector2, BuiltInParameter.LOAD_AREA_FORCE_FX2, BuiltInParameter.LOAD_AREA_FORCE_FY2, BuiltInParameter.LOAD_AREA_FORCE_FZ2);
            load.SetVector(forceVector3, BuiltInParameter.LOAD_AREA_FORCE_FX3, BuiltInParameter.LOAD_AREA_FORCE_FY3, BuiltInParameter.LOAD_AREA_FORCE_FZ3);
            return load;
        }

        // A uniform area load over the polygon through the points; its one reference point is the first.
        public AreaLoad NewAreaLoad(IList<XYZ> pointsList, XYZ forceVector, bool isProjected, object symbol)
        {
            var curves = new CurveArray();
            for (int i = 0; i < pointsList.Count; i++) curves.Append(Line.CreateBound(pointsList[i], pointsList[(i + 1) % pointsList.Count]));
            return NewAreaLoad(curves, new[] { 0 }, new[] { 0 }, forceVector, forceVector, forceVector, isProjected, symbol);
        }

        public Floor NewFloor(CurveArray profile, FloorType floorType, Level level, bool structural, XYZ normal)
        {
            return Doc.Add(new Floor(profile, floorType, level) { Category = Doc.Settings.Categories[BuiltInCategory.OST_Floors] });
        }

        public Grid NewGrid(Line line) { return Doc.Add(new Grid(line)); }

        public Level NewLevel(double elevation) { return Doc.Add(new Level { Elevation = elevation }); }

        public LineLoad NewLineLoad(XYZ startPoint, XYZ forceVector1, XYZ momentVector1, XYZ endPoint, XYZ forceVector2, XYZ momentVector2,
                                    bool uniformLoad, bool projected, bool isReaction, object symbol, object plane)
        {
            var load = Doc.Add(new LineLoad(startPoint, endPoint));
            load.SetVector(forceVector1, BuiltInParameter.LOAD_LINEAR_FORCE_FX1, BuiltInParameter.LOAD_LINEAR_FORCE_FY1, BuiltInParameter.LOAD_LINEAR_FORCE_FZ1);
            load.SetVector(forceVector2, BuiltInParameter.LOAD_LINEAR_FORCE_FX2, BuiltInParameter.LOAD_LINEAR_FORCE_FY2, BuiltInParameter.LOAD_LINEAR_FORCE_FZ2);
            load.SetVector(momentVector1, BuiltInParameter.LOAD_LINEAR_MOMENT_MX1, BuiltInParameter.LOAD_LINEAR_MOMENT_MY1, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ1);
            load.SetVector(momentVector2, BuiltInParameter.LOAD_LINEAR_MOMENT_MX2, BuiltInParameter.LOAD_LINEAR_MOMENT_MY2, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ2);
            return load;
        }

        public LoadCase NewLoadCase(string name, LoadNature nature, Category category)
        {
            var c = Doc.Add(new LoadCase { Name = name, Category = category });
            c[BuiltInParameter.LOAD_CASE_CATEGORY].Set(category.Id);
            return c;
        }

        // Components are the cases, then the combinations, each with the factor at its place.
        public LoadCombination NewLoadCombination(string name, int typeInd, int stateInd, double[] factors,
                                                  LoadCaseArray cases, LoadCombinationArray combinations, LoadUsageArray usages)
        {
            var components = cases.Items.Cast<Element>().Concat(combinations.Items).ToList();
            return Doc.Add(new LoadCombination(components, factors.Take(components.Count).ToList()) { Name = name });
        }

        public LoadNature NewLoadNature(string name) { return Doc.Add(new LoadNature { Name = name }); }

        public LoadUsage NewLoadUsage(string name) { return Doc.Add(new LoadUsage { Name = name }); }

        public PointLoad NewPointLoad(XYZ point, XYZ force, XYZ moment, bool isHosted, PointLoadType symbol, object plane)
        {
            var load = Doc.Add(new PointLoad(point));
            load.SetVector(force, PointLoad.Fx, PointLoad.Fy, PointLoad.Fz);
            load.SetVector(moment, PointLoad.Mx, PointLoad.My, PointLoad.Mz);
            return load;
        }

        // A slab of the document's first floor type, sloped along the slope arrow when one is given.
        public Floor NewSlab(CurveArray profile, Level level, Line slopedArrow, double slope, bool isStructural)
        {
            var floor = NewFloor(profile, Doc.Elements.OfType<FloorType>().FirstOrDefault(), level, isStructural, XYZ.BasisZ);
            if (slopedArrow != null) floor[BuiltInParameter.ROOF_SLOPE].Set(slope);
            return floor;
        }
    }
}
