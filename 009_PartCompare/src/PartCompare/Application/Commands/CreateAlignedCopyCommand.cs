/*
 * Produces a copy of a part document and returns the copy's full name, optionally aligned to one
 * of the source's coordinate systems and/or merged into a single body. When neither option is set,
 * it makes a plain file copy. Otherwise it creates a new document and inserts the source as a
 * copied part. It then runs the caller's hook and commits the new document.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Utils;
using SolidEdge.Part.Interop;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace PartCompare.Application.Commands
{
    public class CreateAlignedCopyCommand : IRequest<string>
    {
        public string DocumentFullName { get; set; }
        public bool IsAlignmentEnabled { get; set; }
        public int CoordinateSystemIndex { get; set; }
        public bool MergeIntoSingleBody { get; set; }
        /// <summary>
        /// Receives the output document after the copied part is inserted and the source is closed,
        /// just before Commit.
        /// </summary>
        public Action<ISEDocument> BeforeSaveAction { get; set; }
        public DocumentFactory Factory { get; set; }
    }

    public class CreateAlignedCopyCommandHandler : IRequestHandler<CreateAlignedCopyCommand, string>
    {
        public bool CanHandle(CreateAlignedCopyCommand request)
        {
            // Requires a non-empty path, and a non-negative coordinate system index only when
            // alignment is enabled; Factory is not checked.
            return !string.IsNullOrEmpty(request.DocumentFullName) && ((request.IsAlignmentEnabled && request.CoordinateSystemIndex >= 0) || !request.IsAlignmentEnabled);
        }

        public async Task<string> Handle(CreateAlignedCopyCommand request, CancellationToken cancellationToken = default)
        {
            if (!request.IsAlignmentEnabled && !request.MergeIntoSingleBody)
                return DocumentManager.CreateCopy(request.DocumentFullName);

            // Both documents are created with false as their only argument.
            using (var outputDocument = request.Factory.CreateDocument(false))
            {
                // The source is loaded only to read its coordinate system, and it is closed
                // without saving before the hook runs.
                using (var referenceDocument = request.Factory.LoadDocument(request.DocumentFullName, false))
                {
                    if (request.IsAlignmentEnabled)
                    {
                        CoordinateSystem sys = referenceDocument.CoordinateSystems.Item(request.CoordinateSystemIndex);
                        // The source coordinate system's transformation matrix recreates an equal
                        // coordinate system in the output, which is passed as the copy's
                        // placement.
                        Array transformation = MatrixHelper.GetTransformation(ref sys);
                        CoordinateSystem cs = outputDocument.CoordinateSystems.AddByMatrix(ref transformation);
                        outputDocument.AddCopiedPartEx(request.DocumentFullName, cs, request.MergeIntoSingleBody, true);
                    }
                    else
                    {
                        outputDocument.AddCopiedPartEx(request.DocumentFullName, null, request.MergeIntoSingleBody, true);
                    }

                    // close document
                    referenceDocument.Close(false);
                }

                request.BeforeSaveAction?.Invoke(outputDocument);

                outputDocument.Commit();

                // FullName is read while the output document is still open, before the using block
                // disposes it.
                return await Task.FromResult(outputDocument.FullName);
            }
        }
    }
 }
