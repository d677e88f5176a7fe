/*
 * Runs a part or assembly comparison by sending sub-requests through BridgeCQRS and collecting
 * their output in one ComparisonResult. The document type in the settings decides whether an
 * assembly request or a volume request is built. When a handler accepts it, that request produces
 * the result, and a ChangeStateCommand then runs on the result model with the legend and the
 * overlapped bodies. One GetDocumentPropertiesRequest is then sent twice, first for the reference
 * model and then for the working model, to fill the result's property fields. Cancellation is
 * checked between stages, and a cancelled run returns whatever result exists at that point.
 */
using System;
using System.Threading.Tasks;
using System.Threading;
using PartCompare.Domain.Entities;
using PartCompare.Application.Documents;
using PartCompare.Application.Reports;
using PartCompare.Utils;


namespace PartCompare.Application.Commands
{
    public class ComparisonRequestHandler : IRequestHandler<ComparisonRequest, ComparisonResult>
    {
        /// <summary>
        /// Only the factory, legend and settings are checked here; ReportOptions, the progress
        /// reporter and the trees may be null.
        /// </summary>
        public bool CanHandle(ComparisonRequest request)
        {
            return request.DocumentFactory != null && request.Legend != null && request.Settings != null;
        }

        public async Task<ComparisonResult> Handle(ComparisonRequest request, CancellationToken cancellationToken = default)
        {
            DocumentFactory factory = request.DocumentFactory;

            var progressReporter = request.ProgressReporter;

            BaseGeometryRequest compareRequest;

            // Every document type other than AssemblyDocument takes the volume path, and only the
            // assembly request receives the reference and modified trees.
            if (request.Settings.DocumentType == Domain.Enumerations.DocumentType.AssemblyDocument)
            {
                compareRequest = new CompareAssemblyRequest() { Factory = factory, Settings = request.Settings, ProgressNotifier = progressReporter, refTree = request.refTree, modTree = request.modTree };
                // The throw happens only when geometry comparison is requested and no handler
                // accepts the request; with CompareGeometry off, an unhandled request just skips
                // the geometry stage below.
                if (request.Settings.CompareGeometry && !BridgeCQRS.CanHandle<ComparisonResult>(compareRequest))
                {
                    throw new InvalidOperationException("The Compare Assemblies cannot be performed.");
                }
            }
            else
            {
                compareRequest = new CompareVolumeRequest() { Factory = factory, Settings = request.Settings, ProgressNotifier = progressReporter };
                if (request.Settings.CompareGeometry && !BridgeCQRS.CanHandle<ComparisonResult>(compareRequest))
                {
                    throw new InvalidOperationException("The Compare Volume cannot be performed.");
                }
            }

            // This default result lets properties and the legend still be filled when the geometry
            // stage is skipped, and it is what a cancellation before sending returns.
            ComparisonResult comparisonResult = new ComparisonResult(request.Settings);
            if (BridgeCQRS.CanHandle<ComparisonResult>(compareRequest))
            {
                if (cancellationToken.IsCancellationRequested) return comparisonResult;

                comparisonResult = await BridgeCQRS.Send<ComparisonResult>(compareRequest, cancellationToken); // comparison startet

                // A null result is tolerated only when cancellation was requested, and in that
                // case null itself goes back to the caller.
                if (comparisonResult == null)
                {
                    if (cancellationToken.IsCancellationRequested)
                        return comparisonResult;

                    throw new ApplicationException("Compare Volume Result could not be empty without exception!");
                }

                if (cancellationToken.IsCancellationRequested) return comparisonResult;

                // The state change works on the result model path produced by the geometry stage,
                // and its bool outcome is ignored.
                var changeStateCommand = new ChangeStateCommand() { Factory = factory, Legend = request.Legend, DocumentPath = comparisonResult.ResultModel, OverlapedBodies = comparisonResult.OverlapedBodies };
                if (BridgeCQRS.CanHandle<bool>(changeStateCommand)) await BridgeCQRS.Send<bool>(changeStateCommand, cancellationToken);
            }

            if (cancellationToken.IsCancellationRequested) return comparisonResult;

            // This single request object is reused for both models; only DocumentPath and, with
            // alignment, CoordinateSystemIndex change between the two sends.
            var comparePropertiesRequest = new GetDocumentPropertiesRequest()
            {
                ReportOptions = request.ReportOptions,
                DocumentFactory = factory,
                IsAlignmentEnabled = request.Settings.IsAlignmentEnabled
            };
			
            if (cancellationToken.IsCancellationRequested) return comparisonResult;

            comparePropertiesRequest.DocumentPath = request.Settings.ReferenceModel;

            // Without alignment the index is never set and keeps the int default of 0.
            if (comparePropertiesRequest.IsAlignmentEnabled)
            {
                comparePropertiesRequest.CoordinateSystemIndex = request.Settings.ReferenceModelCoordinateSystemIndex;
            }

            // If no handler accepts the request, for example because the file is missing,
            // ReferenceModelProperties keeps its value from the geometry result or default.
            if (BridgeCQRS.CanHandle<DocumentProperties>(comparePropertiesRequest) && !cancellationToken.IsCancellationRequested)
            {
                // get properties for the reference model
                progressReporter?.Report(new CommandProgress(AppConstants.MaxComparisonSteps, AppConstants.ComparisonStep5, string.Format(AppConstants.CompareWorkingWithReference, PathHelper.GetFilename(request.Settings.ReferenceModel), PathHelper.GetFilename(request.Settings.WorkingModel))));
                comparisonResult.ReferenceModelProperties = await BridgeCQRS.Send<DocumentProperties>(comparePropertiesRequest, cancellationToken);
            }

            if (cancellationToken.IsCancellationRequested) return comparisonResult;

            // get properties for working model
            comparePropertiesRequest.DocumentPath = request.Settings.WorkingModel;

            if (comparePropertiesRequest.IsAlignmentEnabled)
            {
                comparePropertiesRequest.CoordinateSystemIndex = request.Settings.WorkingModelCoordinateSystemIndex;
            }

            if (BridgeCQRS.CanHandle<DocumentProperties>(comparePropertiesRequest) && !cancellationToken.IsCancellationRequested)
            {
                // The message text is the same as in step 5; only the step constant differs.
                progressReporter?.Report(new CommandProgress(AppConstants.MaxComparisonSteps, AppConstants.ComparisonStep6, string.Format(AppConstants.CompareWorkingWithReference, PathHelper.GetFilename(request.Settings.ReferenceModel), PathHelper.GetFilename(request.Settings.WorkingModel))));
                comparisonResult.WorkingModelProperties = await BridgeCQRS.Send<DocumentProperties>(comparePropertiesRequest, cancellationToken);
            }

            if (cancellationToken.IsCancellationRequested) return comparisonResult;

            // The legend is attached only when the run finishes without cancellation.
            comparisonResult.Legend = request.Legend;

            return comparisonResult;
        }
    }


}
