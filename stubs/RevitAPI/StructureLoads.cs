// Stand-in for the Revit 2016 API, written from the add-in's calls: structural loads (point, line
// and area loads), load natures, load cases, load usages and load combinations, each an element
// of the document made by its static Create method.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB.Structure
{
    /// <summary>
    /// A load belongs to a load case: the document's first load case when it is made (none when the
    /// document has no load case), then whichever is set.
    /// </summary>
    public class LoadBase : Element
    {
        private ElementId m_loadCaseId;

        protected LoadBase(Document document) : base(document)
        {
            m_loadCaseId = document.Elements.OfType<LoadCase>().FirstOrDefault()?.Id ?? ElementId.InvalidElementId;
        }

        /// <summary>Must be the id of a load case of the document.</summary>
        public ElementId LoadCaseId
        {
            get => m_loadCaseId;
            set
            {
                if (!(Document.GetElement(value) is LoadCase)) throw new ArgumentException("The id is not a load case.");
                m_loadCaseId = value;
            }
        }

        /// <summary>The name of the load's load case, or "" when it has none.</summary>
        public string LoadCaseName => (Document.GetElement(m_loadCaseId) as LoadCase)?.Name ?? "";

        /// <summary>The stand-in has no load types or work planes: only null is taken.</summary>
        protected static void CheckNone(object loadType, object plane)
        {
            if (loadType != null) throw new ArgumentException("There are no load types here.", "symbol");
            if (plane != null) throw new ArgumentException("There are no work planes here.", "plane");
        }
    }

    /// <summary>
    /// A load at a point (its LocationPoint). The force and moment are held in the
    /// FAMILY_POINT_FORCE_1..3 and FAMILY_POINT_MOMENT_1..3 parameters (X, Y, Z).
    /// </summary>
    public class PointLoad : LoadBase
    {
        private static readonly BuiltInParameter[] s_force =
            { BuiltInParameter.FAMILY_POINT_FORCE_1_PARAM, BuiltInParameter.FAMILY_POINT_FORCE_2_PARAM, BuiltInParameter.FAMILY_POINT_FORCE_3_PARAM };
        private static readonly BuiltInParameter[] s_moment =
            { BuiltInParameter.FAMILY_POINT_MOMENT_1_PARAM, BuiltInParameter.FAMILY_POINT_MOMENT_2_PARAM, BuiltInParameter.FAMILY_POINT_MOMENT_3_PARAM };

        private PointLoad(Document document, XYZ point) : base(document)
        {
            Location = new LocationPoint(point, 0);
        }

        public static PointLoad Create(Document document, XYZ point, XYZ forceVector, XYZ momentVector, ElementType symbol, Element plane)
        {
            if (point == null || forceVector == null || momentVector == null) throw new ArgumentNullException(point == null ? "point" : forceVector == null ? "forceVector" : "momentVector");
            CheckNone(symbol, plane);
            var load = new PointLoad(document, point);
            load.SetVector(s_force, forceVector);
            load.SetVector(s_moment, momentVector);
            return load;
        }

        public XYZ Point => ((LocationPoint)Location).Point;
        public XYZ ForceVector => GetVector(s_force);
        public XYZ MomentVector => GetVector(s_moment);

        private XYZ GetVector(BuiltInParameter[] bips) =>
            new XYZ(Parameter(bips[0]).AsDouble(), Parameter(bips[1]).AsDouble(), Parameter(bips[2]).AsDouble());

        private void SetVector(BuiltInParameter[] bips, XYZ v)
        {
            Parameter(bips[0]).Set(v.X);
            Parameter(bips[1]).Set(v.Y);
            Parameter(bips[2]).Set(v.Z);
        }
    }

    /// <summary>
    /// A load along a line (its LocationCurve), with a force and moment at each end (1 at the start,
    /// 2 at the end); Create makes it uniform.
    /// </summary>
    public class LineLoad : LoadBase
    {
        private LineLoad(Document document, XYZ start, XYZ end) : base(document)
        {
            Location = new LocationCurve(Line.CreateBound(start, end));
        }

        public static LineLoad Create(Document document, XYZ startPoint, XYZ endPoint, XYZ forceVector, XYZ momentVector, ElementType symbol, Element plane)
        {
            if (forceVector == null || momentVector == null) throw new ArgumentNullException(forceVector == null ? "forceVector" : "momentVector");
            CheckNone(symbol, plane);
            return new LineLoad(document, startPoint, endPoint)
            {
                ForceVector1 = forceVector, ForceVector2 = forceVector, MomentVector1 = momentVector, MomentVector2 = momentVector,
            };
        }

        public XYZ StartPoint => ((LocationCurve)Location).Curve.GetEndPoint(0);
        public XYZ EndPoint => ((LocationCurve)Location).Curve.GetEndPoint(1);
        public XYZ ForceVector1 { get; set; }
        public XYZ ForceVector2 { get; set; }
        public XYZ MomentVector1 { get; set; }
        public XYZ MomentVector2 { get; set; }
    }

    /// <summary>
    /// A load over an area bounded by closed curve loops. It has one reference point, so it is
    /// uniform: ForceVector2 and ForceVector3 read ForceVector1 and cannot be set.
    /// </summary>
    public class AreaLoad : LoadBase
    {
        private readonly List<List<Curve>> m_loops;
        private XYZ m_force;

        private AreaLoad(Document document, IEnumerable<CurveLoop> loops, XYZ force) : base(document)
        {
            m_loops = loops.Select(l => l.ToList()).ToList();
            m_force = force;
        }

        public static AreaLoad Create(Document document, IList<CurveLoop> loops, XYZ forceVector, ElementType symbol)
        {
            if (loops == null || forceVector == null) throw new ArgumentNullException(loops == null ? "loops" : "forceVector");
            CheckNone(symbol, null);
            if (loops.Count == 0 || loops.Any(l => l == null || l.NumberOfCurves() < 2 || l.IsOpen()))
                throw new ArgumentException("The loops must be closed.", nameof(loops));
            return new AreaLoad(document, loops, forceVector);
        }

        public int NumRefPoints => 1;

        public XYZ ForceVector1 { get => m_force; set => m_force = value ?? throw new ArgumentNullException(nameof(value)); }
        public XYZ ForceVector2 { get => m_force; set => throw new InvalidOperationException("The load has only one reference point."); }
        public XYZ ForceVector3 { get => m_force; set => throw new InvalidOperationException("The load has only one reference point."); }

        /// <summary>New loops with the load's curves.</summary>
        public IList<CurveLoop> GetLoops()
        {
            var loops = new List<CurveLoop>();
            foreach (var curves in m_loops)
            {
                var loop = new CurveLoop();
                foreach (var c in curves) loop.Append(c);
                loops.Add(loop);
            }
            return loops;
        }
    }

    /// <summary>Natures, usages, cases and combinations each need a name no other of their kind has.</summary>
    internal static class LoadNames
    {
        internal static void CheckFree<T>(Document document, string name) where T : Element
        {
            if (string.IsNullOrEmpty(name)) throw new ArgumentException("The name is empty.", nameof(name));
            if (document.Elements.OfType<T>().Any(e => e.Name == name))
                throw new ArgumentException("The name '" + name + "' is already in use.", nameof(name));
        }
    }

    public class LoadNature : Element
    {
        private LoadNature(Document document, string name) : base(document) { Name = name; }

        public static LoadNature Create(Document document, string name)
        {
            LoadNames.CheckFree<LoadNature>(document, name);
            return new LoadNature(document, name);
        }
    }

    public class LoadUsage : Element
    {
        private LoadUsage(Document document, string name) : base(document) { Name = name; }

        public static LoadUsage Create(Document document, string name)
        {
            LoadNames.CheckFree<LoadUsage>(document, name);
            return new LoadUsage(document, name);
        }
    }

    /// <summary>
    /// A load case of a nature. Its nature category gives its category, which LOAD_CASE_CATEGORY
    /// also holds (the category's id).
    /// </summary>
    public class LoadCase : Element
    {
        private LoadCase(Document document, string name, ElementId natureId, BuiltInCategory category) : base(document)
        {
            Name = name;
            NatureId = natureId;
            Category = document.Settings.Categories[category];
            Parameter(BuiltInParameter.LOAD_CASE_CATEGORY).Set(Category.Id);
        }

        public static LoadCase Create(Document document, string name, ElementId natureId, LoadNatureCategory natureCategory)
        {
            LoadNames.CheckFree<LoadCase>(document, name);
            if (!(document.GetElement(natureId) is LoadNature)) throw new ArgumentException("The id is not a load nature.", nameof(natureId));
            return new LoadCase(document, name, natureId, CategoryOf(natureCategory));
        }

        public ElementId NatureId { get; }

        private static BuiltInCategory CategoryOf(LoadNatureCategory natureCategory)
        {
            switch (natureCategory)
            {
                case LoadNatureCategory.Dead: return BuiltInCategory.OST_LoadCasesDead;
                case LoadNatureCategory.Live: return BuiltInCategory.OST_LoadCasesLive;
                case LoadNatureCategory.Wind: return BuiltInCategory.OST_LoadCasesWind;
                case LoadNatureCategory.Snow: return BuiltInCategory.OST_LoadCasesSnow;
                case LoadNatureCategory.RoofLive: return BuiltInCategory.OST_LoadCasesRoofLive;
                case LoadNatureCategory.Seismic: return BuiltInCategory.OST_LoadCasesSeismic;
                case LoadNatureCategory.Temperature: return BuiltInCategory.OST_LoadCasesTemperature;
                case LoadNatureCategory.Accidental: return BuiltInCategory.OST_LoadCasesAccidental;
                default: throw new ArgumentOutOfRangeException(nameof(natureCategory));
            }
        }
    }

    /// <summary>A load case or combination of a combination, with its factor.</summary>
    public class LoadComponent
    {
        public LoadComponent(ElementId loadCaseOrCombinationId, double factor)
        {
            LoadCaseOrCombinationId = loadCaseOrCombinationId ?? throw new ArgumentNullException(nameof(loadCaseOrCombinationId));
            Factor = factor;
        }

        public ElementId LoadCaseOrCombinationId { get; }
        public double Factor { get; }
    }

    /// <summary>Factored load cases (or other combinations), and the usages the combination is for.</summary>
    public class LoadCombination : Element
    {
        private List<LoadComponent> m_components = new List<LoadComponent>();
        private List<ElementId> m_usageIds = new List<ElementId>();

        private LoadCombination(Document document, string name) : base(document) { Name = name; }

        public static LoadCombination Create(Document document, string name)
        {
            LoadNames.CheckFree<LoadCombination>(document, name);
            return new LoadCombination(document, name);
        }

        /// <summary>Replaces the components; each must name a load case or another combination.</summary>
        public void SetComponents(IList<LoadComponent> components)
        {
            if (components == null) throw new ArgumentNullException(nameof(components));
            foreach (var c in components)
            {
                var e = Document.GetElement(c.LoadCaseOrCombinationId);
                if (!(e is LoadCase || (e is LoadCombination && e != this)))
                    throw new ArgumentException("Component " + c.LoadCaseOrCombinationId + " is not a load case or another combination.", nameof(components));
            }
            m_components = components.ToList();
        }

        public IList<LoadComponent> GetComponents() => m_components.ToList();

        /// <summary>Replaces the usages; each id must be a load usage.</summary>
        public void SetUsageIds(IList<ElementId> usageIds)
        {
            if (usageIds == null) throw new ArgumentNullException(nameof(usageIds));
            if (usageIds.Any(id => !(Document.GetElement(id) is LoadUsage)))
                throw new ArgumentException("An id is not a load usage.", nameof(usageIds));
            m_usageIds = usageIds.ToList();
        }
    }
}
