/*
 * Drives the SolidEdge.StandIn application for the PartCompare tests. Each instance makes its own
 * temp folder, points the application's template folder into it and registers the new application
 * with DocumentManager. Part and Assembly build documents, save them into that folder and close
 * them; AddBlock and SetProperty reopen a saved file, change it and save it in place; Volume opens
 * a result document and sums its body volumes. Settings and Legend supply the comparison inputs
 * the tests send. DocumentManager holds one application for the process, so an instance must be
 * disposed, which quits its application, before the next is created.
 */
using System;
using System.IO;
using System.Linq;
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.ValueObjects;
using SolidEdge.Part.Interop;
using Xunit;

// DocumentManager keeps one application for the process, so the tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PartCompare.Tests
{
    /// <summary>A stand-in CAD application with part and assembly files made through it in a folder of their own.</summary>
    public sealed class Cad : IDisposable
    {
        public Cad()
        {
            // The GUID makes each instance's folder unique, so files saved by different tests
            // never collide.
            Folder = Path.Combine(Path.GetTempPath(), "PartCompareTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Folder);
            // TemplateFolder is static, so each instance points it into its own folder before
            // creating the application.
            SolidEdge.StandIn.Application.TemplateFolder = Path.Combine(Folder, "Template");
            App = new SolidEdge.StandIn.Application();
            DocumentManager.Initialise(App);
        }

        public SolidEdge.StandIn.Application App { get; }

        public string Folder { get; }

        /// <summary>A part of blocks, each given as x0 y0 z0 x1 y1 z1 in meters.</summary>
        public string Part(string name, params double[][] blocks)
        {
            var doc = (SolidEdge.StandIn.PartDocument)App.Documents.Add("SolidEdge.PartDocument");
            var models = (SolidEdge.StandIn.Models)doc.Models;
            // Each block becomes a body named Body1, Body2 and so on. The first three numbers are
            // one corner and the last three the opposite corner, so { 0, 0, 0, 0.1, 0.1, 0.1 } is
            // a 0.1 m cube.
            for (int i = 0; i < blocks.Length; i++)
            {
                models.AddBlock("Body" + (i + 1), blocks[i].Take(3).ToArray(), blocks[i].Skip(3).ToArray());
            }
            // name may hold a subfolder, as "new\B" does in CompareTests; that subfolder must
            // already exist under Folder.
            var path = Path.Combine(Folder, name + ".par");
            doc.SaveAs(path);
            doc.Close(false);
            return path;
        }

        /// <summary>Adds a block to a saved part, which gives it a new geometric version.</summary>
        public void AddBlock(string part, params double[] block)
        {
            // Reopens the saved file by path and saves in place, so the path stays the same and
            // the file gains a body named Added.
            var doc = App.Documents.Open(part);
            ((SolidEdge.StandIn.Models)((PartDocument)doc).Models).AddBlock("Added", block.Take(3).ToArray(), block.Skip(3).ToArray());
            doc.Save();
            doc.Close(false);
        }

        /// <summary>Sets a property of a saved document.</summary>
        public void SetProperty(string document, string set, string name, object value)
        {
            var doc = App.Documents.Open(document);
            // set names a property set such as SummaryInformation, and name is a property in that
            // set; the value is written and the file saved in place.
            var properties = (SolidEdge.Framework.Interop.Properties)((SolidEdge.Framework.Interop.PropertySets)doc.Properties).Item(set);
            ((SolidEdge.Framework.Interop.Property)properties.Item(name)).Value = value;
            doc.Save();
            doc.Close(false);
        }

        /// <summary>An assembly of the given files, each placed where it is.</summary>
        public string Assembly(string name, params string[] files)
        {
            // Each file is added as one occurrence, in the order given.
            var doc = (SolidEdge.StandIn.AssemblyDocument)App.Documents.Add("SolidEdge.AssemblyDocument");
            foreach (var file in files)
            {
                doc.Occurrences.AddByFilename(file);
            }
            var path = Path.Combine(Folder, name + ".asm");
            doc.SaveAs(path);
            doc.Close(false);
            return path;
        }

        public DocumentFactory Factory(DocumentType type) => new DocumentFactory(App, type);

        /// <summary>
        /// Both models use the coordinate system named Base, and both geometry and properties are
        /// compared. VolumePercentageTolerance is 1, so a cube made 0.5 percent longer in
        /// CompareTests counts as unchanged. Lengths are reported in millimeters and masses in
        /// kilograms, which the expected strings in PropertiesTests rely on.
        /// </summary>
        public static ComparisonSettings Settings(string reference, string working, DocumentType type)
        {
            return new ComparisonSettings
            {
                ReferenceModel = reference,
                ReferenceDisplayName = Path.GetFileName(reference),
                WorkingModel = working,
                WorkingDisplayName = Path.GetFileName(working),
                CompareGeometry = true,
                CompareProperties = true,
                VolumePercentageTolerance = 1,
                DocumentType = type,
                ReferenceModelCoordinateSystemName = "Base",
                WorkingModelCoordinateSystemName = "Base",
                ReportOptions = new ReportOptions
                {
                    LinearUnits = SolidEdge.Constant.Interop.UnitOfMeasureLengthReadoutConstants.seLengthMillimeter,
                    MassUnits = SolidEdge.Constant.Interop.UnitOfMeasureMassReadoutConstants.seMassKilogram
                }
            };
        }

        /// <summary>
        /// The Ids 1 to 4 are the style ids. Added volume is green, which the Word report test
        /// looks for as shading fill 008000.
        /// </summary>
        public static ComparisonLegend Legend()
        {
            return new ComparisonLegend
            {
                AddedVolume = new ColoredStyle { Id = 1, Name = AppConstants.AddedVolume, IsChecked = true, Color = System.Drawing.Color.Green },
                RemovedVolume = new ColoredStyle { Id = 4, Name = AppConstants.RemovedVolume, IsChecked = true, Color = System.Drawing.Color.White },
                CommonVolume = new ColoredStyle { Id = 2, Name = AppConstants.CommonVolume, IsChecked = true, Color = System.Drawing.Color.Blue },
                TranslatedVolume = new ColoredStyle { Id = 3, Name = AppConstants.TranslatedVolume, IsChecked = true, Color = System.Drawing.Color.Red }
            };
        }

        /// <summary>Volume of the bodies of a result document whose names hold the piece type.</summary>
        public double Volume(string document, string pieceType)
        {
            // The finally block closes the document whether the sum succeeds or throws.
            var doc = App.Documents.Open(document, 8);
            try
            {
                // Bodies are matched by substring, so any name that holds pieceType counts. With
                // no matching body the sum is 0, which the within-tolerance test expects for added
                // and removed volume.
                return ((PartDocument)doc).Models.Cast<Model>().Where(x => x.BodyName.Contains(pieceType)).Sum(x => ((SolidEdge.Geometry.Interop.Body)x.Body).Volume);
            }
            finally
            {
                doc.Close(false);
            }
        }

        public void Dispose()
        {
            // The application quits before the folder is deleted; an IOException from files still
            // held is swallowed and the folder is left in place.
            App.Quit();
            try
            {
                Directory.Delete(Folder, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
