// Stand-in for the Revit 2016 API, written from the add-in's calls: trusses (which know their
// member instances) and rebar (which has centerline curves). The add-in only reads them; the
// stand-in makes them through internal constructors.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB.Structure
{
    /// <summary>A truss and the ids of the framing instances that are its members.</summary>
    public class Truss : Element
    {
        private readonly List<ElementId> m_members;

        internal Truss(Document document, IEnumerable<ElementId> memberIds) : base(document)
        {
            m_members = memberIds.ToList();
        }

        /// <summary>For a member of this truss, hostTrussId is the truss; for any other element it is Invalid.</summary>
        public TrussMemberInfo GetTrussMemberInfo(ElementId elemId) =>
            new TrussMemberInfo(m_members.Contains(elemId) ? Id : ElementId.InvalidElementId);
    }

    public class TrussMemberInfo
    {
        internal TrussMemberInfo(ElementId hostTrussId) { this.hostTrussId = hostTrussId; }

        public ElementId hostTrussId { get; }
    }

    /// <summary>A bar along its centerline curves (no hooks or bends are modelled).</summary>
    public class Rebar : Element
    {
        private readonly List<Curve> m_centerline;

        internal Rebar(Document document, IEnumerable<Curve> centerline) : base(document)
        {
            m_centerline = centerline.ToList();
            if (m_centerline.Count == 0) throw new ArgumentException("A bar needs at least one curve.");
        }

        /// <summary>The centerline, start to end (the same whatever the options, as there are no hooks or bends).</summary>
        public IList<Curve> GetCenterlineCurves(bool adjustForSelfIntersection, bool suppressHooks, bool suppressBendRadius) =>
            m_centerline.ToList();
    }
}
