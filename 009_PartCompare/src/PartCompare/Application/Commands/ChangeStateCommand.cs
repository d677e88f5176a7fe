/*
 * Opens a comparison document, gives each body the face style of its legend entry, shows or hides
 * it, then saves. Handle walks the document's models and matches each body name against the legend
 * names by substring. It applies the entry's style and takes visibility from the entry's check
 * state. A removed body is also hidden while the added volume is shown if its reference-key byte
 * is listed in OverlapedBodies. Handle uses Factory, Legend and its entries without further
 * checks, so the conditions in CanHandle are its preconditions. It returns true after saving, and
 * false on cancellation or on any exception, which is logged.
 */
using PartCompare.Application;
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace PartCompare.Application.Commands
{
    public class ChangeStateCommand : IRequest<bool> {
        public DocumentFactory Factory { get; set; }
        public string DocumentPath { get; set; }
        /// <summary>
        /// Bytes compared against index 1 of removed bodies' reference keys. Starts empty so
        /// Contains always has a set to search.
        /// </summary>
        public HashSet<byte> OverlapedBodies { get; set; } = new HashSet<byte>();
        public ComparisonLegend Legend { get; set; }

    }
    public class ChangeStateCommandHandler : IRequestHandler<ChangeStateCommand, bool>
    {
        /// <summary>
        /// Rejects requests with no path, no factory, no legend, or no added, removed or common
        /// entry.
        /// </summary>
        public bool CanHandle(ChangeStateCommand request)
        {
            if (string.IsNullOrEmpty(request.DocumentPath))
                return false;
            if (request.Factory == null)
                return false;
            if (request == null || request.Legend == null || request.Legend.AddedVolume == null || request.Legend.RemovedVolume == null || request.Legend.CommonVolume == null)
                return false;
            return true;
        }
        public async Task<bool> Handle(ChangeStateCommand request, System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken))
        {
            // An already cancelled token returns false before any document is opened.
            if (cancellationToken.IsCancellationRequested)
                return false;
            // The using block disposes the loaded document whether Handle returns normally, is
            // cancelled or fails.
            using (var document = request.Factory.LoadDocument(request.DocumentPath, false))
            {
                SolidEdge.Geometry.Interop.Body body = null;
                SolidEdge.Framework.Interop.FaceStyle faceStyle = null;
                try
                {
                    // Deferred query over the face styles; GetStyleById enumerates it again on
                    // each call.
                    var styles = document.FaceStyles.OfType<SolidEdge.Framework.Interop.FaceStyle>();

                    foreach (SolidEdge.Part.Interop.Model item in document.Models)
                    {
                        if (cancellationToken.IsCancellationRequested)
                            throw new TaskCanceledException();

                        body = item.Body as SolidEdge.Geometry.Interop.Body;
                        var name = item.BodyName;
                        // Matching order is added, common, removed, translated, so a name
                        // containing several legend names takes the first match. A body that
                        // matches none keeps its style and visibility.
                        if (name.Contains(request.Legend.AddedVolume.Name))
                        {
                            // An unknown id falls back to the first style in the document rather
                            // than failing.
                            faceStyle = GetStyleById(styles, request.Legend.AddedVolume.Id);
                            SetFacesStyle(ref faceStyle, ref body);
                            body.Visible = request.Legend.AddedVolume.IsChecked;
                        }
                        else if (name.Contains(request.Legend.CommonVolume.Name))
                        {
                            faceStyle = GetStyleById(styles, request.Legend.CommonVolume.Id);
                            SetFacesStyle(ref faceStyle, ref body);
                            body.Visible = request.Legend.CommonVolume.IsChecked;
                        }
                        else if (name.Contains(request.Legend.RemovedVolume.Name))
                        {
                            // First throws if no style has the glass id; the general catch then
                            // logs it and returns false without saving.
                            faceStyle = document.FaceStyles.OfType<SolidEdge.Framework.Interop.FaceStyle>().First(x => x.StyleID == AppConstants.GlassStyleId);
                            SetFacesStyle(ref faceStyle, ref body);

                            object placeholder = 0;
                            // Starts as an empty byte array; GetReferenceKey replaces it with the
                            // body's key.
                            Array customKey = Array.CreateInstance(typeof(byte), 0);
                            body.GetReferenceKey(ref customKey, out placeholder);
                            // Example: added checked and key byte 5 listed in OverlapedBodies
                            // hides the body even when removed is checked; otherwise the removed
                            // checkbox decides.
                            if (request.Legend.AddedVolume.IsChecked && request.OverlapedBodies.Contains((byte)customKey.GetValue(1)))
                            {
                                body.Visible = false;
                            }
                            else
                            {
                                body.Visible = request.Legend.RemovedVolume.IsChecked;
                            }
                        }
                        else if (name.Contains(request.Legend.TranslatedVolume.Name))
                        {
                            // Translated bodies are only restyled; their visibility is left as it
                            // was.
                            faceStyle = document.FaceStyles.OfType<SolidEdge.Framework.Interop.FaceStyle>().First(x => x.StyleID == AppConstants.TranslatedFaceStyleId);
                            SetFacesStyle(ref faceStyle, ref body);
                        }
                    }
                    // Reached only after every model has been processed, so a cancelled or failed
                    // run leaves the file unsaved.
                    document.Save();
                    return await Task.FromResult(true);
                }
                catch (TaskCanceledException)
                {
                    return await Task.FromResult(false);
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                    return await Task.FromResult(false);
                }
                finally
                {
                    body = null;
                    faceStyle = null;
                }

            }

           
        }

        /// <summary>
        /// Returns the style with the id, else the first style, else null when there are no styles.
        /// </summary>
        private SolidEdge.Framework.Interop.FaceStyle GetStyleById(IEnumerable<SolidEdge.Framework.Interop.FaceStyle> faceStyles, int id)
        {
            var style = faceStyles.FirstOrDefault(x => x.StyleID == id);
            return (style == null) ? faceStyles.FirstOrDefault() : style;
        }
        private void SetFacesStyle(ref SolidEdge.Framework.Interop.FaceStyle faceStyle, ref SolidEdge.Geometry.Interop.Body body)
        {
            // Gathers every face of the body through the query-all topology so one SetFacesStyle
            // call restyles the whole body.
            Array faces = ((SolidEdge.Geometry.Interop.Faces)body[SolidEdge.Geometry.Interop.FeatureTopologyQueryTypeConstants.igQueryAll]).Cast<SolidEdge.Geometry.Interop.Face>().ToArray();
            body.SetFacesStyle(faces.Length, ref faces, faceStyle);
        }
    }
}
