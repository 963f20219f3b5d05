// Stand-in for the Revit 2016 API, written from the add-in's calls: points and vectors, lines,
// three-point arcs, curve arrays and loops, and element locations (which move and rotate).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>An immutable point or vector in feet.</summary>
    public class XYZ
    {
        private const double Tolerance = 1.0e-9;

        public XYZ() { }
        public XYZ(double x, double y, double z) { X = x; Y = y; Z = z; }

        public double X { get; }
        public double Y { get; }
        public double Z { get; }

        internal static XYZ Zero { get; } = new XYZ();
        public static XYZ BasisZ { get; } = new XYZ(0, 0, 1);

        /// <summary>0 is X, 1 is Y, 2 is Z.</summary>
        public double this[int index]
        {
            get
            {
                switch (index)
                {
                    case 0: return X;
                    case 1: return Y;
                    case 2: return Z;
                    default: throw new ArgumentOutOfRangeException(nameof(index));
                }
            }
        }

        public XYZ Add(XYZ source) => new XYZ(X + source.X, Y + source.Y, Z + source.Z);
        internal XYZ Subtract(XYZ source) => new XYZ(X - source.X, Y - source.Y, Z - source.Z);
        public XYZ Multiply(double value) => new XYZ(X * value, Y * value, Z * value);
        internal XYZ Divide(double value) => new XYZ(X / value, Y / value, Z / value);
        public XYZ Negate() => new XYZ(-X, -Y, -Z);
        public double DotProduct(XYZ source) => X * source.X + Y * source.Y + Z * source.Z;
        public XYZ CrossProduct(XYZ source) =>
            new XYZ(Y * source.Z - Z * source.Y, Z * source.X - X * source.Z, X * source.Y - Y * source.X);
        public double GetLength() => Math.Sqrt(X * X + Y * Y + Z * Z);
        internal double DistanceTo(XYZ source) => Subtract(source).GetLength();
        public bool IsZeroLength() => GetLength() < Tolerance;

        /// <summary>The unit vector in this direction; a zero vector stays zero.</summary>
        public XYZ Normalize()
        {
            double len = GetLength();
            return len < Tolerance ? new XYZ() : Divide(len);
        }

        public bool IsAlmostEqualTo(XYZ source) => IsAlmostEqualTo(source, Tolerance);
        public bool IsAlmostEqualTo(XYZ source, double tolerance) =>
            Math.Abs(X - source.X) <= tolerance && Math.Abs(Y - source.Y) <= tolerance && Math.Abs(Z - source.Z) <= tolerance;

        public static XYZ operator +(XYZ a, XYZ b) => a.Add(b);
        public static XYZ operator -(XYZ a, XYZ b) => a.Subtract(b);
        public static XYZ operator -(XYZ a) => a.Negate();
        public static XYZ operator *(double d, XYZ a) => a.Multiply(d);
        public static XYZ operator *(XYZ a, double d) => a.Multiply(d);
        public static XYZ operator /(XYZ a, double d) => a.Divide(d);

        public override string ToString() => "(" + X.ToString("0.000000000") + ", " + Y.ToString("0.000000000") + ", " + Z.ToString("0.000000000") + ")";

        /// <summary>p turned by angle (radians, right-handed) about the axis through origin along direction.</summary>
        internal static XYZ Rotate(XYZ p, XYZ origin, XYZ direction, double angle)
        {
            XYZ d = direction.Normalize();
            XYZ v = p - origin;
            double c = Math.Cos(angle), s = Math.Sin(angle);
            return origin + v * c + d.CrossProduct(v) * s + d * (d.DotProduct(v) * (1 - c));
        }
    }

    public class GeometryObject : APIObject { }

    public abstract class Curve : GeometryObject
    {
        public abstract bool IsBound { get; }
        internal abstract double Length { get; }

        /// <summary>0 is the start, 1 the end.</summary>
        public abstract XYZ GetEndPoint(int index);

        /// <summary>Points along the curve from start to end, the end points included.</summary>
        public abstract IList<XYZ> Tessellate();

        /// <summary>The same curve with every point mapped (used for rigid moves only).</summary>
        internal abstract Curve Map(Func<XYZ, XYZ> map);

        protected static void CheckIndex(int index)
        {
            if (index != 0 && index != 1) throw new ArgumentOutOfRangeException(nameof(index));
        }
    }

    public class Line : Curve
    {
        private readonly XYZ m_start, m_end;
        private readonly bool m_bound;

        private Line(XYZ start, XYZ end, bool bound) { m_start = start; m_end = end; m_bound = bound; }

        /// <summary>The line from start to end; they must be distinct.</summary>
        public static Line CreateBound(XYZ endpoint1, XYZ endpoint2)
        {
            if (endpoint1.IsAlmostEqualTo(endpoint2)) throw new ArgumentException("The points are too close to make a line.");
            return new Line(endpoint1, endpoint2, true);
        }

        /// <summary>The endless line through origin along direction.</summary>
        public static Line CreateUnbound(XYZ origin, XYZ direction)
        {
            if (direction.IsZeroLength()) throw new ArgumentException("The direction is zero.");
            return new Line(origin, origin + direction.Normalize(), false);
        }

        public override bool IsBound => m_bound;
        internal XYZ Origin => m_start;
        internal XYZ Direction => (m_end - m_start).Normalize();
        internal override double Length => m_bound ? m_start.DistanceTo(m_end) : double.PositiveInfinity;

        public override XYZ GetEndPoint(int index)
        {
            CheckIndex(index);
            if (!m_bound) throw new InvalidOperationException("An unbound line has no end points.");
            return index == 0 ? m_start : m_end;
        }

        public override IList<XYZ> Tessellate() => new List<XYZ> { GetEndPoint(0), GetEndPoint(1) };

        internal override Curve Map(Func<XYZ, XYZ> map)
        {
            XYZ a = map(m_start), b = map(m_end);
            return new Line(a, m_bound ? b : a + (b - a).Normalize(), m_bound);
        }
    }

    /// <summary>
    /// A circular arc through three points: from the first end point through the point on the arc
    /// to the second end point. Center and Radius are the circle through the three; Normal is the
    /// axis about which the arc runs counter-clockwise from start to end; XDirection points from
    /// the center to the start, so the arc spans the angles 0 to EndParameter in the plane of
    /// XDirection and Normal × XDirection.
    /// </summary>
    public class Arc : Curve
    {
        private readonly XYZ m_start, m_end;
        private readonly double m_sweep;

        private Arc(XYZ center, double radius, XYZ normal, XYZ xDirection, XYZ start, XYZ end, double sweep)
        {
            Center = center; Radius = radius; Normal = normal; XDirection = xDirection;
            m_start = start; m_end = end; m_sweep = sweep;
        }

        public static Arc Create(XYZ end0, XYZ end1, XYZ pointOnArc)
        {
            XYZ a = end0, b = pointOnArc, c = end1;
            XYZ ab = b - a, ac = c - a;
            XYZ n = ab.CrossProduct(ac);
            double n2 = n.DotProduct(n);
            if (n2 < 1.0e-18 || a.IsAlmostEqualTo(c)) throw new ArgumentException("The points do not make an arc.");
            // circumcenter of the triangle a, b, c
            XYZ center = a + (n.CrossProduct(ab) * ac.DotProduct(ac) + ac.CrossProduct(n) * ab.DotProduct(ab)) / (2 * n2);
            double radius = center.DistanceTo(a);
            // a -> b -> c turns counter-clockwise about the normal
            XYZ normal = (b - a).CrossProduct(c - b).Normalize();
            XYZ xDir = (a - center).Normalize();
            XYZ yDir = normal.CrossProduct(xDir);
            XYZ vc = c - center;
            double sweep = Math.Atan2(vc.DotProduct(yDir), vc.DotProduct(xDir));
            if (sweep <= 0) sweep += 2 * Math.PI;
            return new Arc(center, radius, normal, xDir, a, c, sweep);
        }

        public XYZ Center { get; }
        public double Radius { get; }
        public XYZ Normal { get; }
        public XYZ XDirection { get; }
        internal XYZ YDirection => Normal.CrossProduct(XDirection);
        public override bool IsBound => true;
        internal override double Length => Radius * m_sweep;

        public override XYZ GetEndPoint(int index)
        {
            CheckIndex(index);
            return index == 0 ? m_start : m_end;
        }

        private XYZ PointAt(double angle) => Center + XDirection * (Radius * Math.Cos(angle)) + YDirection * (Radius * Math.Sin(angle));

        /// <summary>Chords of at most 7.5 degrees.</summary>
        public override IList<XYZ> Tessellate()
        {
            int n = Math.Max(2, (int)Math.Ceiling(m_sweep / (Math.PI / 24)));
            var pts = new List<XYZ> { m_start };
            for (int i = 1; i < n; i++) pts.Add(PointAt(m_sweep * i / n));
            pts.Add(m_end);
            return pts;
        }

        internal override Curve Map(Func<XYZ, XYZ> map) => Create(map(m_start), map(m_end), map(PointAt(m_sweep / 2)));
    }

    public class CurveArray : APISet
    {
        public void Append(Curve curve) => Items.Add(curve);
        internal Curve this[int index] => (Curve)Items[index];
    }

    /// <summary>Curves joined end to end. Append adds to the end (an instance method, not LINQ's).</summary>
    public class CurveLoop : IEnumerable<Curve>
    {
        private readonly List<Curve> m_curves = new List<Curve>();

        public void Append(Curve curve)
        {
            if (curve == null) throw new ArgumentNullException(nameof(curve));
            if (m_curves.Count > 0 && !m_curves[m_curves.Count - 1].GetEndPoint(1).IsAlmostEqualTo(curve.GetEndPoint(0), 1.0e-6))
                throw new ArgumentException("The curve does not start where the loop ends.");
            m_curves.Add(curve);
        }

        internal int NumberOfCurves() => m_curves.Count;

        internal bool IsOpen() =>
            m_curves.Count == 0 || !m_curves[m_curves.Count - 1].GetEndPoint(1).IsAlmostEqualTo(m_curves[0].GetEndPoint(0), 1.0e-6);

        public IEnumerator<Curve> GetEnumerator() => m_curves.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Location : APIObject
    {
        /// <summary>Moves the element by the vector.</summary>
        public virtual bool Move(XYZ translation) => false;

        /// <summary>Turns the element by angle (radians) about the axis line.</summary>
        public virtual bool Rotate(Line axis, double angle) => false;
    }

    public class LocationCurve : Location
    {
        internal LocationCurve(Curve curve) { Curve = curve; }

        public Curve Curve { get; set; }

        public override bool Move(XYZ translation)
        {
            Curve = Curve.Map(p => p + translation);
            return true;
        }

        public override bool Rotate(Line axis, double angle)
        {
            Curve = Curve.Map(p => XYZ.Rotate(p, axis.Origin, axis.Direction, angle));
            return true;
        }
    }

    /// <summary>A point and a rotation (radians) about the vertical.</summary>
    public class LocationPoint : Location
    {
        internal LocationPoint(XYZ point, double rotation) { Point = point; Rotation = rotation; }

        public XYZ Point { get; set; }
        public double Rotation { get; private set; }

        public override bool Move(XYZ translation)
        {
            Point = Point + translation;
            return true;
        }

        /// <summary>The point turns about the axis; the rotation changes only about a vertical axis.</summary>
        public override bool Rotate(Line axis, double angle)
        {
            XYZ d = axis.Direction;
            Point = XYZ.Rotate(Point, axis.Origin, d, angle);
            if (Math.Abs(Math.Abs(d.Z) - 1) < 1.0e-9)
            {
                double r = Rotation + angle * Math.Sign(d.Z);
                r %= 2 * Math.PI;
                Rotation = r < 0 ? r + 2 * Math.PI : r;
            }
            return true;
        }
    }
}
