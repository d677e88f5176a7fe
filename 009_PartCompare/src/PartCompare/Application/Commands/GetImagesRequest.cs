/*
 * Renders standard views of a document into bitmaps for a report. A fixed table gives each common
 * view a name, three rotation values and a zoom. For each view the report options enable, the
 * caller's ImageGenerator writes an image to a random temporary path. The handler then loads that
 * file into a Bitmap keyed by the view. Any error is logged, and the views gathered up to that
 * point are returned.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Entities;
using PartCompare.Utils;

namespace PartCompare.Application.Commands
{
    internal class GetImagesRequest: BasePlotRequest
    {
        public Action<string, string, float, float, float, float> ImageGenerator { get; set; }

    }

    internal class GetImagesRequestHandler : IRequestHandler<GetImagesRequest, Dictionary<CommonViews, Bitmap>>
    {
        /// <summary>
        /// The values go unchanged to the image generator; in every entry Ry is 0 and the zoom is
        /// 1, so views differ only by Rx and Rz.
        /// </summary>
        private readonly Dictionary<CommonViews, NamedImageParameters> _viewParameters = new Dictionary<CommonViews, NamedImageParameters>
        {
            { CommonViews.ISO, new NamedImageParameters(AppConstants.GetCommonViewsRequest_iso, -60f, 0f, -45f, 1f) },
            { CommonViews.FrontView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_front, -90f, 0f, 0f, 1f) },
            { CommonViews.BackView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_back, -90f, 0f, 180f, 1f) },
            { CommonViews.LeftSideView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_left, -90f, 0f, 90f, 1f) },
            { CommonViews.RightSideView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_right, -90f, 0f, -90f, 1f) },
            { CommonViews.TopView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_top, 0f, 0f, 0f, 1f) },
            { CommonViews.BottomView, new NamedImageParameters(AppConstants.GetCommonViewsRequest_bottom, -180f, 0f, 0f, 1f) }
        };

        public bool CanHandle(GetImagesRequest request)
        {
            // The image generator itself is not checked here.
            return request != null &&
                   !string.IsNullOrEmpty(request.DocumentPath) &&
                   File.Exists(request.DocumentPath) &&
                   request.ReportOptions != null;
        }

        public async Task<Dictionary<CommonViews, Bitmap>> Handle(GetImagesRequest request, CancellationToken cancellationToken = default)
        {
            var views = new Dictionary<CommonViews, Bitmap>();
            // The first exception ends the loop, so the caller receives a partial dictionary and
            // sees no error.
            try
            {
                foreach (var viewEntry in _viewParameters)
                {
                    if (ShouldProcessView(viewEntry.Key, request.ReportOptions))
                    {
                        // A random file name per view keeps images from different views and calls
                        // apart; this handler never deletes the files.
                        var imagePath = Path.Combine(PathHelper.GetTmpFolder(), Path.GetRandomFileName() + AppConstants.HTMLReport_BmpImageExtension);
                        request.ImageGenerator(imagePath, viewEntry.Value.Name, viewEntry.Value.Rx, viewEntry.Value.Ry, viewEntry.Value.Rz, viewEntry.Value.Zoom);
                        // A Bitmap built from a file keeps that file open until the bitmap is
                        // disposed, so the caller owns these bitmaps and must dispose them.
                        views.Add(viewEntry.Key, new Bitmap(imagePath));
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }

            return await Task.FromResult(views);
        }

        /// <summary>
        /// ISO has no option and falls to the default, so it is rendered on every call, as is any
        /// view not listed here.
        /// </summary>
        private bool ShouldProcessView(CommonViews viewType, ReportOptions options)
        {
            switch (viewType)
            {
                case CommonViews.FrontView:
                    return options.FrontView;
                case CommonViews.TopView:
                    return options.TopView;
                case CommonViews.LeftSideView:
                    return options.LeftSideView;
                case CommonViews.BackView:
                    return options.BackView;
                case CommonViews.BottomView:
                    return options.BottomView;
                case CommonViews.RightSideView:
                    return options.RightSideView;
                default:
                    return true;
            }
        }

        private class NamedImageParameters
        {
            public NamedImageParameters(string name, float fRx, float fRy, float fRz, float fZoom)
            {
                Name = name;
                Rx = fRx;
                Ry = fRy;
                Rz = fRz;
                Zoom = fZoom;
            }

            public string Name { get; set; }
            public float Rx { get; set; }
            public float Ry { get; set; }
            public float Rz { get; set; }
            public float Zoom { get; set; }
        }
    }
}
