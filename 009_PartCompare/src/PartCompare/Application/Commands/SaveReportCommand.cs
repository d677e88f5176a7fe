/*
 * Saves a finished report with a chosen exporter and then releases its view bitmaps.
 * GetReportExporters finds exporter types by reflection and creates one instance of each. The
 * handler checks that the target file is not locked by another process and then calls SaveAsync.
 * Failures become false, except two exception types that are rethrown. The bitmaps are disposed in
 * a finally block whatever the outcome.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using PartCompare.Application.Reports;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;

namespace PartCompare.Application.Commands
{
    public class SaveReportCommand : IRequest<bool>
    {
        public BaseReport Exporter { get; set; }

        public ReportModel ReportModel { get; set; }

        public string Path { get; set; }


        /// <summary>
        /// Only direct subclasses of BaseReport that carry a DescriptionAttribute are taken, each
        /// keyed by the attribute's first argument. Each call creates new instances through a
        /// parameterless constructor, and two types with the same description make ToDictionary
        /// throw.
        /// </summary>
        public static Dictionary<string, BaseReport> GetReportExporters()
        {
            Type baseType = typeof(BaseReport);
            return baseType.Assembly.GetTypes()
                .Where(t => t.BaseType == baseType && t.CustomAttributes.Any(x => x.AttributeType == typeof(DescriptionAttribute)))
                .ToDictionary(x => x.CustomAttributes.First(a => a.AttributeType == typeof(DescriptionAttribute)).ConstructorArguments.First().Value as string, x => Activator.CreateInstance(x) as BaseReport);
        }

    }

    public class SaveReportCommandHandler : IRequestHandler<SaveReportCommand, bool>
    {
        public bool CanHandle(SaveReportCommand request)
        {
            return request != null && request.Exporter != null && !string.IsNullOrEmpty(request.Path);
        }

        public async Task<bool> Handle(SaveReportCommand request, CancellationToken cancellationToken = default)
        {
            try
            {
                // An existing file that cannot be opened exclusively is reported as locked before
                // any export work starts.
                if (IsFileLocked(request.Path))
                {
                    throw new ReportFileIsLockedException();
                }
                await request.Exporter.SaveAsync(request.ReportModel, request.Path);
            }
            catch (ReportFileIsLockedException)
            {
                // Only these two exception types reach the caller; every other failure, including
                // one from SaveAsync, ends as a false result.
                throw;
            }
            catch (NoGeometryTypeIsSelectedException)
            {
                throw;
            }
            catch
            {
                return await Task.FromResult(false);
            }
            finally
            {
                // clear
                ClearViews(request.ReportModel.ReferenceViews3D);
                ClearViews(request.ReportModel.WorkingViews3D);
            }
            return await Task.FromResult(true);
        }

        /// <summary>
        /// Opening with FileShare.None throws IOException while another handle is open, which
        /// counts as locked; a missing file counts as unlocked. Other exceptions, such as access
        /// denied, propagate and Handle turns them into false.
        /// </summary>
        private bool IsFileLocked(string path)
        {
            if (!File.Exists(path))
            {
                return false;
            }

            FileStream stream = null;

            try
            {
                FileInfo file = new FileInfo(path);
                stream = file.Open(FileMode.Open, FileAccess.Read, FileShare.None);
            }
            catch (IOException)
            {
                return true;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
            return false;
        }
        /// <summary>
        /// Disposes every bitmap and then empties the dictionary, so a second call finds nothing to
        /// do; null or empty dictionaries are skipped.
        /// </summary>
        private void ClearViews(Dictionary<CommonViews, Bitmap> views)
        {
            if (views != null && views.Any())
            {
                views.ToList().ForEach(x =>
                {
                    x.Value.Dispose();
                });
                views.Clear();
            }
        }
    }

}
