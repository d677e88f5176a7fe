/*
 * Produces a 3D PDF report by opening the comparison result model in Solid Edge and saving it to
 * the requested path. GenerateReport refuses to run unless 3D views are shown and at least one
 * volume type is checked. It then copies the result model into the temp folder under a combined
 * name and loads that copy visibly. SaveReport saves the loaded document to a temp file with the
 * target's extension, closes it and copies the file over the target.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;
using PartCompare.Utils;
using SolidEdge.Framework.Interop;
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;

namespace PartCompare.Application.Reports
{
    [Description("3D PDF")]
    public class PDF3DReport : BaseReport
    {
        private SolidEdgeDocument _reportDocument;

        public override void Open(string path)
        {
            System.Diagnostics.Process.Start(path);
        }

        protected override async Task GenerateReport(ReportModel model, string path)
        {
            if ((!model.Show3DViews) ||
                !(model.Result.Legend.AddedVolume.IsChecked
                  || model.Result.Legend.RemovedVolume.IsChecked
                  || model.Result.Legend.CommonVolume.IsChecked))
                throw new NoGeometryTypeIsSelectedException();

            var partNm1 = Path.GetFileNameWithoutExtension(model.Result.Settings.ReferenceModel);
            var partNm2 = Path.GetFileNameWithoutExtension(model.Result.Settings.WorkingModel);
            var extension = Path.GetExtension(model.Result.ResultModel);
            // Example: reference Bracket.par, working Bracket_v2.par and a .par result give
            // Bracket_Bracket_v2_ plus the comparison suffix plus .par.
            var fileName = partNm1 + "_" + partNm2 + "_" + AppConstants.ComparisonSuffix + extension;
            var filePath = PathHelper.GetTmpFolder();
            var newPath = Path.Combine(filePath, fileName);
            // Any earlier copy with this name is removed first, so the load opens this run's
            // result.
            if (File.Exists(newPath))
            {
                File.Delete(newPath);
            }
            File.Copy(model.Result.ResultModel, newPath, true);

            _reportDocument = await Task.Factory.StartNew(() =>
            {
                return DocumentManager.LoadSolidEdgeDocument(newPath, pinned: false, hidden: false, bReadOnly: false);
            });
        }

        protected override async Task SaveReport(string path)
        {
            var tempPath = PathHelper.GetTmpFilename(System.IO.Path.GetExtension(path));
            await Task.Factory.StartNew(() =>
            {
                try
                {
                    _reportDocument.SaveAs(tempPath,
                        Type.Missing,
                        true,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing);
                }
                finally
                {
                    _reportDocument.Close(Type.Missing, Type.Missing, Type.Missing);
                }
            });

            // If the save left no temp file, the target path is left untouched and no error is
            // raised.
            if (File.Exists(tempPath))
            {
                File.Copy(tempPath, path, true);
            }
        }
    }
}
