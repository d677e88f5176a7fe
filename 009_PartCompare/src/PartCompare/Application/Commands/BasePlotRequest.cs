/*
 * Carries the factory, report options and document path for a request whose answer maps common
 * views to bitmap images.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using System.Collections.Generic;
using System.Drawing;

namespace PartCompare.Application.Commands
{
    public class BasePlotRequest : IRequest<Dictionary<CommonViews, Bitmap>>
    {
        public DocumentFactory Factory { get; set; }
        public ReportOptions ReportOptions { get; set; }
        public string DocumentPath { get; set; }
    }
}
