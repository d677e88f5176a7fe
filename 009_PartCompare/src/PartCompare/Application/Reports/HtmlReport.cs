/*
 * Writes an HTML report as an XSLT transform of the XML-serialized report model, plus side files.
 * GenerateReport stores the model, serializes it into an in-memory XML stream and compiles the
 * transform from an embedded, text-substituted stylesheet. SaveReport uses those fields, so it
 * must follow GenerateReport. Saving creates a files folder beside the output, copies an embedded
 * style file into it, writes each 3D view as a PNG there and then transforms the XML into the
 * output path. Because that last step closes the stream, each generated report can be saved once.
 */
using PartCompare.Domain.Enumerations;
using PartCompare.Utils;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Xsl;

namespace PartCompare.Application.Reports
{
    [Description("HTML")]
    public class HtmlReport : BaseReport
    {
        private MemoryStream _serializedData;
        private XslCompiledTransform _xslt;
        private ReportModel _model;

        protected override async Task GenerateReport(ReportModel model, string path)
        {
            _model = model;
            _serializedData = null;
            _serializedData = await SerializeReport(model);
            _xslt = await GetTransform();
        }

        protected override async Task SaveReport(string path)
        {
            // The side folder sits next to the report file. GetFilesDirectoryName builds such a
            // name: C:\out\Cmp.html gives Cmp followed by the files-directory suffix.
            var filesDirPath = Path.Combine(Path.GetDirectoryName(path), _model.FilesDirectoryName);
            if (!Directory.Exists(filesDirPath))
            {
                Directory.CreateDirectory(filesDirPath);
            }
            WriteTemplate(filesDirPath);
            Write3DViews(filesDirPath);
            WriteData(path);
            await Task.FromResult(true);
        }

        public static string GetFilesDirectoryName(string exportPath)
        {
            return Path.GetFileNameWithoutExtension(exportPath) + AppConstants.HTMLReport_FilesDirectorySufix;
        }

        /// <summary>
        /// The stream is closed and cleared even if the transform fails, so a later save without a
        /// new GenerateReport has no data.
        /// </summary>
        private void WriteData(string path)
        {
            try
            {
                WriteData(_xslt, path, _serializedData);
            }
            finally
            {
                _serializedData.Close();
                _serializedData = null;
            }
        }

        private void WriteData(XslCompiledTransform xslt, string path, MemoryStream dataStream)
        {
            // FileMode.Create replaces an existing report file.
            using (FileStream fs = File.Open(path, FileMode.Create))
            using (XmlReader dataReader = XmlReader.Create(dataStream))
            using (XmlWriter writer = XmlWriter.Create(fs))
            {
                xslt.Transform(dataReader, writer);
            }
        }

        private async Task<MemoryStream> SerializeReport(ReportModel model)
        {
            var stream = new MemoryStream();
            try
            {
                using (XmlWriter writer = XmlWriter.Create(stream))
                {
                    Type schema = model.GetType();
                    ReportModel data = model;
                    // The serializer is built for the runtime type, so members of a type derived
                    // from ReportModel are written too.
                    XmlSerializer serializer = new XmlSerializer(schema);
                    serializer.Serialize(writer, data);
                }
                // Rewinds so the reader in WriteData starts at the XML root. A failure before this
                // point logs and returns the stream as it stands.
                stream.Seek(0, SeekOrigin.Begin);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }
            return await Task.FromResult(stream);
        }

        private async Task<XslCompiledTransform> GetTransform()
        {
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resource = AppConstants.HTMLReport_TransformTemplateResource;
            string templateText = string.Empty;
            using (Stream stream = executingAssembly.GetManifestResourceStream(resource))
            using (StreamReader reader = new StreamReader(stream))
            {
                templateText = await reader.ReadToEndAsync();
            }

            // Substitution is done on the raw text before the stylesheet is compiled, in the
            // collection's own order, unlike the Word report's longest-key-first order.
            foreach (var template in AppConstants.ReportsTemplateSTRIDs)
            {
                templateText = templateText.Replace(template.Key, template.Value);
            }

            XslCompiledTransform trnsfrm = new XslCompiledTransform();
            using (StringReader reader = new StringReader(templateText))
            using (XmlReader xslReader = XmlReader.Create(reader))
            {
                trnsfrm.Load(xslReader);
            }

            return await Task.FromResult(trnsfrm);
        }

        private void Write3DViews(string path)
        {
            // Views are written only when both sides' view sets exist.
            if (_model == null || _model.ReferenceViews3D == null || _model.WorkingViews3D == null)
            {
                return;
            }

            WriteViews(path, AppConstants.ReportModel_Views3D_Reference, _model.ReferenceViews3D);
            WriteViews(path, AppConstants.ReportModel_Views3D_Result, _model.WorkingViews3D);
        }

        private void WriteViews(string path, string prefix, Dictionary<CommonViews, System.Drawing.Bitmap> views)
        {
            foreach (var view in views)
            {
                // Each view becomes {prefix}_{view name}{image extension}, always encoded as PNG
                // whatever that extension is.
                var viewPath = Path.Combine(path, $"{prefix}_{view.Key}{AppConstants.HTMLReport_ImageExtension}");
                view.Value.Save(viewPath, ImageFormat.Png);
            }
        }

        private void WriteTemplate(string path)
        {
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resource = AppConstants.HTMLReport_StyleResource;

            // The folder is created here too, so the method does not depend on SaveReport having
            // made it.
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            var fileResourcePath = Path.Combine(path, AppConstants.HTMLReport_StyleFilename);
            //Copy html file resource(s) from EXE resource into file(s)
            using (Stream stream = executingAssembly.GetManifestResourceStream(resource))
            using (FileStream fs = File.Open(fileResourcePath, FileMode.Create))
            {
                stream.CopyTo(fs);
            }
        }

        public override void Open(string path)
        {
           System.Diagnostics.Process.Start(path);
        }
    }
}
