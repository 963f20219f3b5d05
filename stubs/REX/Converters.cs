// Stand-in for REX's Revit family converter, written from the add-in's calls. GetFamily reads a
// framing instance's section: the shape from its family's name, the dimensions from its type's
// parameters (Revit's feet, given in metres as REX does). A family it does not recognise, or a type
// without the dimensions of its shape, gives null.
using System;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Structure;
using REX.ContentGenerator.Families;

namespace REX.ContentGenerator.Converters
{
    public class RVTFamilyConverter
    {
        private const double MetresPerFoot = 0.3048;
        private readonly double m_scale;

        /// <summary>
        /// A shape: the words of a family name that name it, the type parameters that hold its
        /// dimensions, and how those fill REX's dimensions.
        /// </summary>
        private sealed class Shape
        {
            public ESectionType Type;
            public string[] Words;
            public string[] Parameters;
            public Action<REXSectionParamDimensions, double[]> Fill;
        }

        // First match wins, so the more particular names come first ("ROUND HOLLOW" before "HOLLOW"
        // and "ROUND").
        private static readonly Shape[] Shapes =
        {
            new Shape { Type = ESectionType.SST_RexPrecastSingleTee, Words = new[] { "SINGLE TEE", "T-SHAPED", "T SHAPED", "T-BEAM" },
                Parameters = new[] { "WIDTH", "DEPTH", "STEM WIDTH", "SLAB DEPTH" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[1] - v[3]; d.tw = v[2]; d.tf = v[3]; } },
            new Shape { Type = ESectionType.SST_ReinforcedConcreteLbeam, Words = new[] { "L-SHAPED", "L SHAPED", "L-BEAM" },
                Parameters = new[] { "B", "H", "SEAT", "H1" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[1]; d.tw = v[0] - v[2]; d.tf = v[1] - v[3]; } },
            new Shape { Type = ESectionType.SST_RolledWideFlange, Words = new[] { "WIDE FLANGE", "I-SHAPED", "I SHAPED", "I-BEAM" },
                Parameters = new[] { "BF", "D", "TF", "TW" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[1] - 2.0 * v[2]; d.tf = v[2]; d.tw = v[3]; } },
            new Shape { Type = ESectionType.SST_SteelRoundHssSection, Words = new[] { "PIPE", "ROUND HOLLOW", "ROUND TUBE", "ROUND HSS" },
                Parameters = new[] { "B", "T" },
                Fill = (d, v) => { d.d = v[0]; d.t = v[1]; } },
            new Shape { Type = ESectionType.SST_HSSRectangularSection, Words = new[] { "HOLLOW", "TUBE", "HSS" },
                Parameters = new[] { "B", "H", "T" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[1]; d.t = v[2]; } },
            new Shape { Type = ESectionType.SST_ReinforcedConcreteRoundColumn, Words = new[] { "ROUND", "CIRCULAR" },
                Parameters = new[] { "B" },
                Fill = (d, v) => { d.d = v[0]; } },
            new Shape { Type = ESectionType.SST_ReinforcedConcreteRectangularSection, Words = new[] { "SQUARE" },
                Parameters = new[] { "B" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[0]; } },
            new Shape { Type = ESectionType.SST_ReinforcedConcreteRectangularSection, Words = new[] { "RECTANGULAR" },
                Parameters = new[] { "B", "H" },
                Fill = (d, v) => { d.b = v[0]; d.h = v[1]; } },
        };

        /// <param name="document">the document the converter works on; each element is read from its own document</param>
        /// <param name="siUnits">true gives dimensions in metres (REX's units), false in Revit's feet</param>
        public RVTFamilyConverter(Document document, bool siUnits)
        {
            if (document == null) throw new ArgumentNullException(nameof(document));
            m_scale = siUnits ? MetresPerFoot : 1.0;
        }

        /// <summary>
        /// The section of a structural framing instance (beam, brace or column), or null when the
        /// element is not one, its family names no known shape, or its type lacks a dimension.
        /// </summary>
        public REXFamilyType GetFamily(Element element, ECategoryType category)
        {
            var instance = element as FamilyInstance;
            if (category != ECategoryType.SECTION_PARAM || instance == null) return null;
            if (instance.StructuralType != StructuralType.Beam && instance.StructuralType != StructuralType.Brace
                && instance.StructuralType != StructuralType.Column) return null;

            FamilySymbol symbol = instance.Symbol;
            string familyName = symbol.FamilyName.ToUpperInvariant();
            Shape shape = Shapes.FirstOrDefault(s => s.Words.Any(w => familyName.Contains(w)));
            if (shape == null) return null;

            var values = new double[shape.Parameters.Length];
            for (int i = 0; i < values.Length; i++)
            {
                Parameter p = symbol.Parameters.Cast<Parameter>().FirstOrDefault(x =>
                    x.StorageType == StorageType.Double && string.Equals(x.Definition.Name, shape.Parameters[i], StringComparison.OrdinalIgnoreCase));
                if (p == null) return null;
                values[i] = p.AsDouble() * m_scale;
            }

            var family = new REXFamilyType_ParamSection();
            family.Parameters.SectionType = shape.Type;
            shape.Fill(family.Parameters.Dimensions, values);
            return family;
        }
    }
}
