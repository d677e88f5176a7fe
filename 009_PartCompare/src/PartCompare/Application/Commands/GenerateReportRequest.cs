/*
 * Builds the ReportModel that report exporters consume. For any exporter other than PDF3DReport,
 * including a null exporter, it sends two image requests through BridgeCQRS, one for the reference
 * model and one for the comparison result model. It stores the bitmaps returned for each view in
 * the model. For PDF3DReport it returns a model holding only the comparison result and the path.
 * ModelType picks the image generator and document path for each image request.
 */
using PartCompare.Domain.Entities;
using System.Drawing;
using System.Threading;
using System.Threading.Tasks;
using PartCompare.Application.Documents;
using PartCompare.Domain.Enumerations;
using System.Collections.Generic;
using PartCompare.Application.Reports;
using System;

namespace PartCompare.Application.Commands
{
    public class GenerateReportRequest : IRequest<ReportModel>
    {
        public DocumentFactory Factory { get; set; }
        public string Path { get; set; }
        public ComparisonResult Result { get; set; }
        public BaseReport Exporter { get; set; }
        /// <summary>
        /// GetImagesRequestHandler calls these with the image file path, the view name, three
        /// rotation values and a zoom factor.
        /// </summary>
        public Action<string, string, float, float, float, float> ReferenceImageGenerator { get; set; }
        public Action<string, string, float, float, float, float> ResultImageGenerator { get; set; }
    }
    public class GenerateReportRequestHandler : IRequestHandler<GenerateReportRequest, ReportModel>
    {
        private enum ModelType
        {
            Reference,
            Working,
            Result
        }

        public bool CanHandle(GenerateReportRequest request)
        {
            // Only the result and the output path are checked; the factory and image generators
            // are not.
            return request.Result != null && !string.IsNullOrEmpty(request.Path);
        }

        public async Task<ReportModel> Handle(GenerateReportRequest request, CancellationToken cancellationToken = default)
        {
            // Generate images (image requests) named views only if Exporter is not PDF3DReport
            if (request.Exporter == null || !(request.Exporter is PDF3DReport))
            {
                var referenceCommonViewsRequest = FormPlotRequest(request, ModelType.Reference);
                // Both image requests are sent without the cancellation token, so they run to
                // completion even if cancellation is requested.
                var referenceCommonViews = await BridgeCQRS.Send<Dictionary<CommonViews, Bitmap>>(referenceCommonViewsRequest);

                var resultCommonViewsRequest = FormPlotRequest(request, ModelType.Result);
                var resultCommonViews = await BridgeCQRS.Send<Dictionary<CommonViews, Bitmap>>(resultCommonViewsRequest);

                return await Task.FromResult(new ReportModel(request.Result, request.Path, referenceCommonViews, resultCommonViews));
            }

            // PDF 3D Report only needs the base model, no image requests
            
            return await Task.FromResult(new ReportModel(request.Result, request.Path));
        }

        /// <summary>
        /// Reference selects the reference generator and the reference model path; every other
        /// ModelType value selects the result generator and the ResultModel path.
        /// </summary>
        private BasePlotRequest FormPlotRequest(GenerateReportRequest request, ModelType modelType)
        {
            return new GetImagesRequest()
            {
                ImageGenerator = modelType == ModelType.Reference ? request.ReferenceImageGenerator : request.ResultImageGenerator, //Pass the right image generator
                Factory = request.Factory,
                ReportOptions = request.Result.Settings.ReportOptions,
                DocumentPath = modelType == ModelType.Reference ? request.Result.Settings.ReferenceModel : request.Result.ResultModel
            };
        }
    }
}
