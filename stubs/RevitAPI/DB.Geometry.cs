// Stands in for the host's API (Autodesk.Revit.DB geometry): points, lines, arcs and locations with real vector maths.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Revit.DB
{
    public partial class APIObject { }

    public partial class XYZ
    {
        private readonly double x, y, z;

        public XYZ() { }
        public XYZ(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }

        public static XYZ BasisZ { get { return new XYZ(0, 0, 1); } }

        public double X { get { return x; } }
        public double Y { get { return y; } }
        public double Z { get { return z; } }

        public double this[int index]
        {
            get
            {
                switch (index)
                {
                    case 0: return x;
                    case 1: return y;
                    case 2: return z;
                    default: throw new ArgumentOutOfRangeException("index");
                }
            }
        }

        public XYZ Add(XYZ source) { return new XYZ(x + source.x, y + source.y, z + source.z); }
        internal XYZ Subtract(XYZ source) { return new XYZ(x - source.x, y - source.y, z - source.z); }
        public XYZ Multiply(double value) { return new XYZ(x * value, y * value, z * value); }
        public XYZ Negate() { return new XYZ(-x, -y, -z); }
        public double DotProduct(XYZ source) { return x * source.x + y * source.y + z * source.z; }
        public XYZ CrossProduct(XYZ source)
        {
            return new XYZ(y * source.z - z * source.y, z * source.x - x * source.z, x * source.y - y * source.x);
        }
        public double GetLength() { return Math.Sqrt(DotProduct(this)); }
        public bool IsZeroLength() { return GetLength() < 1e-9; }
        public XYZ Normalize()
        {
            double l = GetLength();
            return l < 1e-9 ? new XYZ() : Multiply(1.0 / l);
        }

        public static XYZ operator +(XYZ a, XYZ b) { return a.Add(b); }
        public static XYZ operator -(XYZ a, XYZ b) { return a.Subtract(b); }
        public static XYZ operator -(XYZ a) { return a.Negate(); }
        public static XYZ operator *(double d, XYZ a) { return a.Multiply(d); }

        // Turns the point about an axis through origin along direction (right-hand rule).
        internal XYZ RotateAbout(XYZ origin, XYZ direction, double angle)
        {
            XYZ k = direction.Normalize(), v = this - origin;
            double c = Math.Cos(angle), s = Math.Sin(angle);
            XYZ r = v.Multiply(c) + k.CrossProduct(v).Multiply(s) + k.Multiply(k.DotProduct(v) * (1 - c));
            return origin + r;
        }

        public override string ToString() { return "(" + x + ", " + y + ", " + z + ")"; }
    }

    public partial class GeometryObject : APIObject { }

    public abstract partial class Curve : GeometryObject
    {
        public abstract XYZ GetEndPoint(int index);
        public abstract IList<XYZ> Tessellate();
        // The same kind of curve through the mapped points (used to move and turn placed curves).
        internal abstract Curve Map(Func<XYZ, XYZ> f);
    }

    public partial class Line : Curve
    {
        private XYZ origin, direction;
        private bool bound;

        public static Line CreateBound(XYZ endpoint1, XYZ endpoint2)
        {
            // This stub rejects only a near-zero length (below 1e-9). Revit rejects any line
            // shorter than the application's short-curve tolerance.
            if (endpoint1.Subtract(endpoint2).IsZeroLength()) throw new ArgumentException("Curve length is too small.");
            return new Line { origin = endpoint1, direction = endpoint2 - endpoint1, bound = true };
        }

        public static Line CreateUnbound(XYZ origin, XYZ direction)
        {
            return new Line { origin = origin, direction = direction.Normalize(), bound = false };
        }

        internal XYZ Origin { get { return origin; } }
        internal XYZ Direction { get { return direction.Normalize(); } }

        public override XYZ GetEndPoint(int index)
        {
            if (!bound) throw new InvalidOperationException("An unbound line has no end points.");
            if (index == 0) return origin;
            if (index == 1) return origin + direction;
            throw new ArgumentOutOfRangeException("index");
        }

        public override IList<XYZ> Tessellate() { return new List<XYZ> { GetEndPoint(0), GetEndPoint(1) }; }

        internal override Curve Map(Func<XYZ, XYZ> f)
        {
            if (bound) return CreateBound(f(GetEndPoint(0)), f(GetEndPoint(1)));
            return CreateUnbound(f(origin), f(origin + direction) - f(origin));
        }
    }

    public partial class Arc : Curve
    {
        private XYZ center, normal, xAxis, yAxis, end0, end1;
        private double radius, sweep;

        // The arc from end0 to end1 through pointOnArc.
        public static Arc Create(XYZ end0, XYZ end1, XYZ pointOnArc)
        {
            XYZ a = end0 - pointOnArc, b = end1 - pointOnArc, n = a.CrossProduct(b);
            double nn = n.DotProduct(n);
            if (nn < 1e-18) throw new ArgumentException("The points lie on one line.");
            XYZ c = pointOnArc + (b.Multiply(a.DotProduct(a)) - a.Multiply(b.DotProduct(b))).CrossProduct(n).Multiply(1.0 / (2 * nn));
            var arc = new Arc { center = c, radius = (end0 - c).GetLength(), end0 = end0, end1 = end1 };
            arc.normal = (pointOnArc - end0).CrossProduct(end1 - end0).Normalize();
            arc.xAxis = (end0 - c).Normalize();
            arc.yAxis = arc.normal.CrossProduct(arc.xAxis);
            XYZ e = end1 - c;
            double ang = Math.Atan2(e.DotProduct(arc.yAxis), e.DotProduct(arc.xAxis));
            arc.sweep = ang <= 0 ? ang + 2 * Math.PI : ang;
            return arc;
        }

        public XYZ Center { get { return center; } }
        public XYZ Normal { get { return normal; } }
        public double Radius { get { return radius; } }

        private XYZ PointAt(double angle)
        {
            return center + xAxis.Multiply(radius * Math.Cos(angle)) + yAxis.Multiply(radius * Math.Sin(angle));
        }

        public override XYZ GetEndPoint(int index)
        {
            if (index == 0) return end0;
            if (index == 1) return end1;
            throw new ArgumentOutOfRangeException("index");
        }

        // Points along the arc, at most 5 degrees apart, ends included.
        public override IList<XYZ> Tessellate()
        {
            int n = Math.Max(2, (int)Math.Ceiling(sweep / (Math.PI / 36)));
            var pts = new List<XYZ>();
            for (int i = 0; i <= n; i++) pts.Add(i == 0 ? end0 : i == n ? end1 : PointAt(sweep * i / n));
            return pts;
        }

        internal override Curve Map(Func<XYZ, XYZ> f)
        {
            return Create(f(end0), f(end1), f(PointAt(sweep / 2)));
        }
    }

    public partial class CurveArray : APIObject, IEnumerable
    {
        private readonly List<Curve> items = new List<Curve>();

        public CurveArray() { }
        public int Size { get { return items.Count; } }
        public Curve this[int index] { get { return items[index]; } }
        public void Append(Curve item) { items.Add(item); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public partial class Location : APIObject
    {
        public virtual bool Move(XYZ translation) { return false; }
        public virtual bool Rotate(Line axis, double angle) { return false; }
    }

    public partial class LocationPoint : Location
    {
        internal LocationPoint(XYZ point) { Point = point; }
        public XYZ Point { get; set; }
        public double Rotation { get; internal set; }

        public override bool Move(XYZ translation) { Point = Point + translation; return true; }

        public override bool Rotate(Line axis, double angle)
        {
            Point = Point.RotateAbout(axis.Origin, axis.Direction, angle);
            Rotation += angle * axis.Direction.Z;
            return true;
        }
    }

    public partial class LocationCurve : Location
    {
        internal LocationCurve(Curve curve) { Curve = curve; }
        public Curve Curve { get; set; }

        public override bool Move(XYZ translation) { Curve = Curve.Map(p => p + translation); return true; }

        public override bool Rotate(Line axis, double angle)
        {
            Curve = Curve.Map(p => p.RotateAbout(axis.Origin, axis.Direction, angle));
            return true;
        }
    }
}
