// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// Reads and writes the stand-in's part files: XML whatever the extension, values in metres
    /// and radians, tolerance texts in millimetres or degrees (README.md describes the format).
    /// </summary>
    internal static class PartFile
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal static PartDocument Read(Application app, string fileName)
        {
            // Every file is parsed as XML here. A real Solid Edge part file is a binary compound
            // document, unlike this format, so XDocument.Load fails on it with an XML exception
            // instead of opening a part as Solid Edge would.
            XElement part = XDocument.Load(fileName).Root;
            PartDocument doc = new PartDocument(app, fileName);
            doc.ModelingMode = Parse<ModelingModeConstants>(part, "mode");
            foreach (XElement e in part.Elements("Property"))
            {
                doc.PartProperties.Item(Text(e, "set")).Item(Text(e, "name")).Value = Text(e, "value");
            }
            foreach (XElement e in part.Elements("RefPlane"))
            {
                doc.RefPlanes.Items.Add(new RefPlane { Name = Text(e, "name"), Visible = (bool)e.Attribute("visible") });
            }
            foreach (XElement e in part.Elements("Dimension"))
            {
                doc.PartVariables.Items.Add(ReadDimension(e));
            }
            foreach (XElement set in part.Elements("ProfileSet"))
            {
                ProfileSet profileSet = new ProfileSet();
                foreach (XElement e in set.Elements("Profile"))
                {
                    Profile profile = new Profile { Name = Text(e, "name"), Plane = Plane(doc, Text(e, "plane")) };
                    ((Dimensions)profile.Dimensions).Items.AddRange(Names(e, "dimensions")
                        .Select(n => doc.PartVariables.Items.First(d => d.SystemName == n)));
                    profileSet.Profiles.Items.Add(profile);
                }
                doc.ProfileSets.Items.Add(profileSet);
            }
            foreach (XElement m in part.Elements("Model"))
            {
                Model model = new Model();
                ReadAttributes(m, model.AttributeSets);
                foreach (XElement e in m.Elements())
                {
                    model.Features.Items.Add(ReadFeature(doc, model, e));
                }
                doc.Models.Items.Add(model);
            }
            return doc;
        }

        internal static void Write(PartDocument doc, string fileName)
        {
            // Whatever extension fileName has, the output is this stub's XML and not Solid Edge's
            // native binary format. A file saved here under a part-file name therefore does not
            // open in Solid Edge itself, only through Read.
            XElement part = new XElement("Part", new XAttribute("mode", doc.ModelingMode));
            part.Add(doc.PartProperties.Items.SelectMany(s => s.Items.Select(p => new XElement("Property",
                new XAttribute("set", s.Name), new XAttribute("name", p.Name), new XAttribute("value", p.Value ?? "")))));
            part.Add(doc.RefPlanes.Items.Select(p => new XElement("RefPlane",
                new XAttribute("name", p.Name), new XAttribute("visible", p.Visible))));
            part.Add(doc.PartVariables.Items.Select(WriteDimension));
            part.Add(doc.ProfileSets.Items.Select(s => new XElement("ProfileSet", s.Profiles.Items.Select(p => new XElement("Profile",
                new XAttribute("name", p.Name), new XAttribute("plane", (p.Plane as RefPlane)?.Name ?? ""),
                new XAttribute("dimensions", string.Join(" ", ((Dimensions)p.Dimensions).Items.Select(d => d.SystemName))))))));
            part.Add(doc.Models.Items.Select(m => new XElement("Model", WriteAttributes(m.AttributeSets), m.Features.Items.Select(WriteFeature))));
            new XDocument(part).Save(fileName);
        }

        static Dimension ReadDimension(XElement e)
        {
            Dimension dim = new Dimension
            {
                Name = Text(e, "name"),
                SystemName = Text(e, "systemName"),
                Constraint = (bool)e.Attribute("driving"),
                Formula = Text(e, "formula"),
                DimensionType = Parse<DimTypeConstants>(e, "type"),
                StatusOfDimension = Parse<DimStatusConstants>(e, "status"),
                DisplayType = Parse<DimDispTypeConstants>(e, "display"),
                PrimaryUpperTolerance = Text(e, "upper"),
                PrimaryLowerTolerance = Text(e, "lower"),
                PrimaryToleranceSymbol = Text(e, "symbol"),
                HoleClassString = Text(e, "class"),
                UseStandardLimitAndFitTolerance = (bool?)e.Attribute("standardFit") ?? false
            };
            dim.Load(double.Parse(Text(e, "value"), Inv));
            dim.Style.PrimaryTrailingZeros = (bool?)e.Attribute("trailingZeros") ?? false;
            dim.SetComment(Text(e, "comment"));
            ReadAttributes(e, dim.AttributeSets);
            return dim;
        }

        static XElement WriteDimension(Dimension d)
        {
            return new XElement("Dimension",
                new XAttribute("name", d.Name), new XAttribute("systemName", d.SystemName),
                new XAttribute("value", d.Value.ToString("R", Inv)), new XAttribute("driving", d.Constraint),
                new XAttribute("formula", d.Formula), new XAttribute("type", d.DimensionType),
                new XAttribute("status", d.StatusOfDimension), new XAttribute("display", d.DisplayType),
                new XAttribute("upper", d.PrimaryUpperTolerance), new XAttribute("lower", d.PrimaryLowerTolerance),
                new XAttribute("symbol", d.PrimaryToleranceSymbol), new XAttribute("class", d.HoleClassString),
                new XAttribute("standardFit", d.UseStandardLimitAndFitTolerance),
                new XAttribute("trailingZeros", d.Style.PrimaryTrailingZeros), new XAttribute("comment", d.Comment),
                WriteAttributes(d.AttributeSets));
        }

        static object ReadFeature(PartDocument doc, Model model, XElement e)
        {
            switch (e.Name.LocalName)
            {
                case "Hole":
                    return new Hole
                    {
                        Name = Text(e, "name"),
                        SystemName = Text(e, "systemName"),
                        DisplayName = Text(e, "displayName"),
                        ModelingModeType = Parse<ModelingModeConstants>(e, "mode"),
                        Profile = doc.ProfileSets.Items.SelectMany(s => s.Profiles.Items).FirstOrDefault(p => p.Name == Text(e, "profile")),
                        HoleData = new HoleData { HoleDiameter = double.Parse(Text(e, "diameter"), Inv) }
                    };
                case "UserDefinedPattern":
                    UserDefinedPattern pattern = new UserDefinedPattern
                    {
                        Name = Text(e, "name"),
                        SystemName = Text(e, "systemName"),
                        DisplayName = Text(e, "displayName"),
                        PatternPlane = Plane(doc, Text(e, "plane"))
                    };
                    pattern.InputFeatures.AddRange(Names(e, "holes").Select(n => model.Holes.Items.First(h => h.SystemName == n)));
                    return pattern;
                default:
                    return new CopiedPart { Name = Text(e, "name"), ModelingModeType = Parse<ModelingModeConstants>(e, "mode") };
            }
        }

        static XElement WriteFeature(object feature)
        {
            Hole hole = feature as Hole;
            UserDefinedPattern pattern = feature as UserDefinedPattern;
            CopiedPart copy = feature as CopiedPart;
            if (hole != null)
            {
                return new XElement("Hole", new XAttribute("name", hole.Name), new XAttribute("systemName", hole.SystemName),
                    new XAttribute("displayName", hole.DisplayName), new XAttribute("mode", hole.ModelingModeType),
                    new XAttribute("profile", (hole.Profile as Profile)?.Name ?? ""),
                    new XAttribute("diameter", ((HoleData)hole.HoleData).HoleDiameter.ToString("R", Inv)));
            }
            if (pattern != null)
            {
                return new XElement("UserDefinedPattern", new XAttribute("name", pattern.Name),
                    new XAttribute("systemName", pattern.SystemName), new XAttribute("displayName", pattern.DisplayName),
                    new XAttribute("plane", (pattern.PatternPlane as RefPlane)?.Name ?? ""),
                    new XAttribute("holes", string.Join(" ", pattern.InputFeatures.OfType<Hole>().Select(h => h.SystemName))));
            }
            return new XElement("CopiedPart", new XAttribute("name", copy.Name), new XAttribute("mode", copy.ModelingModeType));
        }

        static void ReadAttributes(XElement owner, AttributeSets sets)
        {
            foreach (XElement e in owner.Elements("AttributeSet"))
            {
                AttributeSet set = sets.Add(Text(e, "name"));
                foreach (XElement a in e.Elements("Attribute"))
                {
                    set.Add(Text(a, "name")).Value = Text(a, "value");
                }
            }
        }

        static object WriteAttributes(AttributeSets sets)
        {
            return sets.Items.Select(s => new XElement("AttributeSet", new XAttribute("name", s.SetName),
                s.Items.Select(a => new XElement("Attribute", new XAttribute("name", a.Name),
                    new XAttribute("value", Convert.ToString(a.Value, Inv) ?? "")))));
        }

        static RefPlane Plane(PartDocument doc, string name)
        {
            return doc.RefPlanes.Items.FirstOrDefault(p => p.Name == name);
        }

        static string[] Names(XElement e, string attribute)
        {
            return Text(e, attribute).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        }

        static string Text(XElement e, string attribute)
        {
            return (string)e.Attribute(attribute) ?? "";
        }

        static T Parse<T>(XElement e, string attribute)
        {
            string text = Text(e, attribute);
            return text == "" ? default(T) : (T)Enum.Parse(typeof(T), text);
        }
    }
}
