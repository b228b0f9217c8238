// Stands in for the host's API (Autodesk.Revit.DB.Structure): analytical models worked out from the placed
// elements, loads, load cases and combinations, and trusses.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB.Structure
{
    /// <summary>
    /// AnalyticalModel rebuilds its curves on every query from the owner's location, its level
    /// parameters and the two offsets set through SetOffset. A located instance gives a line or
    /// arc, a column a vertical line, a wall its profile or a closed four-curve outline, and a
    /// floor its profile. Load classes read their force and moment vectors from their own
    /// parameters. Area loads and load combinations keep the lists handed to their constructors,
    /// and a truss answers member queries from its id list.
    /// </summary>
    public enum StructuralType { NonStructural, Beam, Brace, Column, Footing }
    public enum AnalyticalElementSelector { StartOrBase, EndOrTop }
    public enum AnalyticalCurveType { ActiveCurves, RigidLink, RigidLinkHead, RigidLinkTail, NonLinearCurves, OffsetCurves }

    // The analytical model of a structural instance, wall or floor, worked out from its placement.
    public partial class AnalyticalModel : Element
    {
        private readonly Element owner;
        private XYZ startOffset = new XYZ(), endOffset = new XYZ();

        internal AnalyticalModel(Element owner) { this.owner = owner; }

        private double LevelElevation(BuiltInParameter p, ElementId fallback)
        {
            ElementId id = owner[p].AsElementId();
            var level = owner.Document.GetElement(id == ElementId.InvalidElementId ? fallback : id) as Level;
            return level == null ? double.NaN : level.Elevation;
        }

        private static Curve Reverse(Curve c)
        {
            if (c is Arc) return Arc.Create(c.GetEndPoint(1), c.GetEndPoint(0), c.Tessellate()[c.Tessellate().Count / 2]);
            return Line.CreateBound(c.GetEndPoint(1), c.GetEndPoint(0));
        }

        /// <summary>
        /// Revit applies the element's analytical projection settings when it works out an
        /// analytical model, so a beam's line can sit off its location curve; this stub ignores
        /// those settings and uses the location and level elevations as they stand, moved only by
        /// the SetOffset values.
        /// </summary>
        private List<Curve> Curves()
        {
            var curves = new List<Curve>();
            var fi = owner as FamilyInstance;
            var lc = owner.Location as LocationCurve;
            if (fi != null && lc != null)
            {
                Curve c = lc.Curve;
                XYZ p0 = c.GetEndPoint(0) + startOffset, p1 = c.GetEndPoint(1) + endOffset;
                if (c is Arc)
                {
                    IList<XYZ> t = c.Tessellate();
                    curves.Add(Arc.Create(p0, p1, t[t.Count / 2] + 0.5 * (startOffset + endOffset)));
                }
                else curves.Add(Line.CreateBound(p0, p1));
            }
            else if (fi != null && fi.StructuralType == StructuralType.Column)
            {
                XYZ p = ((LocationPoint)fi.Location).Point;
                double zb = LevelElevation(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, fi.LevelId) + fi[BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM].AsDouble();
                double zt = LevelElevation(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, ElementId.InvalidElementId) + fi[BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM].AsDouble();
                if (zt > zb) curves.Add(Line.CreateBound(new XYZ(p.X, p.Y, zb) + startOffset, new XYZ(p.X, p.Y, zt) + endOffset));
            }
            else if (owner is Wall)
            {
                var w = (Wall)owner;
                if (w.Profile != null) return w.Profile.ToList();
                double zb = LevelElevation(BuiltInParameter.WALL_BASE_CONSTRAINT, w.LevelId) + w[BuiltInParameter.WALL_BASE_OFFSET].AsDouble();
                double zt = LevelElevation(BuiltInParameter.WALL_HEIGHT_TYPE, ElementId.InvalidElementId) + w[BuiltInParameter.WALL_TOP_OFFSET].AsDouble();
                if (double.IsNaN(zt)) zt = zb + w[BuiltInParameter.WALL_USER_HEIGHT_PARAM].AsDouble();
                if (!(zt > zb)) return curves;
                Curve b = ((LocationCurve)w.Location).Curve.Map(q => new XYZ(q.X, q.Y, zb));
                Curve top = b.Map(q => new XYZ(q.X, q.Y, zt));
                curves.Add(b);
                curves.Add(Line.CreateBound(b.GetEndPoint(1), top.GetEndPoint(1)));
                curves.Add(Reverse(top));
                curves.Add(Line.CreateBound(top.GetEndPoint(0), b.GetEndPoint(0)));
            }
            else if (owner is Floor)
                curves.AddRange(((Floor)owner).Profile.Cast<Curve>());
            return curves;
        }

        public Curve GetCurve()
        {
            List<Curve> c = Curves();
            if (c.Count != 1) throw new InvalidOperationException("The analytical model is not a single curve.");
            return c[0];
        }

        // Only the active curves exist here: no rigid links or offset copies are made.
        public IList<Curve> GetCurves(AnalyticalCurveType curveType)
        {
            return curveType == AnalyticalCurveType.ActiveCurves ? Curves() : new List<Curve>();
        }

        public XYZ GetPoint()
        {
            var lp = owner.Location as LocationPoint;
            if (lp == null || Curves().Count > 0) throw new InvalidOperationException("The analytical model is not a point.");
            return lp.Point + startOffset;
        }

        public bool IsSingleCurve() { return Curves().Count == 1; }

        public void SetOffset(AnalyticalElementSelector selector, XYZ offset)
        {
            if (selector == AnalyticalElementSelector.StartOrBase) startOffset = offset; else endOffset = offset;
        }
    }

    public partial class LoadBase : Element
    {
        public string LoadCaseName
        {
            get
            {
                Element c = Document.GetElement(this[BuiltInParameter.LOAD_CASE_ID].AsElementId());
                return c == null ? "" : c.Name;
            }
        }

        internal XYZ Vector(BuiltInParameter x, BuiltInParameter y, BuiltInParameter z)
        {
            return new XYZ(this[x].AsDouble(), this[y].AsDouble(), this[z].AsDouble());
        }

        internal void SetVector(XYZ v, BuiltInParameter x, BuiltInParameter y, BuiltInParameter z)
        {
            this[x].Set(v.X);
            this[y].Set(v.Y);
            this[z].Set(v.Z);
        }
    }

    // A point load keeps its force and moment in its parameters, under the numbers the add-in writes them by.
    public partial class PointLoad : LoadBase
    {
        internal const BuiltInParameter Fx = (BuiltInParameter)(-1010002), Fy = (BuiltInParameter)(-1010003), Fz = (BuiltInParameter)(-1010004),
                                        Mx = (BuiltInParameter)(-1010005), My = (BuiltInParameter)(-1010006), Mz = (BuiltInParameter)(-1010007);

        internal PointLoad(XYZ point) { Location = new LocationPoint(point); }

        public XYZ Force { get { return Vector(Fx, Fy, Fz); } }
        public XYZ Moment { get { return Vector(Mx, My, Mz); } }
        public XYZ Point { get { return ((LocationPoint)Location).Point; } }
    }

    // A line load keeps its forces and moments in its parameters.
    public partial class LineLoad : LoadBase
    {
        internal LineLoad(XYZ start, XYZ end) { Location = new LocationCurve(Line.CreateBound(start, end)); }

        public XYZ StartPoint { get { return ((LocationCurve)Location).Curve.GetEndPoint(0); } }
        public XYZ EndPoint { get { return ((LocationCurve)Location).Curve.GetEndPoint(1); } }
        public XYZ Force1 { get { return Vector(BuiltInParameter.LOAD_LINEAR_FORCE_FX1, BuiltInParameter.LOAD_LINEAR_FORCE_FY1, BuiltInParameter.LOAD_LINEAR_FORCE_FZ1); } }
        public XYZ Force2 { get { return Vector(BuiltInParameter.LOAD_LINEAR_FORCE_FX2, BuiltInParameter.LOAD_LINEAR_FORCE_FY2, BuiltInParameter.LOAD_LINEAR_FORCE_FZ2); } }
        public XYZ Moment1 { get { return Vector(BuiltInParameter.LOAD_LINEAR_MOMENT_MX1, BuiltInParameter.LOAD_LINEAR_MOMENT_MY1, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ1); } }
        public XYZ Moment2 { get { return Vector(BuiltInParameter.LOAD_LINEAR_MOMENT_MX2, BuiltInParameter.LOAD_LINEAR_MOMENT_MY2, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ2); } }
    }

    // An area load: its boundary loops, reference points, and forces kept in its parameters.
    // Curve(loop, i), NumCurves(loop) and RefPoint(i) read as indexed properties from Visual Basic.
    public partial class AreaLoad : LoadBase
    {
        private readonly List<List<Curve>> loops;
        private readonly List<XYZ> refPoints;

        internal AreaLoad(List<List<Curve>> loops, List<XYZ> refPoints)
        {
            this.loops = loops;
            this.refPoints = refPoints;
        }

        public XYZ Force1 { get { return Vector(BuiltInParameter.LOAD_AREA_FORCE_FX1, BuiltInParameter.LOAD_AREA_FORCE_FY1, BuiltInParameter.LOAD_AREA_FORCE_FZ1); } }
        public XYZ Force2 { get { return Vector(BuiltInParameter.LOAD_AREA_FORCE_FX2, BuiltInParameter.LOAD_AREA_FORCE_FY2, BuiltInParameter.LOAD_AREA_FORCE_FZ2); } }
        public XYZ Force3 { get { return Vector(BuiltInParameter.LOAD_AREA_FORCE_FX3, BuiltInParameter.LOAD_AREA_FORCE_FY3, BuiltInParameter.LOAD_AREA_FORCE_FZ3); } }
        public int NumLoops { get { return loops.Count; } }
        public int NumRefPoints { get { return refPoints.Count; } }
        public IList<int> NumCurves { get { return loops.Select(l => l.Count).ToList(); } }
        public CurveTable Curve { get { return new CurveTable(loops); } }
        public IList<XYZ> RefPoint { get { return refPoints.AsReadOnly(); } }

        // Splits curves into closed loops: a loop ends where a curve comes back to the loop's start.
        internal static List<List<Curve>> Loops(IEnumerable<Curve> curves)
        {
            var result = new List<List<Curve>>();
            List<Curve> loop = null;
            foreach (Curve c in curves)
            {
                if (loop == null) result.Add(loop = new List<Curve>());
                loop.Add(c);
                if (c.GetEndPoint(1).Subtract(loop[0].GetEndPoint(0)).IsZeroLength()) loop = null;
            }
            return result;
        }
    }

    // The curves of an area load by loop and index.
    public partial class CurveTable
    {
        private readonly List<List<Curve>> loops;
        internal CurveTable(List<List<Curve>> loops) { this.loops = loops; }
        public Curve this[int loop, int index] { get { return loops[loop][index]; } }
    }

    public partial class PointLoadType : ElementType { }
    public partial class LoadCase : Element { }
    public partial class LoadNature : Element { }
    public partial class LoadUsage : Element { }

    // CombinationCaseName(i) and Factor(i) read as indexed properties from Visual Basic.
    public partial class LoadCombination : Element
    {
        private readonly List<Element> components;
        private readonly List<double> factors;

        internal LoadCombination(List<Element> components, List<double> factors)
        {
            this.components = components;
            this.factors = factors;
        }

        public int NumberOfComponents { get { return components.Count; } }
        public IList<string> CombinationCaseName { get { return components.Select(c => c.Name).ToList(); } }
        public IList<double> Factor { get { return factors.AsReadOnly(); } }
    }

    public partial class LoadCaseArray : APIObject
    {
        internal readonly List<LoadCase> Items = new List<LoadCase>();
        public void Append(LoadCase item) { Items.Add(item); }
        public void Clear() { Items.Clear(); }
    }

    public partial class LoadCombinationArray : APIObject
    {
        internal readonly List<LoadCombination> Items = new List<LoadCombination>();
    }

    public partial class LoadUsageArray : APIObject
    {
        internal readonly List<LoadUsage> Items = new List<LoadUsage>();
        public void Append(LoadUsage item) { Items.Add(item); }
        public void Clear() { Items.Clear(); }
    }

    // A truss the host's side has put in the document, with the ids of its members.
    public partial class Truss : Element
    {
        private readonly List<ElementId> members = new List<ElementId>();

        public ICollection<ElementId> Members { get { return members; } }

        public TrussMemberInfo GetTrussMemberInfo(ElementId elemId)
        {
            return members.Contains(elemId) ? new TrussMemberInfo(Id) : null;
        }
    }

    public partial class TrussMemberInfo
    {
        internal TrussMemberInfo(ElementId host) { hostTrussId = host; }
        public ElementId hostTrussId { get; private set; }
    }
}
