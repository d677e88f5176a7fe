using System;
using System.IO;
using SolidEdge.Framework.Interop;

namespace PartCompareHost
{
    /// <summary>
    /// Does the CAD's part for the compare add-in, and no more: the stand-in CAD with two open part
    /// documents, then the add-in is connected, its environment set up and its command run as the CAD
    /// would, and it is disconnected once the compare form has closed.
    /// </summary>
    internal static class Program
    {
        private const int CompareCommand = 101010;
        /// <summary>The environment the stand-in CAD connects the add-in to (any id the CAD chooses).</summary>
        private const string PartEnvironment = "{3BDB50F3-03D1-4C30-B40E-CF8DF922B546}";

        [STAThread]
        private static void Main()
        {
            System.Windows.Forms.Application.EnableVisualStyles();

            var folder = Path.Combine(Path.GetTempPath(), "PartCompareHost");
            Directory.CreateDirectory(folder);

            var cad = new SolidEdge.StandIn.Application { Visible = true };
            OpenPart(cad, Path.Combine(folder, "Bracket.par"), new[] { 0, 0, 0, 0.1, 0.06, 0.02 }, new[] { 0, 0, 0.02, 0.02, 0.06, 0.08 });
            OpenPart(cad, Path.Combine(folder, "Bracket_rev2.par"), new[] { 0, 0, 0, 0.12, 0.06, 0.02 }, new[] { 0, 0.01, 0.02, 0.02, 0.05, 0.08 });

            var host = new SolidEdge.StandIn.AddIn();
            var addIn = new PartCompare.GUI.AddIn();

            addIn.OnConnection(cad, SeConnectMode.seConnectAtStartup, host);
            addIn.OnConnectToEnvironment(PartEnvironment, cad.ActiveDocument, true);
            // The button click: the CAD sends OnCommand to the add-in's advised event sink.
            host.RunCommand(CompareCommand);
            addIn.OnDisconnection(SeDisconnectMode.seDisconnectAtShutdown);

            cad.Quit();
        }

        /// <summary>Saves a part made of blocks (x0 y0 z0 x1 y1 z1 in meters) and leaves it open.</summary>
        private static void OpenPart(SolidEdge.StandIn.Application cad, string path, params double[][] blocks)
        {
            var doc = (SolidEdge.StandIn.PartDocument)cad.Documents.Add("SolidEdge.PartDocument");
            var models = (SolidEdge.StandIn.Models)doc.Models;

            for (int i = 0; i < blocks.Length; i++)
            {
                models.AddBlock("Body" + (i + 1), new[] { blocks[i][0], blocks[i][1], blocks[i][2] }, new[] { blocks[i][3], blocks[i][4], blocks[i][5] });
            }

            doc.SaveAs(path);
        }
    }
}
