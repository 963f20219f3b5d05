// Stand-in for the Revit 2016 API, written from the add-in's calls: the creation objects
// (Application.Create and Document.Create), which make new elements in the document.
using System;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Revit.Creation
{
    public class Application : APIObject
    {
        internal Application() { }
        public CategorySet NewCategorySet() => new CategorySet();
        public CurveArray NewCurveArray() => new CurveArray();
        public InstanceBinding NewInstanceBinding(CategorySet categorySet) => new InstanceBinding(categorySet ?? new CategorySet());
    }

    public class ItemFactoryBase : APIObject { }

    public class Document : ItemFactoryBase
    {
        private readonly DB.Document m_doc;
        internal Document(DB.Document document) { m_doc = document; }

        /// <summary>
        /// A column standing at the point on the level (LocationPoint): FAMILY_BASE_LEVEL_PARAM is
        /// the level, its offset the point's height above it; the top is the next level up (offset
        /// 0), or the base level plus 10 ft when there is none. The symbol must be active.
        /// </summary>
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, Level level, StructuralType structuralType)
        {
            CheckSymbol(symbol);
            var fi = new FamilyInstance(symbol, new LocationPoint(location, 0), structuralType);
            if (level != null)
            {
                fi.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM).Set(level.Id);
                fi.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM).Set(location.Z - level.Elevation);
                Level top = m_doc.Elements.OfType<Level>().Where(l => l.Elevation > level.Elevation + 1.0e-6)
                                 .OrderBy(l => l.Elevation).FirstOrDefault();
                fi.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).Set((top ?? level).Id);
                fi.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM).Set(top == null ? location.Z - level.Elevation + 10 : 0.0);
            }
            return fi;
        }

        /// <summary>A beam or brace along the curve (LocationCurve), referenced to the level.</summary>
        public FamilyInstance NewFamilyInstance(Curve curve, FamilySymbol symbol, Level level, StructuralType structuralType)
        {
            CheckSymbol(symbol);
            if (curve == null || !curve.IsBound) throw new ArgumentException("The curve must be bound.");
            var fi = new FamilyInstance(symbol, new LocationCurve(curve), structuralType);
            if (level != null) fi.Parameter(BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM).Set(level.Id);
            return fi;
        }

        /// <summary>A floor of the type on the level, bounded by the profile.</summary>
        public Floor NewFloor(CurveArray profile, FloorType floorType, Level level, bool structural, XYZ normal)
        {
            CheckProfile(profile);
            return new Floor(m_doc, profile, floorType, level, structural);
        }

        /// <summary>A floor of the document's first floor type; ROOF_SLOPE holds the slope.</summary>
        public Floor NewSlab(CurveArray profile, Level level, Line slopedArrow, double slope, bool isStructural)
        {
            CheckProfile(profile);
            var floor = new Floor(m_doc, profile, m_doc.Elements.OfType<FloorType>().FirstOrDefault(), level, isStructural);
            if (slopedArrow != null) floor.Parameter(BuiltInParameter.ROOF_SLOPE).Set(slope);
            return floor;
        }

        /// <summary>A rectangular opening in the wall between two opposite corners.</summary>
        public Opening NewOpening(Wall wall, XYZ pntStart, XYZ pntEnd)
        {
            if (wall == null) throw new ArgumentNullException(nameof(wall));
            return new Opening(wall, pntStart, pntEnd);
        }

        /// <summary>An opening cut in the host (a floor) by the profile.</summary>
        public Opening NewOpening(Element hostElement, CurveArray profile, bool bPerpendicularFace)
        {
            if (hostElement == null) throw new ArgumentNullException(nameof(hostElement));
            CheckProfile(profile);
            return new Opening(hostElement, profile);
        }

        private static void CheckSymbol(FamilySymbol symbol)
        {
            if (symbol == null) throw new ArgumentNullException(nameof(symbol));
            if (!symbol.IsActive) throw new InvalidOperationException("The symbol is not active.");
        }

        private static void CheckProfile(CurveArray profile)
        {
            if (profile == null || profile.IsEmpty) throw new ArgumentException("The profile is empty.");
        }
    }
}
