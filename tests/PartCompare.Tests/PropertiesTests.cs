/*
 * Checks the property and mass property data that the requests return for parts and assemblies,
 * and the restyling of a comparison result. GetDocumentPropertiesRequest is sent for each document
 * with the millimeter and kilogram report options from Cad.Settings. The side-by-side models then
 * pair reference and working values and flag those that differ. The last test runs a volume
 * comparison first and then sends ChangeStateCommand for its result file.
 */
using System.Linq;
using System.Threading.Tasks;
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using Xunit;

namespace PartCompare.Tests
{
    public class PropertiesTests
    {
        [Fact]
        public async Task GetDocumentProperties_GivesBothDocumentsSideBySide()
        {
            using (var cad = new Cad())
            {
                var reference = cad.Part("reference", new[] { 0, 0, 0, 0.1, 0.1, 0.1 });
                var working = cad.Part("working", new[] { 0, 0, 0, 0.2, 0.1, 0.1 });
                // The two files get different titles, so their property row should have Highlight
                // set.
                cad.SetProperty(reference, "SummaryInformation", "Title", "Bracket");
                cad.SetProperty(working, "SummaryInformation", "Title", "Bracket, longer");
                var options = Cad.Settings(reference, working, DocumentType.PartDocument).ReportOptions;

                var referenceProperties = await BridgeCQRS.Send(new GetDocumentPropertiesRequest { DocumentPath = reference, DocumentFactory = cad.Factory(DocumentType.PartDocument), ReportOptions = options });
                var workingProperties = await BridgeCQRS.Send(new GetDocumentPropertiesRequest { DocumentPath = working, DocumentFactory = cad.Factory(DocumentType.PartDocument), ReportOptions = options });

                // The row is found by its reference value; Single fails if no row, or more than
                // one, holds Bracket.
                var title = new ReportPropertiesComparisonModel(referenceProperties, workingProperties).SelectMany(x => x.Items).Single(x => x.ReferenceValue == "Bracket");
                Assert.Equal("Bracket, longer", title.ModifiedValue);
                Assert.True(title.Highlight);
                var volume = new ReportMassPropertiesModel(referenceProperties, workingProperties).Single(x => x.Key == AppConstants.Volume);
                // Volumes are in cubic millimeters: the 0.1 m cube is 0.001 m³ = 1 000 000 mm³,
                // and the 0.2 m long block is 2 000 000 mm³. Dropping commas and dots ignores
                // whatever separators the formatting uses, e.g. "1,000,000.000" becomes
                // "1000000000", which contains 1000000.
                Assert.Contains("1000000", volume.ReferenceValue.Replace(",", "").Replace(".", ""));
                Assert.Contains("2000000", volume.ModifiedValue.Replace(",", "").Replace(".", ""));
                Assert.True(volume.Highlight);
            }
        }

        [Fact]
        public async Task GetDocumentProperties_GivesAnAssemblysCenterOfGravity()
        {
            using (var cad = new Cad())
            {
                // The single block spans x 0.1 to 0.3 and y and z 0 to 0.1, so its center is (0.2,
                // 0.05, 0.05) m, shown as 200, 50 and 50 mm.
                var assembly = cad.Assembly("assembly", cad.Part("block", new[] { 0.1, 0, 0, 0.3, 0.1, 0.1 }));

                var properties = await Properties(cad, assembly, DocumentType.AssemblyDocument);

                Assert.StartsWith("(200.000 mm, 50.000 mm, 50.000 mm)", properties.Single(x => x.Group == AppConstants.CenterOfGravity).Value);
            }
        }

        [Fact]
        public async Task GetDocumentProperties_GivesThePartsMaterialDensityAndMass()
        {
            using (var cad = new Cad())
            {
                var part = cad.Part("plate", new[] { 0, 0, 0, 0.1, 0.1, 0.1 });
                var doc = cad.App.Documents.Open(part);
                // The material is applied through the application's material table and saved
                // before the request opens the file.
                cad.App.GetMaterialTable().ApplyMaterialToDoc(doc, "Aluminum");
                doc.Save();
                doc.Close(false);

                var properties = await Properties(cad, part, DocumentType.PartDocument);

                // Density is expected to start with 2700; times the cube's 0.001 m³, that gives
                // the mass of 2.7 kg checked next.
                Assert.StartsWith("2700", properties.Single(x => x.Name == AppConstants.Density).Value);
                Assert.StartsWith("2.7", properties.Single(x => x.Name == AppConstants.Mass).Value);
            }
        }

        private static Task<DocumentProperties> Properties(Cad cad, string path, DocumentType type)
        {
            // The same path is passed as both reference and working only to get the report options
            // from Cad.Settings.
            return BridgeCQRS.Send(new GetDocumentPropertiesRequest { DocumentPath = path, DocumentFactory = cad.Factory(type), ReportOptions = Cad.Settings(path, path, type).ReportOptions });
        }

        [Fact]
        public async Task ChangeState_RestylesBodiesAndHidesUncheckedVolumes()
        {
            using (var cad = new Cad())
            {
                var reference = cad.Part("reference", new[] { 0, 0, 0, 0.1, 0.1, 0.1 });
                var working = cad.Part("working", new[] { 0.05, 0, 0, 0.15, 0.1, 0.1 });
                var factory = cad.Factory(DocumentType.PartDocument);
                var result = await BridgeCQRS.Send(new CompareVolumeRequest { Factory = factory, Settings = Cad.Settings(reference, working, DocumentType.PartDocument) });
                var legend = Cad.Legend();
                // Unchecking removed volume should hide those bodies. GlassStyleId is static and
                // set to 4 here, so the hidden bodies are expected to carry style 4, which is also
                // the legend's RemovedVolume id.
                legend.RemovedVolume.IsChecked = false;
                AppConstants.GlassStyleId = 4;

                Assert.True(await BridgeCQRS.Send(new ChangeStateCommand { Factory = factory, DocumentPath = result.ResultModel, Legend = legend }));

                // Reads the saved result file directly rather than through the application.
                var bodies = SolidEdge.StandIn.DocumentFile.Load(result.ResultModel).Models;
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.AddedVolume)), x => Assert.True(x.Visible && x.StyleID == legend.AddedVolume.Id));
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.CommonVolume)), x => Assert.True(x.Visible && x.StyleID == legend.CommonVolume.Id));
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.RemovedVolume)), x => Assert.True(!x.Visible && x.StyleID == 4));
                // Without this check, Assert.All over an empty set of removed bodies would pass
                // with nothing tested.
                Assert.Contains(bodies, x => x.Name.Contains(AppConstants.RemovedVolume));
            }
        }
    }
}
