using System;
using System.IO;
using System.Linq;
using SolidEdge.Framework.Interop;
using Xunit;

// The add-in keeps one CAD application for the process, so the tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PartCompareGUI.Tests
{
    /// <summary>The stand-in CAD with the add-in connected to it, as the CAD does at start-up.</summary>
    internal static class Host
    {
        static Host()
        {
            Folder = Path.Combine(Path.GetTempPath(), "PartCompareGUITests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Folder);
            Cad = new SolidEdge.StandIn.Application();
            new PartCompare.GUI.AddIn().OnConnection(Cad, SeConnectMode.seConnectAtStartup, new SolidEdge.StandIn.AddIn());
        }

        public static SolidEdge.StandIn.Application Cad { get; }

        public static string Folder { get; }

        /// <summary>Saves a part of blocks, each x0 y0 z0 x1 y1 z1 in meters, and leaves it open.</summary>
        public static string OpenPart(string name, params double[][] blocks)
        {
            var part = (SolidEdge.StandIn.PartDocument)Cad.Documents.Add("SolidEdge.PartDocument");
            var models = (SolidEdge.StandIn.Models)part.Models;
            foreach (var block in blocks)
            {
                models.AddBlock("Block" + models.Count, block.Take(3).ToArray(), block.Skip(3).ToArray());
            }
            var path = Path.Combine(Folder, name + ".par");
            part.SaveAs(path);
            return path;
        }
    }
}
