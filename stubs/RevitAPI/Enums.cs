// Stand-in for the Revit 2016 API, written from the add-in's calls: the DB enumerations, with the
// members the add-in names. Values are the stand-in's own except where the add-in depends on a
// number (see BuiltInParameter, BuiltInCategory, StructuralBehavior).
namespace Autodesk.Revit.DB
{
    /// <summary>
    /// The add-in also reaches some members through raw numbers (CType(-1001530, BuiltInParameter)
    /// and the like). Each number is given to the member its calling code stands for:
    /// -1001529 the stud count and -1001530 the camber (read where the import writes
    /// STRUCTURAL_NUMBER_OF_STUDS / STRUCTURAL_CAMBER), -1001586 the framing angle (the import
    /// writes the rotation to STRUCTURAL_BEND_DIR_ANGLE), -1001573 the slab angle ("for slabs":
    /// ROOF_SLOPE), -1001951 the deck thickness of a floor (FLOOR_ATTR_THICKNESS_PARAM, written
    /// with the same value elsewhere), -1015083 the area load's identifying text (the import writes
    /// it to ALL_MODEL_COMMENTS), -1015253 the load case category (LOAD_CASE_CATEGORY), and
    /// -1140401/-1140412/-1140413/-1140415 the first component of the isotropic Young's modulus,
    /// Poisson ratio, shear modulus and expansion coefficient (the *1 members written in the
    /// orthotropic branch beside them). -1001955 (floor span direction) and -1015001 (area load
    /// distribution) stand for no named member. The other members get distinct values of their own.
    /// </summary>
    public enum BuiltInParameter
    {
        INVALID = -1,
        ALL_MODEL_COMMENTS = -1015083,
        ANALYTICAL_MODEL_ROTATION = -1300119,
        FAMILY_BASE_LEVEL_OFFSET_PARAM = -1300001,
        FAMILY_BASE_LEVEL_PARAM = -1300002,
        FAMILY_POINT_FORCE_1_PARAM = -1300003,
        FAMILY_POINT_FORCE_2_PARAM = -1300004,
        FAMILY_POINT_FORCE_3_PARAM = -1300005,
        FAMILY_POINT_MOMENT_1_PARAM = -1300006,
        FAMILY_POINT_MOMENT_2_PARAM = -1300007,
        FAMILY_POINT_MOMENT_3_PARAM = -1300008,
        FAMILY_TOP_LEVEL_OFFSET_PARAM = -1300009,
        FAMILY_TOP_LEVEL_PARAM = -1300010,
        FLOOR_ATTR_THICKNESS_PARAM = -1001951,
        INSTANCE_HEAD_OFFSET_PARAM = -1300011,
        INSTANCE_REFERENCE_LEVEL_PARAM = -1300012,
        LOAD_CASE_CATEGORY = -1015253,
        MATERIAL_PARAM_COMPRESSION_RESISTANCE = -1300013,
        MATERIAL_PARAM_CONCRETE_COMPRESSION = -1300014,
        MATERIAL_PARAM_DAMPING_RATIO = -1300015,
        MATERIAL_PARAM_LIGHT_WEIGHT = -1300016,
        MATERIAL_PARAM_METAL_RESISTANCE_CALCULATION_STRENGTH = -1300017,
        MATERIAL_PARAM_MINIMUM_REINFORCEMENT = -1300018,
        MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH = -1300019,
        MATERIAL_PARAM_MINIMUM_YIELD_STRESS = -1300020,
        MATERIAL_PARAM_MODULUS_OF_ELASTICITY = -1300021,
        MATERIAL_PARAM_MODULUS_OF_ELASTICITY_X = -1300022,
        MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Y = -1300023,
        MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Z = -1300024,
        MATERIAL_PARAM_POISSONS_RATIO = -1300025,
        MATERIAL_PARAM_POISSONS_RATIO_X = -1300026,
        MATERIAL_PARAM_POISSONS_RATIO_Y = -1300027,
        MATERIAL_PARAM_POISSONS_RATIO_Z = -1300028,
        MATERIAL_PARAM_REDUCTION_FACTOR = -1300029,
        MATERIAL_PARAM_SHEAR_MODULUS_PARAM_PLACEHOLDER = -1300030,
        MATERIAL_PARAM_SHEAR_MODULUS_X_PARAM_PLACEHOLDER = -1300031,
        MATERIAL_PARAM_SHEAR_MODULUS_Y_PARAM_PLACEHOLDER = -1300032,
        MATERIAL_PARAM_SHEAR_MODULUS_Z_PARAM_PLACEHOLDER = -1300033,
        MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION = -1300034,
        MATERIAL_PARAM_STRUCTURAL_BEHAVIOR = -1300035,
        MATERIAL_PARAM_STRUCTURAL_MATERIAL_TYPE = -1300036,
        MATERIAL_PARAM_THERMAL_EXPANSION_COEFF = -1300037,
        MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_X = -1300038,
        MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Y = -1300039,
        MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Z = -1300040,
        MATERIAL_PARAM_UNIT_WEIGHT = -1300041,
        MODEL_UPGRADE_OVERRIDE = -1300042,
        PHY_MATERIAL_PARAM_BEHAVIOR = -1300043,
        PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION = -1300044,
        PHY_MATERIAL_PARAM_EXP_COEFF1 = -1140415,
        PHY_MATERIAL_PARAM_EXP_COEFF2 = -1300045,
        PHY_MATERIAL_PARAM_EXP_COEFF3 = -1300046,
        PHY_MATERIAL_PARAM_LIGHT_WEIGHT = -1300047,
        PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH = -1300048,
        PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS = -1300049,
        PHY_MATERIAL_PARAM_POISSON_MOD1 = -1140412,
        PHY_MATERIAL_PARAM_POISSON_MOD2 = -1300050,
        PHY_MATERIAL_PARAM_POISSON_MOD3 = -1300051,
        PHY_MATERIAL_PARAM_SHEAR_MOD1 = -1140413,
        PHY_MATERIAL_PARAM_SHEAR_MOD2 = -1300052,
        PHY_MATERIAL_PARAM_SHEAR_MOD3 = -1300053,
        PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION = -1300054,
        PHY_MATERIAL_PARAM_TYPE = -1300055,
        PHY_MATERIAL_PARAM_UNIT_WEIGHT = -1300056,
        PHY_MATERIAL_PARAM_YOUNG_MOD1 = -1140401,
        PHY_MATERIAL_PARAM_YOUNG_MOD2 = -1300057,
        PHY_MATERIAL_PARAM_YOUNG_MOD3 = -1300058,
        PROPERTY_SET_ASSET_CLASS = -1300059,
        RBS_COMMENTS_PARAM = -1300060,
        ROOF_SLOPE = -1001573,
        SLANTED_COLUMN_TYPE_PARAM = -1300061,
        STANDARD_MATERIAL = -1300062,
        STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE = -1300063,
        STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE = -1300064,
        STRUCTURAL_BEAM_END0_ELEVATION = -1300065,
        STRUCTURAL_BEAM_END0_FORCE_RELEASE_TYPE = -1300066,
        STRUCTURAL_BEAM_END0_JUSTIFICATION = -1300067,
        STRUCTURAL_BEAM_END0_RELEASE_FX = -1300068,
        STRUCTURAL_BEAM_END0_RELEASE_FY = -1300069,
        STRUCTURAL_BEAM_END0_RELEASE_FZ = -1300070,
        STRUCTURAL_BEAM_END0_RELEASE_MX = -1300071,
        STRUCTURAL_BEAM_END0_RELEASE_MY = -1300072,
        STRUCTURAL_BEAM_END0_RELEASE_MZ = -1300073,
        STRUCTURAL_BEAM_END0_YJUST = -1300074,
        STRUCTURAL_BEAM_END0_ZJUST = -1300075,
        STRUCTURAL_BEAM_END1_ELEVATION = -1300076,
        STRUCTURAL_BEAM_END1_JUSTIFICATION = -1300077,
        STRUCTURAL_BEAM_END1_YJUST = -1300078,
        STRUCTURAL_BEAM_END1_ZJUST = -1300079,
        STRUCTURAL_BEND_DIR_ANGLE = -1001586,
        STRUCTURAL_BOTTOM_RELEASE_FX = -1300080,
        STRUCTURAL_BOTTOM_RELEASE_FY = -1300081,
        STRUCTURAL_BOTTOM_RELEASE_FZ = -1300082,
        STRUCTURAL_BOTTOM_RELEASE_MX = -1300083,
        STRUCTURAL_BOTTOM_RELEASE_MY = -1300084,
        STRUCTURAL_BOTTOM_RELEASE_MZ = -1300085,
        STRUCTURAL_BOTTOM_RELEASE_TYPE = -1300086,
        STRUCTURAL_CAMBER = -1001530,
        STRUCTURAL_END_RELEASE_FX = -1300087,
        STRUCTURAL_END_RELEASE_FY = -1300088,
        STRUCTURAL_END_RELEASE_FZ = -1300089,
        STRUCTURAL_END_RELEASE_MX = -1300090,
        STRUCTURAL_END_RELEASE_MY = -1300091,
        STRUCTURAL_END_RELEASE_MZ = -1300092,
        STRUCTURAL_END_RELEASE_TYPE = -1300093,
        STRUCTURAL_MATERIAL_PARAM = -1300094,
        STRUCTURAL_NUMBER_OF_STUDS = -1001529,
        STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM = -1300095,
        STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM_END = -1300096,
        STRUCTURAL_START_RELEASE_FX = -1300097,
        STRUCTURAL_START_RELEASE_FY = -1300098,
        STRUCTURAL_START_RELEASE_FZ = -1300099,
        STRUCTURAL_START_RELEASE_MX = -1300100,
        STRUCTURAL_START_RELEASE_MY = -1300101,
        STRUCTURAL_START_RELEASE_MZ = -1300102,
        STRUCTURAL_START_RELEASE_TYPE = -1300103,
        STRUCTURAL_TOP_RELEASE_FX = -1300104,
        STRUCTURAL_TOP_RELEASE_FY = -1300105,
        STRUCTURAL_TOP_RELEASE_FZ = -1300106,
        STRUCTURAL_TOP_RELEASE_MX = -1300107,
        STRUCTURAL_TOP_RELEASE_MY = -1300108,
        STRUCTURAL_TOP_RELEASE_MZ = -1300109,
        STRUCTURAL_TOP_RELEASE_TYPE = -1300110,
        WALL_BASE_CONSTRAINT = -1300111,
        WALL_BASE_OFFSET = -1300112,
        WALL_HEIGHT_TYPE = -1300113,
        WALL_TOP_OFFSET = -1300114,
        WALL_USER_HEIGHT_PARAM = -1300115,
        YZ_JUSTIFICATION = -1300116,
        Y_JUSTIFICATION = -1300117,
        Z_JUSTIFICATION = -1300118,
    }

