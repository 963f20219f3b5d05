// Stand-in for the Revit 2016 API, written from the add-in's calls: the element classes (families
// and types, instances, walls, floors and their compound structures, levels, grids, openings,
// materials and structural assets).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Revit.DB
{
    public class Family : Element
    {
        internal Family(Document document, string name, Category familyCategory) : base(document)
        {
            Name = name;
            FamilyCategory = familyCategory;
        }

        public Category FamilyCategory { get; }

        internal IEnumerable<FamilySymbol> Symbols =>
            Document.Elements.OfType<FamilySymbol>().Where(s => s.Family == this);

        public ISet<ElementId> GetFamilySymbolIds() => new HashSet<ElementId>(Symbols.Select(s => s.Id));
    }

    /// <summary>A type. Duplicate makes a type of the same class with the new name and the same parameter values.</summary>
    public abstract class ElementType : Element
    {
        protected ElementType(Document document) : base(document) { }

        public abstract string FamilyName { get; }

        /// <summary>Throws ArgumentException when a type of the same kind already has the name.</summary>
        public ElementType Duplicate(string name)
        {
            if (string.IsNullOrEmpty(name)) throw new ArgumentException("The name is empty.");
            if (Document.Elements.OfType<ElementType>().Any(t => IsSameKind(t) && t.Name == name))
                throw new ArgumentException("The name '" + name + "' is already in use.");
            var copy = MakeCopy(name);
            CopyParametersTo(copy);
            return copy;
        }

        protected abstract ElementType MakeCopy(string name);
        protected virtual bool IsSameKind(ElementType other) => other.GetType() == GetType();
    }

    /// <summary>A family type. New types (loaded or duplicated) are inactive until Activate.</summary>
    public class FamilySymbol : ElementType
    {
        internal FamilySymbol(Family family, string name) : base(family.Document)
        {
            Family = family;
            Name = name;
            Category = family.FamilyCategory;
        }

        public Family Family { get; }
        public override string FamilyName => Family.Name;
        public bool IsActive { get; private set; }
        public void Activate() { IsActive = true; }

        protected override ElementType MakeCopy(string name) => new FamilySymbol(Family, name);
        internal override bool DependsOn(ISet<Element> deleted) => deleted.Contains(Family);
        protected override bool IsSameKind(ElementType other) => other is FamilySymbol s && s.Family == Family;
    }

    public class Instance : Element
    {
        protected Instance(Document document) : base(document) { }
    }

    /// <summary>
    /// An instance of a family type: a column stands at a LocationPoint, a beam or brace lies on a
    /// LocationCurve. Its category is its family's.
    /// </summary>
    public class FamilyInstance : Instance
    {
        private FamilySymbol m_symbol;

        internal FamilyInstance(FamilySymbol symbol, Location location, StructuralType structuralType) : base(symbol.Document)
        {
            Symbol = symbol;
            Location = location;
            StructuralType = structuralType;
        }

        /// <summary>Setting another type (of any family) changes the instance's type and category.</summary>
        public FamilySymbol Symbol
        {
            get => m_symbol;
            set
            {
                m_symbol = value ?? throw new ArgumentNullException(nameof(value));
                Category = value.Family.FamilyCategory;
            }
        }

        public StructuralType StructuralType { get; }

        /// <summary>
        /// A column's SLANTED_COLUMN_TYPE_PARAM: 0 vertical (a LocationPoint), 1 or 2 slanted (a
        /// LocationCurve). Making a vertical column slanted gives it the vertical line from its base
        /// to its top (base/top level elevation plus offset); making it vertical again keeps the
        /// curve's start as the point.
        /// </summary>
        internal override void BindParameter(Parameter p, BuiltInParameter bip)
        {
            if (bip != BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM || StructuralType != StructuralType.Column) return;
            p.Bind(() => Location is LocationCurve ? m_slant : 0, v =>
            {
                int kind = (int)v;
                if (kind != 0 && Location is LocationPoint lp)
                {
                    XYZ bottom = new XYZ(lp.Point.X, lp.Point.Y, LevelZ(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM));
                    double top = LevelZ(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM);
                    Location = new LocationCurve(Line.CreateBound(bottom, new XYZ(bottom.X, bottom.Y, top > bottom.Z ? top : bottom.Z + 10)));
                }
                else if (kind == 0 && Location is LocationCurve lc)
                {
                    Location = new LocationPoint(lc.Curve.GetEndPoint(0), 0);
                }
                m_slant = kind;
            });
        }

        private int m_slant;

        private double LevelZ(BuiltInParameter levelParam, BuiltInParameter offsetParam) =>
            ((Document.GetElement(Parameter(levelParam).AsElementId()) as Level)?.Elevation ?? 0) + Parameter(offsetParam).AsDouble();

        internal override bool DependsOn(ISet<Element> deleted) => deleted.Contains(m_symbol);

        /// <summary>An instance is named by its type; setting the name changes nothing.</summary>
        public override string Name { get => m_symbol?.Name ?? ""; set { } }
    }

    public class HostObject : Element
    {
        protected HostObject(Document document) : base(document) { }
    }

    /// <summary>
    /// A wall along a LocationCurve. WALL_BASE_CONSTRAINT holds its base level,
    /// WALL_BASE_OFFSET the offset from it, WALL_HEIGHT_TYPE the top level (Invalid for an
    /// unconnected height, held in WALL_USER_HEIGHT_PARAM) and WALL_TOP_OFFSET the top offset.
    /// </summary>
    public class Wall : HostObject
    {
        private WallType m_type;

        private Wall(Document document, Curve curve, WallType type, ElementId baseLevelId, double baseOffset, double height, bool structural)
            : base(document)
        {
            WallType = type ?? throw new InvalidOperationException("The document has no wall type.");
            Location = new LocationCurve(curve);
            Category = document.Settings.Categories[BuiltInCategory.OST_Walls];
            Parameter(BuiltInParameter.WALL_BASE_CONSTRAINT).Set(baseLevelId);
            Parameter(BuiltInParameter.WALL_BASE_OFFSET).Set(baseOffset);
            Parameter(BuiltInParameter.WALL_HEIGHT_TYPE).Set(ElementId.InvalidElementId);
            Parameter(BuiltInParameter.WALL_USER_HEIGHT_PARAM).Set(height);
            Structural = structural;
        }

        public WallType WallType
        {
            get => m_type;
            set { m_type = value ?? throw new ArgumentNullException(nameof(value)); Name = value.Name; }
        }

        internal bool Structural { get; }

        /// <summary>A wall of the document's first wall type on the curve, standing on the level, 10 ft high.</summary>
        public static Wall Create(Document document, Curve curve, ElementId levelId, bool structural)
        {
            if (!(document.GetElement(levelId) is Level)) throw new ArgumentException("levelId is not a level.");
            return new Wall(document, curve, DefaultType(document), levelId, curve.GetEndPoint(0).Z - ((Level)document.GetElement(levelId)).Elevation, 10.0, structural);
        }

        /// <summary>
        /// A wall from a closed vertical profile: the location line is the profile's lowest edge, the
        /// base level the highest level at or below the profile's bottom (Invalid when none), the
        /// height the profile's height.
        /// </summary>
        public static Wall Create(Document document, IList<Curve> profile, bool structural)
        {
            if (profile == null || profile.Count < 3) throw new ArgumentException("The profile needs at least three curves.");
            var zs = profile.SelectMany(c => c.Tessellate()).Select(p => p.Z).ToList();
            double zMin = zs.Min(), zMax = zs.Max();
            Curve bottom = profile.OrderBy(c => c.GetEndPoint(0).Z + c.GetEndPoint(1).Z).First();
            Level baseLevel = document.Elements.OfType<Level>().Where(l => l.Elevation <= zMin + 1.0e-6)
                                      .OrderByDescending(l => l.Elevation).FirstOrDefault();
            return new Wall(document, bottom, DefaultType(document),
                            baseLevel?.Id ?? ElementId.InvalidElementId, zMin - (baseLevel?.Elevation ?? 0), zMax - zMin, structural);
        }

        private static WallType DefaultType(Document document) => document.Elements.OfType<WallType>().FirstOrDefault();
    }

    public class CeilingAndFloor : HostObject
    {
        protected CeilingAndFloor(Document document) : base(document) { }
    }

    /// <summary>A floor or slab on a level, bounded by its profile curves.</summary>
    public class Floor : CeilingAndFloor
    {
        private FloorType m_type;

        internal Floor(Document document, CurveArray profile, FloorType type, Level level, bool structural) : base(document)
        {
            FloorType = type ?? throw new InvalidOperationException("The document has no floor type.");
            Profile = profile;
            Category = document.Settings.Categories[BuiltInCategory.OST_Floors];
            LevelId = level?.Id ?? ElementId.InvalidElementId;
            Structural = structural;
        }

        public FloorType FloorType
        {
            get => m_type;
            set { m_type = value ?? throw new ArgumentNullException(nameof(value)); Name = value.Name; }
        }

        internal ElementId LevelId { get; }
        internal CurveArray Profile { get; }
        internal bool Structural { get; }
    }

    /// <summary>A wall or floor type, with its layers.</summary>
    public abstract class HostObjAttributes : ElementType
    {
        private CompoundStructure m_structure;

        protected HostObjAttributes(Document document, string name, CompoundStructure structure) : base(document)
        {
            Name = name;
            m_structure = structure;
        }

        /// <summary>A copy of the type's layers.</summary>
        public CompoundStructure GetCompoundStructure() => m_structure?.Copy();

        public void SetCompoundStructure(CompoundStructure structure) { m_structure = structure?.Copy(); }

        protected CompoundStructure Structure => m_structure;
    }

    public class WallType : HostObjAttributes
    {
        internal WallType(Document document, string name, CompoundStructure structure) : base(document, name, structure)
        {
            Category = document.Settings.Categories[BuiltInCategory.OST_Walls];
        }
        public override string FamilyName => "Basic Wall";
        protected override ElementType MakeCopy(string name) => new WallType(Document, name, Structure?.Copy());
    }

    public class FloorType : HostObjAttributes
    {
        internal FloorType(Document document, string name, CompoundStructure structure, bool isFoundationSlab) : base(document, name, structure)
        {
            Category = document.Settings.Categories[BuiltInCategory.OST_Floors];
            IsFoundationSlab = isFoundationSlab;
        }
        public override string FamilyName => "Floor";
        public bool IsFoundationSlab { get; }
        protected override ElementType MakeCopy(string name) => new FloorType(Document, name, Structure?.Copy(), IsFoundationSlab);
    }

    /// <summary>The layers of a wall or floor type, outside to inside (top to bottom).</summary>
    public class CompoundStructure : APIObject
    {
        private List<CompoundStructureLayer> m_layers = new List<CompoundStructureLayer>();

        internal CompoundStructure(IEnumerable<CompoundStructureLayer> layers) { SetLayers(layers.ToList()); }

        internal CompoundStructure Copy() => new CompoundStructure(m_layers);

        /// <summary>Copies of the layers.</summary>
        public IList<CompoundStructureLayer> GetLayers() => m_layers.Select(l => l.Copy()).ToList();

        public void SetLayers(IList<CompoundStructureLayer> layers) { m_layers = layers.Select(l => l.Copy()).ToList(); }


        /// <summary>
        /// Valid when every layer is (see IsLayerValid); errMap gets each bad layer's index and
        /// error, twoLayerErrorsMap stays empty (no error here involves two layers).
        /// </summary>
        public bool IsValid(Document document, out IDictionary<int, CompoundStructureError> errMap, out IDictionary<int, int> twoLayerErrorsMap)
        {
            errMap = new Dictionary<int, CompoundStructureError>();
            twoLayerErrorsMap = new Dictionary<int, int>();
            for (int i = 0; i < m_layers.Count; i++)
            {
                var err = LayerError(document, m_layers[i]);
                if (err.HasValue) errMap[i] = err.Value;
            }
            return m_layers.Count > 0 && errMap.Count == 0;
        }

        /// <summary>
        /// A layer needs a width above zero, a material id that is invalid (by category) or a
        /// material, and, for a structural deck, a deck profile that is a family type.
        /// </summary>
        public bool IsLayerValid(int layerIdx, CompoundStructureLayer layer) =>
            layerIdx >= 0 && layerIdx < Math.Max(1, m_layers.Count) && LayerError(null, layer) == null;

        private static CompoundStructureError? LayerError(Document document, CompoundStructureLayer layer)
        {
            if (!(layer.Width > 0)) return CompoundStructureError.ZeroWidthLayer;
            if (document != null && layer.MaterialId != ElementId.InvalidElementId && !(document.GetElement(layer.MaterialId) is Material))
                return CompoundStructureError.InvalidMaterialId;
            if (layer.Function == MaterialFunctionAssignment.StructuralDeck &&
                (layer.DeckProfileId == ElementId.InvalidElementId || (document != null && !(document.GetElement(layer.DeckProfileId) is FamilySymbol))))
                return CompoundStructureError.InvalidDeckProfileId;
            return null;
        }
    }

    public class CompoundStructureLayer : APIObject
    {
        public CompoundStructureLayer() { }

        internal CompoundStructureLayer(double width, MaterialFunctionAssignment function, ElementId materialId)
        {
            Width = width; Function = function; MaterialId = materialId;
        }

        public double Width { get; set; }
        public MaterialFunctionAssignment Function { get; set; }
        public ElementId MaterialId { get; set; } = ElementId.InvalidElementId;
        public ElementId DeckProfileId { get; set; } = ElementId.InvalidElementId;

        /// <summary>A structural deck layer stands alone; other layers have no embedding.</summary>
        public StructDeckEmbeddingType DeckEmbeddingType =>
            Function == MaterialFunctionAssignment.StructuralDeck ? StructDeckEmbeddingType.Standalone : StructDeckEmbeddingType.Invalid;

        internal CompoundStructureLayer Copy() =>
            new CompoundStructureLayer(Width, Function, MaterialId) { DeckProfileId = DeckProfileId };
    }

    public class DatumPlane : Element
    {
        protected DatumPlane(Document document) : base(document) { }
    }

    public class Level : DatumPlane
    {
        private Level(Document document, double elevation) : base(document) { Elevation = elevation; }

        public double Elevation { get; set; }

        /// <summary>A level at the elevation, named "Level n" (n one more than the levels so far).</summary>
        public static Level Create(Document document, double elevation)
        {
            int n = document.Elements.OfType<Level>().Count() + 1;
            return new Level(document, elevation) { Name = "Level " + n };
        }
    }

    public class Grid : DatumPlane
    {
        private Grid(Document document, Curve curve) : base(document) { Location = new LocationCurve(curve); }

        public Curve Curve => ((LocationCurve)Location).Curve;

        /// <summary>A grid on the bound line, named with the next number.</summary>
        public static Grid Create(Document document, Line line)
        {
            if (!line.IsBound) throw new ArgumentException("The line is unbound.");
            int n = document.Elements.OfType<Grid>().Count() + 1;
            return new Grid(document, line) { Name = n.ToString() };
        }
    }

    /// <summary>
    /// An opening: in a wall a rectangle given by two corners (category -2000997, the wall
    /// openings), or in a floor a profile of curves (category Floor Openings).
    /// </summary>
    public class Opening : Element
    {
        internal Opening(Element host, XYZ corner1, XYZ corner2) : base(host.Document)
        {
            Host = host;
            IsRectBoundary = true;
            BoundaryRect = new List<XYZ> { corner1, corner2 };
            BoundaryCurves = RectangleInWall(host, corner1, corner2);
            Category = host.Document.Settings.Categories[(BuiltInCategory)Categories.WallOpenings];
        }

        internal Opening(Element host, CurveArray profile) : base(host.Document)
        {
            Host = host;
            BoundaryCurves = profile;
            var pts = profile.Cast<Curve>().SelectMany(c => c.Tessellate()).ToList();
            BoundaryRect = new List<XYZ>
            {
                new XYZ(pts.Min(p => p.X), pts.Min(p => p.Y), pts.Min(p => p.Z)),
                new XYZ(pts.Max(p => p.X), pts.Max(p => p.Y), pts.Max(p => p.Z)),
            };
            Category = host.Document.Settings.Categories[(BuiltInCategory)Categories.FloorOpenings];
        }

        internal Element Host { get; }
        internal override bool DependsOn(ISet<Element> deleted) => deleted.Contains(Host);
        internal bool IsRectBoundary { get; }
        /// <summary>Two opposite corners (for a profile opening, of its bounding box).</summary>
        public IList<XYZ> BoundaryRect { get; }
        public CurveArray BoundaryCurves { get; }

        /// <summary>The rectangle in the wall's vertical plane: corner1's bottom edge to corner2's top.</summary>
        private static CurveArray RectangleInWall(Element host, XYZ a, XYZ c)
        {
            XYZ along = (host.Location as LocationCurve)?.Curve is Line line ? line.Direction : (c - a).Normalize();
            along = new XYZ(along.X, along.Y, 0).Normalize();
            double s = (c - a).DotProduct(along);
            XYZ b = new XYZ(a.X + along.X * s, a.Y + along.Y * s, a.Z);
            XYZ d = new XYZ(a.X, a.Y, c.Z);
            var arr = new CurveArray();
            if (b.IsAlmostEqualTo(a) || b.IsAlmostEqualTo(c)) return arr;
            arr.Append(Line.CreateBound(a, b));
            arr.Append(Line.CreateBound(b, c));
            arr.Append(Line.CreateBound(c, d));
            arr.Append(Line.CreateBound(d, a));
            return arr;
        }
    }

    public class Material : Element
    {
        internal Material(Document document, string name) : base(document) { Name = name; }

        /// <summary>The PropertySetElement of the material's structural aspect, or Invalid.</summary>
        public ElementId StructuralAssetId { get; private set; } = ElementId.InvalidElementId;

        /// <summary>A material with the new name, the same parameter values and the same asset.</summary>
        public Material Duplicate(string name)
        {
            if (Document.Elements.OfType<Material>().Any(m => m.Name == name))
                throw new ArgumentException("The name '" + name + "' is already in use.");
            var copy = new Material(Document, name) { StructuralAssetId = StructuralAssetId };
            CopyParametersTo(copy);
            return copy;
        }

        public void SetMaterialAspectByPropertySet(MaterialAspect aspect, ElementId propertySetId)
        {
            if (propertySetId != ElementId.InvalidElementId && !(Document.GetElement(propertySetId) is PropertySetElement))
                throw new ArgumentException("The id is not a property set.");
            StructuralAssetId = propertySetId;
        }
    }

    /// <summary>
    /// Holds a structural asset. GetStructuralAsset gives the held asset itself, so changes to it
    /// stay; the PHY_MATERIAL_PARAM_* parameters (and PROPERTY_SET_ASSET_CLASS) read and write the
    /// asset (the unit weight is the density times 32.174 ft/s²).
    /// </summary>
    public class PropertySetElement : Element
    {
        private readonly StructuralAsset m_asset;

        private PropertySetElement(Document document, StructuralAsset asset) : base(document)
        {
            m_asset = asset;
            Name = asset.Name;
        }

        public static PropertySetElement Create(Document document, StructuralAsset structuralAsset)
        {
            if (structuralAsset == null) throw new ArgumentNullException(nameof(structuralAsset));
            if (document.Elements.OfType<PropertySetElement>().Any(p => p.Name == structuralAsset.Name))
                throw new ArgumentException("The name '" + structuralAsset.Name + "' is already in use.");
            return new PropertySetElement(document, structuralAsset);
        }

        public StructuralAsset GetStructuralAsset() => m_asset;

        /// <summary>A property set with a copy of the asset under the new name.</summary>
        public PropertySetElement Duplicate(Document document, string name)
        {
            var copy = m_asset.Copy();
            copy.Name = name;
            return Create(document, copy);
        }

        internal override void BindParameter(Parameter p, BuiltInParameter bip)
        {
            var a = m_asset;
            switch (bip)
            {
                case BuiltInParameter.PHY_MATERIAL_PARAM_TYPE:
                case BuiltInParameter.PROPERTY_SET_ASSET_CLASS:
                    p.Bind(() => (int)a.StructuralAssetClass, v => a.StructuralAssetClass = (StructuralAssetClass)(int)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR:
                    p.Bind(() => (int)a.Behavior, v => a.Behavior = (StructuralBehavior)(int)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT:
                    p.Bind(() => a.Lightweight ? 1 : 0, v => a.Lightweight = (int)v != 0); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1: BindX(p, () => a.YoungModulus, v => a.YoungModulus = v, 0); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD2: BindX(p, () => a.YoungModulus, v => a.YoungModulus = v, 1); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD3: BindX(p, () => a.YoungModulus, v => a.YoungModulus = v, 2); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1: BindX(p, () => a.PoissonRatio, v => a.PoissonRatio = v, 0); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD2: BindX(p, () => a.PoissonRatio, v => a.PoissonRatio = v, 1); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD3: BindX(p, () => a.PoissonRatio, v => a.PoissonRatio = v, 2); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1: BindX(p, () => a.ShearModulus, v => a.ShearModulus = v, 0); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD2: BindX(p, () => a.ShearModulus, v => a.ShearModulus = v, 1); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD3: BindX(p, () => a.ShearModulus, v => a.ShearModulus = v, 2); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1: BindX(p, () => a.ThermalExpansionCoefficient, v => a.ThermalExpansionCoefficient = v, 0); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF2: BindX(p, () => a.ThermalExpansionCoefficient, v => a.ThermalExpansionCoefficient = v, 1); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF3: BindX(p, () => a.ThermalExpansionCoefficient, v => a.ThermalExpansionCoefficient = v, 2); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION:
                    p.Bind(() => a.ConcreteCompression, v => a.ConcreteCompression = (double)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH:
                    p.Bind(() => a.MinimumTensileStrength, v => a.MinimumTensileStrength = (double)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS:
                    p.Bind(() => a.MinimumYieldStress, v => a.MinimumYieldStress = (double)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION:
                    p.Bind(() => a.ConcreteShearStrengthReduction, v => a.ConcreteShearStrengthReduction = (double)v); break;
                case BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT:
                    p.Bind(() => a.Density * StructuralAsset.Gravity, v => a.Density = (double)v / StructuralAsset.Gravity); break;
            }
        }

        private static void BindX(Parameter p, Func<XYZ> get, Action<XYZ> set, int index) =>
            p.Bind(() => get()[index], v =>
            {
                XYZ o = get(); double d = (double)v;
                set(new XYZ(index == 0 ? d : o.X, index == 1 ? d : o.Y, index == 2 ? d : o.Z));
            });
    }

    /// <summary>The structural properties of a material (internal units).</summary>
    public class StructuralAsset
    {
        internal const double Gravity = 32.174;

        public StructuralAsset(string name, StructuralAssetClass structuralAssetClass)
        {
            Name = name;
            StructuralAssetClass = structuralAssetClass;
        }

        public string Name { get; set; }
        public StructuralAssetClass StructuralAssetClass { get; internal set; }
        public StructuralBehavior Behavior { get; set; }
        public XYZ YoungModulus { get; set; } = new XYZ();
        public XYZ PoissonRatio { get; set; } = new XYZ();
        public XYZ ShearModulus { get; set; } = new XYZ();
        public XYZ ThermalExpansionCoefficient { get; set; } = new XYZ();
        public double Density { get; set; }
        public double DampingRatio { get; set; }
        public double MinimumYieldStress { get; set; }
        public double MinimumTensileStrength { get; set; }
        public double ConcreteCompression { get; set; }
        public double ConcreteShearStrengthReduction { get; set; }
        public double ConcreteBendingReinforcement { get; set; }
        public double ConcreteShearReinforcement { get; set; }
        public bool Lightweight { get; set; }
        public double MetalReductionFactor { get; set; }
        public double MetalResistanceCalculationStrength { get; set; }

        /// <summary>The same value in all three directions.</summary>
        public void SetYoungModulus(double modulus) { YoungModulus = new XYZ(modulus, modulus, modulus); }
        public void SetPoissonRatio(double ratio) { PoissonRatio = new XYZ(ratio, ratio, ratio); }
        public void SetShearModulus(double modulus) { ShearModulus = new XYZ(modulus, modulus, modulus); }
        public void SetThermalExpansionCoefficient(double coefficient) { ThermalExpansionCoefficient = new XYZ(coefficient, coefficient, coefficient); }

        internal StructuralAsset Copy() => (StructuralAsset)MemberwiseClone();
    }
}
