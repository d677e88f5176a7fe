/*
 * Reads the properties of one model document for the report, working on a temporary copy of the
 * file. The copy is opened next to a newly created document. DocumentProperties.Create then
 * computes the values in the report's linear and mass units, against a coordinate system when
 * alignment is enabled. Both documents are unloaded in a finally block, so they are released even
 * when Create throws.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using SolidEdge.Part.Interop;
using PartCompare.Utils;
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace PartCompare.Application.Commands
{
    public class GetDocumentPropertiesRequest : IRequest<DocumentProperties>
    {
        public string DocumentPath { get; set; }
        public ReportOptions ReportOptions { get; set; }
        public DocumentFactory DocumentFactory { get; set; }
        public bool IsAlignmentEnabled { get; set; }
        public int CoordinateSystemIndex { get; set; }
    }

    public class GetDocumentPropertiesRequestHandler : IRequestHandler<GetDocumentPropertiesRequest, DocumentProperties>
    {
        public bool CanHandle(GetDocumentPropertiesRequest request)
        {
            // The path must point to an existing file at the time of the check, and both the
            // factory and ReportOptions must be set.
            return !string.IsNullOrEmpty(request.DocumentPath) && File.Exists(request.DocumentPath) && request.DocumentFactory != null && request.ReportOptions != null ;
        }

        public async Task<DocumentProperties> Handle(GetDocumentPropertiesRequest request, CancellationToken cancellationToken = default)
        {
            DocumentProperties comparePropertiesDetails = null;

            // The temporary copy is what gets loaded, so the document at the original path is
            // never opened here.
            string tmpDocumentFullName = DocumentManager.CreateCopy(request.DocumentPath);

            using (var outputDocument = request.DocumentFactory.CreateDocument(false))
            {
                using (var referenceDocument = request.DocumentFactory.LoadDocument(tmpDocumentFullName, false))
                {
                    try
                    {
                        // Any exception from Create propagates to the caller after both documents
                        // are unloaded in the finally block.
                        comparePropertiesDetails = DocumentProperties.Create(referenceDocument, outputDocument, request.ReportOptions.LinearUnits, request.ReportOptions.MassUnits, request.IsAlignmentEnabled, request.CoordinateSystemIndex);
                    }
                    finally
                    {
                        // Unloading by FullName happens before the using blocks dispose the
                        // document objects.
                        DocumentManager.UnloadSolidEdgeDocument(outputDocument.FullName);
                        DocumentManager.UnloadSolidEdgeDocument(referenceDocument.FullName);
                    }
                }
            }
			
            return await Task.FromResult(comparePropertiesDetails);
        }
    }
}