    /// <summary>
    /// Category ids equal these values. The add-in tests one category by its raw number:
    /// -2000997, the wall openings (WallOpeningCategory), which has no named member.
    /// </summary>
    public enum BuiltInCategory
    {
        INVALID = -1,
        OST_Walls = -2100001,
        OST_Floors = -2100002,
        OST_StructuralColumns = -2100003,
        OST_StructuralFraming = -2100004,
        OST_ProfileFamilies = -2100005,
        OST_LoadCasesDead = -2100011,
        OST_LoadCasesLive = -2100012,
        OST_LoadCasesWind = -2100013,
        OST_LoadCasesSnow = -2100014,
        OST_LoadCasesRoofLive = -2100015,
        OST_LoadCasesSeismic = -2100016,
        OST_LoadCasesTemperature = -2100017,
        OST_LoadCasesAccidental = -2100018,
    }

    public enum BuiltInParameterGroup { INVALID = -1, PG_MATERIALS = 1 }

    /// <summary>Length is for a host giving a family type its dimensions (see Element.AddParameter).</summary>
    public enum ParameterType { Invalid = 0, Text, Length, Angle, Material }

    public enum CompoundStructureError
    {
        ZeroWidthLayer, InvalidMaterialId, InvalidDeckProfileId, CoreTooThin,
        MembraneTooThick, NonMembraneTooThin, OuterLayerTooThin,
    }

    public enum DisplayUnitType { DUT_KILONEWTONS, DUT_KIPS }
    public enum UnitType { UT_Force }

    public enum FamilySource { Family, Project }

    public enum MaterialAspect { Structural }

    public enum MaterialFunctionAssignment { None, Structure, StructuralDeck }

    public enum StructDeckEmbeddingType { Invalid, Standalone }

    public enum StructuralAssetClass { Undefined = -1, Generic = 0, Concrete, Metal, Wood }

    /// <summary>Isotropic is 0: the add-in writes only the first component when the behaviour is 0.</summary>
    public enum StructuralBehavior { Isotropic = 0 }
}
