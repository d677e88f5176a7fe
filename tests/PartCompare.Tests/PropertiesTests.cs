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
                cad.SetProperty(reference, "SummaryInformation", "Title", "Bracket");
                cad.SetProperty(working, "SummaryInformation", "Title", "Bracket, longer");
                var options = Cad.Settings(reference, working, DocumentType.PartDocument).ReportOptions;

                var referenceProperties = await BridgeCQRS.Send(new GetDocumentPropertiesRequest { DocumentPath = reference, DocumentFactory = cad.Factory(DocumentType.PartDocument), ReportOptions = options });
                var workingProperties = await BridgeCQRS.Send(new GetDocumentPropertiesRequest { DocumentPath = working, DocumentFactory = cad.Factory(DocumentType.PartDocument), ReportOptions = options });

                var title = new ReportPropertiesComparisonModel(referenceProperties, workingProperties).SelectMany(x => x.Items).Single(x => x.ReferenceValue == "Bracket");
                Assert.Equal("Bracket, longer", title.ModifiedValue);
                Assert.True(title.Highlight);
                var volume = new ReportMassPropertiesModel(referenceProperties, workingProperties).Single(x => x.Key == AppConstants.Volume);
                Assert.Contains("1000000", volume.ReferenceValue.Replace(",", "").Replace(".", ""));
                Assert.Contains("2000000", volume.ModifiedValue.Replace(",", "").Replace(".", ""));
                Assert.True(volume.Highlight);
            }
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
                legend.RemovedVolume.IsChecked = false;
                AppConstants.GlassStyleId = 4;

                Assert.True(await BridgeCQRS.Send(new ChangeStateCommand { Factory = factory, DocumentPath = result.ResultModel, Legend = legend }));

                var bodies = SolidEdge.StandIn.DocumentFile.Load(result.ResultModel).Models;
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.AddedVolume)), x => Assert.True(x.Visible && x.StyleID == legend.AddedVolume.Id));
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.CommonVolume)), x => Assert.True(x.Visible && x.StyleID == legend.CommonVolume.Id));
                Assert.All(bodies.Where(x => x.Name.Contains(AppConstants.RemovedVolume)), x => Assert.True(!x.Visible && x.StyleID == 4));
                Assert.Contains(bodies, x => x.Name.Contains(AppConstants.RemovedVolume));
            }
        }
    }
}
