// Stand-in for REX's content generator family descriptions, written from the add-in's calls: a
// family type with a parametric section (shape and dimensions in metres).
namespace REX.ContentGenerator.Families
{
    public enum ECategoryType { SECTION_PARAM = 1 }

    /// <summary>
    /// Section shapes. Values start at 1, so an unset value (0) is no shape. The short names are the
    /// shapes the add-in exports directly (IsExportableREXSectionShape); each one that this stand-in
    /// gives is the same value as the SST_ shape the add-in's export code writes for it
    /// (ExportFamilySectionParametersWithRexConverter): WF a rolled wide flange, SolidRect a
    /// rectangle, SolidRound a round column, HGR a hollow rectangle, ST a single tee, Angle an L-beam.
    /// </summary>
    public enum ESectionType
    {
        SST_RolledWideFlange = 1,
        SST_ReinforcedConcreteRectangularSection,
        SST_ReinforcedConcreteRoundColumn,
        SST_HSSRectangularSection,
        SST_RexPrecastSingleTee,
        SST_ReinforcedConcreteLbeam,
        SST_SteelRoundHssSection,
        SST_SteelRoundBar,
        SST_SteelBuiltUpIsection,
        SST_SteelBuiltUpBoxSection,
        SST_CFTBoxSection,
        SST_SteelBuiltUpUnsymmetricIsection,
        SST_SteelRoundSection,
        SST_ReinforcedConcreteCustomRectangleSection,
        SST_SteelDoubleAngle,
        SST_SteelDoubleChannel,
        SST_SteelSingleAngle,
        SST_SteelSingleChannel,
        SST_SteelTee,
        SST_RexCfsSection,
        Cone,
        NWTEE,
        NWTEEP,
        NWWIDE,
        C,
        WF = SST_RolledWideFlange,
        SolidRect = SST_ReinforcedConcreteRectangularSection,
        SolidRound = SST_ReinforcedConcreteRoundColumn,
        HGR = SST_HSSRectangularSection,
        ST = SST_RexPrecastSingleTee,
        Angle = SST_ReinforcedConcreteLbeam,
    }

    public class REXFamilyType
    {
    }

    public class REXFamilyType_ParamSection : REXFamilyType
    {
        public REXSectionParamDescription Parameters { get; } = new REXSectionParamDescription();
    }

    public class REXSectionParamDescription
    {
        public ESectionType SectionType { get; internal set; }
        public REXSectionParamDimensions Dimensions { get; } = new REXSectionParamDimensions();
    }

    /// <summary>
    /// b width, h height (for I and tee shapes the web between the flanges), tf flange and tw web
    /// thickness, d diameter, t wall thickness; b1/b2 and tf1/tf2 the two flanges of an unsymmetric I.
    /// </summary>
    public class REXSectionParamDimensions
    {
        public double b { get; internal set; }
        public double h { get; internal set; }
        public double tf { get; internal set; }
        public double tw { get; internal set; }
        public double d { get; internal set; }
        public double t { get; internal set; }
        public double tf1 { get; internal set; }
        public double tf2 { get; internal set; }
        public double b1 { get; internal set; }
        public double b2 { get; internal set; }
    }
}
