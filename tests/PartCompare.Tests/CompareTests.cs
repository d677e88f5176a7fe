/*
 * Runs the comparison requests end to end through BridgeCQRS against parts and assemblies built by
 * Cad. Each test creates and disposes its own Cad and builds reference and working models in
 * meters. The tests then check the body volumes of the result document, the refusal of a
 * zero-thickness part, or the label each part gets in an assembly comparison.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using PartCompare.Application.Commands;
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;
using Xunit;

namespace PartCompare.Tests
{
    public class CompareTests
    {
        /// <summary>
        /// A 0.1 m cube, volume 0.001 m³.
        /// </summary>
        private static readonly double[] Cube = { 0, 0, 0, 0.1, 0.1, 0.1 };

        [Fact]
        public async Task CompareVolume_TellsAddedRemovedAndCommonVolumes()
        {
            using (var cad = new Cad())
            {
                var reference = cad.Part("reference", Cube);
                // Shifted 0.05 m along x, so the cubes half overlap: the common volume is 0.05 ×
                // 0.1 × 0.1 = 0.0005 m³, and the same amount lies only in the reference (removed)
                // and only in the working part (added).
                var working = cad.Part("working", new[] { 0.05, 0, 0, 0.15, 0.1, 0.1 });
                var request = new CompareVolumeRequest { Factory = cad.Factory(DocumentType.PartDocument), Settings = Cad.Settings(reference, working, DocumentType.PartDocument) };

                var result = await BridgeCQRS.Send(request);

                // The third argument compares to 9 decimal places.
                Assert.Equal(0.0005, cad.Volume(result.ResultModel, AppConstants.CommonVolume), 9);
                Assert.Equal(0.0005, cad.Volume(result.ResultModel, AppConstants.RemovedVolume), 9);
                Assert.Equal(0.0005, cad.Volume(result.ResultModel, AppConstants.AddedVolume), 9);
            }
        }

        [Fact]
        public async Task CompareVolume_ChangeWithinTolerance_GivesAlignedCopyWithoutDifference()
        {
            using (var cad = new Cad())
            {
                var reference = cad.Part("reference", Cube);
                // 0.5 mm longer in x, a 0.5 percent volume change and below the tolerance of 1.
                // The whole working volume, 0.1005 × 0.1 × 0.1 = 0.001005 m³, is then expected as
                // common, with no added or removed volume.
                var working = cad.Part("working", new[] { 0, 0, 0, 0.1005, 0.1, 0.1 });
                var request = new CompareVolumeRequest { Factory = cad.Factory(DocumentType.PartDocument), Settings = Cad.Settings(reference, working, DocumentType.PartDocument) };

                var result = await BridgeCQRS.Send(request);

                Assert.Equal(0.001005, cad.Volume(result.ResultModel, AppConstants.CommonVolume), 9);
                Assert.Equal(0, cad.Volume(result.ResultModel, AppConstants.AddedVolume));
                Assert.Equal(0, cad.Volume(result.ResultModel, AppConstants.RemovedVolume));
                Assert.Empty(result.RemoveExceptFaces);
            }
        }

        [Fact]
        public async Task CompareVolume_PartWithoutVolume_IsRefused()
        {
            using (var cad = new Cad())
            {
                // Both z values are 0, so this block has no thickness and the comparison throws
                // ZeroThicknessPartCompareException instead of returning.
                var reference = cad.Part("sheet", new[] { 0, 0, 0, 0.1, 0.1, 0 });
                var working = cad.Part("working", Cube);
                var request = new CompareVolumeRequest { Factory = cad.Factory(DocumentType.PartDocument), Settings = Cad.Settings(reference, working, DocumentType.PartDocument) };

                await Assert.ThrowsAsync<ZeroThicknessPartCompareException>(() => BridgeCQRS.Send(request));
            }
        }

        [Fact]
        public async Task CompareAssembly_TellsAddedRemovedChangedAndUnchangedParts()
        {
            using (var cad = new Cad())
            {
                // A is the same file in both assemblies and is expected as common. C is only in
                // the reference and D only in the working assembly.
                var same = cad.Part("A", Cube);
                var changedBefore = cad.Part("B", new[] { 0.2, 0, 0, 0.3, 0.1, 0.1 });
                var removed = cad.Part("C", new[] { 0.4, 0, 0, 0.5, 0.1, 0.1 });
                var reference = cad.Assembly("reference", same, changedBefore, removed);
                // The subfolder must exist before Part saves into it.
                Directory.CreateDirectory(Path.Combine(cad.Folder, "new"));
                // The changed B sits in the subfolder new under the same file name and gets a
                // second block from x 0.3 to 0.35, so it is expected as modified under the same
                // key, B:1.
                var changedAfter = cad.Part(Path.Combine("new", "B"), new[] { 0.2, 0, 0, 0.3, 0.1, 0.1 });
                cad.AddBlock(changedAfter, 0.3, 0, 0, 0.35, 0.1, 0.1);
                var added = cad.Part(Path.Combine("new", "D"), new[] { 0.6, 0, 0, 0.7, 0.1, 0.1 });
                var working = cad.Assembly(Path.Combine("new", "working"), same, changedAfter, added);
                var factory = cad.Factory(DocumentType.AssemblyDocument);
                var request = new CompareAssemblyRequest
                {
                    Factory = factory,
                    Settings = Cad.Settings(reference, working, DocumentType.AssemblyDocument),
                    refTree = Tree(factory, reference),
                    modTree = Tree(factory, working)
                };

                var result = await BridgeCQRS.Send(request);

                Assert.Equal(AppConstants.CommonVolume, result.AssemblyCompare["A:1"]);
                Assert.Equal(AppConstants.ModifiedVolume, result.AssemblyCompare["B:1"]);
                Assert.Equal(AppConstants.RemovedVolume, result.AssemblyCompare["C:1"]);
                Assert.Equal(AppConstants.AddedVolume, result.AssemblyCompare["D:1"]);
            }
        }

        /// <summary>
        /// Loads the assembly through the factory and lets it fill a dictionary with its tree; the
        /// document is disposed before the dictionary is returned.
        /// </summary>
        private static Dictionary<string, string> Tree(DocumentFactory factory, string assembly)
        {
            var tree = new Dictionary<string, string>();
            using (var document = (SEAssembly)factory.LoadDocument(assembly))
            {
                document.GenerateTree(tree);
            }
            return tree;
        }
    }
}
