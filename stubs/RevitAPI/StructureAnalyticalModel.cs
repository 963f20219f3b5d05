// Stand-in for the Revit 2016 API, written from the add-in's calls: the structural analytical
// model of columns, beams, braces, footings, walls and floors, computed from the element's
// location each time it is read, and the enumerations of the Structure namespace.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Revit.DB.Structure
{
    /// <summary>How a family instance takes part in the structure.</summary>
    public enum StructuralType { NonStructural = 0, Beam = 1, Brace = 2, Column = 3, Footing = 4 }

    /// <summary>Values are the stand-in's own, except AllRigidLinks = 6, which the add-in reaches by number.</summary>
    public enum AnalyticalCurveType { RawCurves = 0, ActiveCurves = 1, RigidLinkHead = 2, RigidLinkTail = 3, AllRigidLinks = 6 }

    public enum AnalyticalElementSelector { StartOrBase, EndOrTop }

    public enum LoadNatureCategory { Dead, Live, Wind, Snow, RoofLive, Seismic, Temperature, Accidental }

    /// <summary>
    /// The analytical model of one structural element (an element of its own in the document, so
    /// it has parameters of its own, such as the end releases).
    /// - A beam or brace, and a slanted column: its location curve.
    /// - A vertical column: the vertical line under its location point from the base level plus
    ///   base offset up to the top level plus top offset.
    /// - A footing: its location point, with no curves.
    /// - A structural wall: the closed outline of its face on the location line, from its base
    ///   (base level plus offset) to its top (top level plus offset, or base plus unconnected height).
    /// - A structural floor: its boundary curves.
    /// RawCurves are these curves. ActiveCurves are the same with the end offsets of a member added
    /// (SetOffset); each end with an offset also has a rigid link from the physical end to the
    /// analytical one (RigidLinkHead at the start, RigidLinkTail at the end).
    /// </summary>
    public class AnalyticalModel : Element
    {
        private XYZ m_startOffset = XYZ.Zero;
        private XYZ m_endOffset = XYZ.Zero;

        internal AnalyticalModel(Element element) : base(element.Document)
        {
            Element = element;
        }

        internal Element Element { get; }

        /// <summary>True for the elements that have an analytical model.</summary>
        internal static bool Represents(Element element)
        {
            switch (element)
            {
                case FamilyInstance fi: return fi.StructuralType != StructuralType.NonStructural;
                case Wall w: return w.Structural;
                case Floor f: return f.Structural;
                default: return false;
            }
        }

        private bool IsPointModel =>
            Element is FamilyInstance fi && fi.StructuralType == StructuralType.Footing;

        private bool IsMember => Element is FamilyInstance && !IsPointModel;

        public IList<Curve> GetCurves(AnalyticalCurveType curveType)
        {
            switch (curveType)
            {
                case AnalyticalCurveType.RawCurves: return PhysicalCurves();
                case AnalyticalCurveType.ActiveCurves: return ActiveCurves();
                case AnalyticalCurveType.RigidLinkHead: return RigidLinks(true, false);
                case AnalyticalCurveType.RigidLinkTail: return RigidLinks(false, true);
                case AnalyticalCurveType.AllRigidLinks: return RigidLinks(true, true);
                default: throw new ArgumentOutOfRangeException(nameof(curveType));
            }
        }

        /// <summary>True when the active analytical model is one curve.</summary>
        public bool IsSingleCurve() => ActiveCurves().Count == 1;

        /// <summary>The one active curve; throws when the model is not a single curve.</summary>
        public Curve GetCurve()
        {
            var curves = ActiveCurves();
            if (curves.Count != 1) throw new InvalidOperationException("The analytical model is not a single curve.");
            return curves[0];
        }

        /// <summary>The point of a point model (a footing); throws for any other model.</summary>
        public XYZ GetPoint()
        {
            if (IsPointModel && Element.Location is LocationPoint lp) return lp.Point;
            throw new InvalidOperationException("The analytical model is not a point.");
        }

        /// <summary>Moves the analytical start or end of a member away from its physical end by offset.</summary>
        public void SetOffset(AnalyticalElementSelector selector, XYZ offset)
        {
            if (offset == null) throw new ArgumentNullException(nameof(offset));
            if (!IsMember) throw new InvalidOperationException("Only a member's analytical model has end offsets.");
            if (selector == AnalyticalElementSelector.StartOrBase) m_startOffset = offset;
            else if (selector == AnalyticalElementSelector.EndOrTop) m_endOffset = offset;
            else throw new ArgumentOutOfRangeException(nameof(selector));
        }

        private IList<Curve> ActiveCurves()
        {
            var curves = PhysicalCurves();
            if (!IsMember || curves.Count != 1 || (m_startOffset.IsZeroLength() && m_endOffset.IsZeroLength())) return curves;
            Curve c = curves[0];
            XYZ start = c.GetEndPoint(0) + m_startOffset, end = c.GetEndPoint(1) + m_endOffset;
            if (c is Arc) return new List<Curve> { Arc.Create(start, end, MidPoint(c) + (m_startOffset + m_endOffset) / 2) };
            return new List<Curve> { Line.CreateBound(start, end) };
        }

        private IList<Curve> RigidLinks(bool head, bool tail)
        {
            var links = new List<Curve>();
            var curves = PhysicalCurves();
            if (!IsMember || curves.Count != 1) return links;
            if (head && !m_startOffset.IsZeroLength())
                links.Add(Line.CreateBound(curves[0].GetEndPoint(0), curves[0].GetEndPoint(0) + m_startOffset));
            if (tail && !m_endOffset.IsZeroLength())
                links.Add(Line.CreateBound(curves[0].GetEndPoint(1) + m_endOffset, curves[0].GetEndPoint(1)));
            return links;
        }

        /// <summary>The element's own analytical curves, without offsets.</summary>
        private IList<Curve> PhysicalCurves()
        {
            var curves = new List<Curve>();
            switch (Element)
            {
                case FamilyInstance fi when fi.StructuralType == StructuralType.Footing:
                    break;
                case FamilyInstance fi when fi.Location is LocationCurve lc:
                    curves.Add(lc.Curve);
                    break;
                case FamilyInstance fi when fi.Location is LocationPoint lp:
                    double bottom = LevelHeight(fi, BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, lp.Point.Z);
                    double top = LevelHeight(fi, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, bottom);
                    XYZ p0 = new XYZ(lp.Point.X, lp.Point.Y, bottom), p1 = new XYZ(lp.Point.X, lp.Point.Y, top);
                    if (!p0.IsAlmostEqualTo(p1)) curves.Add(Line.CreateBound(p0, p1));
                    break;
                case Wall w when w.Location is LocationCurve lc:
                    curves.AddRange(WallOutline(w, lc.Curve));
                    break;
                case Floor f:
                    curves.AddRange(f.Profile.Cast<Curve>());
                    break;
            }
            return curves;
        }

        /// <summary>The level's elevation plus the offset, or fallback when the level parameter holds no level.</summary>
        private static double LevelHeight(Element e, BuiltInParameter levelParam, BuiltInParameter offsetParam, double fallback)
        {
            var level = e.Document.GetElement(e.Parameter(levelParam).AsElementId()) as Level;
            return level == null ? fallback : level.Elevation + e.Parameter(offsetParam).AsDouble();
        }

        /// <summary>Bottom along the location line, up the end, back along the top, down the start.</summary>
        private static IEnumerable<Curve> WallOutline(Wall w, Curve line)
        {
            double baseZ = LevelHeight(w, BuiltInParameter.WALL_BASE_CONSTRAINT, BuiltInParameter.WALL_BASE_OFFSET, line.GetEndPoint(0).Z);
            var topLevel = w.Document.GetElement(w.Parameter(BuiltInParameter.WALL_HEIGHT_TYPE).AsElementId()) as Level;
            double topZ = topLevel != null
                ? topLevel.Elevation + w.Parameter(BuiltInParameter.WALL_TOP_OFFSET).AsDouble()
                : baseZ + w.Parameter(BuiltInParameter.WALL_USER_HEIGHT_PARAM).AsDouble();
            if (topZ <= baseZ) yield break;
            double dz = baseZ - line.GetEndPoint(0).Z;
            Curve bottom = line.Map(p => new XYZ(p.X, p.Y, p.Z + dz));
            Curve top = line.Map(p => new XYZ(p.X, p.Y, p.Z + dz + topZ - baseZ));
            XYZ b0 = bottom.GetEndPoint(0), b1 = bottom.GetEndPoint(1), t0 = top.GetEndPoint(0), t1 = top.GetEndPoint(1);
            yield return bottom;
            yield return Line.CreateBound(b1, t1);
            yield return top is Arc ? (Curve)Arc.Create(t1, t0, MidPoint(top)) : Line.CreateBound(t1, t0);
            yield return Line.CreateBound(t0, b0);
        }

        /// <summary>A point inside the curve (for an arc, one of its tessellation points).</summary>
        private static XYZ MidPoint(Curve c)
        {
            var pts = c.Tessellate();
            return pts.Count > 2 ? pts[pts.Count / 2] : (c.GetEndPoint(0) + c.GetEndPoint(1)) / 2;
        }
    }
}

namespace Autodesk.Revit.DB
{
    public partial class Element
    {
        private AnalyticalModel m_analyticalModel;

        /// <summary>
        /// The element's analytical model: for a structural family instance (column, beam, brace,
        /// footing) and a structural wall or floor; null for any other element. The same model is
        /// given each time, so its parameters and offsets persist.
        /// </summary>
        public AnalyticalModel GetAnalyticalModel()
        {
            if (!AnalyticalModel.Represents(this)) return null;
            return m_analyticalModel ?? (m_analyticalModel = new AnalyticalModel(this));
        }
    }
}
