/*
 * Compares two assemblies geometrically and builds a result part whose bodies are tagged as
 * common, removed, added or translated. Each assembly is flattened by recursion into a dictionary
 * of leaf part occurrences, keyed by their tree path and carrying an accumulated placement matrix
 * and geometric version. The two dictionaries are merged by key into pairs, optionally re-based on
 * a chosen root coordinate system, and each pair is then classified. Identical or merely moved
 * parts are copied straight into the result, and parts present on only one side are copied as
 * removed or added. Differing parts are copied into a scratch part, where intersect and subtract
 * features split them before their pieces are transferred. Finally, faces of removed and common
 * bodies are grouped and overlapping removed/added boxes are collected for the returned result.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using PartCompare.Application.Documents;
using PartCompare.Application.Identity;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Utils;
using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.Geometry.Interop;
using SolidEdge.Part.Interop;


namespace PartCompare.Application.Commands
{
    public class CompareAssemblyRequestHandler : IRequestHandler<CompareAssemblyRequest, ComparisonResult>
    {
        /// <summary>
        /// One leaf part occurrence: the opened part or sheet-metal document, its placement matrix
        /// expressed in top-level assembly coordinates, and the document's geometric version, which
        /// is used to detect unchanged files.
        /// </summary>
        private class DocNode
        {
            public SolidEdgeDocument Document { get; set; }
            public Array Matrix { get; set; }
            /// <summary>
            /// Evaluated on every access. It is null for any document that is neither a part nor a
            /// sheet-metal document, and the pair validity checks treat that null as invalid.
            /// </summary>
            public Models Models { get { return GetModels(); } }
            public int Geometricversion { get; set; }

            private Models GetModels()
            {
                if (Document is PartDocument)
                    return (Document as PartDocument).Models;

                if (Document is SheetMetalDocument)
                    return (Document as SheetMetalDocument).Models;

                return null;
            }

            public string FullName
            {
                get { return this.Document.FullName; }
            }
        }

        /// <summary>
        /// Holds the reference and working occurrences found under the same tree key. Either side
        /// is null when the key exists in only one assembly.
        /// </summary>
        private class PairNode
        {
            public DocNode RefDoc { get; set; }
            public DocNode ModDoc { get; set; }
            
            public bool IsRefDocValid
            { 
                get 
                { 
                    // The null-conditional yields null for a missing Models collection, and null >
                    // 0 is false. So a node with no models, or of an unsupported type, counts as
                    // invalid, the same as a missing node.
                    return RefDoc != null && RefDoc.Models?.Count > 0; 
                } 
            }

            public bool IsModDocValid 
            { 
                get 
                { 
                    return ModDoc != null && ModDoc.Models?.Count > 0; 
                } 
             }
        }

        /// <summary>
        /// Per-key outcome collected in Handle: the tree key, the accumulated bounding-box data of
        /// the bodies copied for that key, and the volume classification, which stays NA until a
        /// branch sets it.
        /// </summary>
        private class PieceType
        {
            public string TreeKey { get; set; }
            public BoxInfo BoxInfo { get; set; } = new BoxInfo();
            public string VolumeType { get; set; } = AppConstants.NA;
        }

        /// <summary>
        /// Accepts the request only when both model paths are non-blank and geometry comparison is
        /// switched on. Any other combination is left to other handlers.
        /// </summary>
        public bool CanHandle(CompareAssemblyRequest request)
        {
            if (string.IsNullOrWhiteSpace(request.Settings.ReferenceModel))
                return false;

            if (string.IsNullOrWhiteSpace(request.Settings.WorkingModel))
                return false;

            if (!request.Settings.CompareGeometry)
                return false;

            return true;
        }

        public async Task<ComparisonResult> Handle(CompareAssemblyRequest request,
          CancellationToken cancellationToken)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;
            
            List<PieceType> pieceTypes = new List<PieceType>();
            
            // Both files are loaded through the document manager and cast with as. The scratch
            // workplace is then created in the same application instance that owns the reference
            // assembly.
            var referenceDoc = DocumentManager.LoadSolidEdgeDocument(request.Settings.ReferenceModel, false, true, false) as AssemblyDocument;
            var modifyedDoc = DocumentManager.LoadSolidEdgeDocument(request.Settings.WorkingModel, false, true, false) as AssemblyDocument;
            var solidEdgeApp = referenceDoc.Application;

            // workplace is a scratch part used only for copying and boolean operations and is
            // never saved. resultdoc receives every classified body and is committed on success.
            using (var workplace = new DocumentFactory(solidEdgeApp, DocumentType.PartDocument).CreateDocument(pinned: false)) using (var resultdoc = request.Factory.CreateDocument(pinned: false))
            {
                resultdoc.ModelingMode = ModelingModeConstants.seModelingModeOrdered;
                workplace.ModelingMode = ModelingModeConstants.seModelingModeOrdered;

                ComparisonResult result = new ComparisonResult(request.Settings);
                try
                {
                    //If we have the same documents, then together it will 'Manifold'. Hence we have to separate these.
                    var referenceDocPlaneDictionary = new Dictionary<string, DocNode>();
                    // The two sides are kept in separate dictionaries. Their bodies are copied
                    // independently, so identical parts at the same place never get fused into one
                    // body.
                    var modifyedPlaneDictionary = new Dictionary<string, DocNode>();

                    //Build the plane list of documents
                    BuildPlaneDictionary(tree: referenceDocPlaneDictionary, assembly: referenceDoc);
                    // After these calls, a key such as the delimiter, then Sub1, the delimiter and
                    // Part1 identifies the same occurrence path in both assemblies, regardless of
                    // file location.
                    BuildPlaneDictionary(tree: modifyedPlaneDictionary, assembly: modifyedDoc);

                    //Merge
                    var pairedDocPlaneDictionary = MergePlaneDictionaries(refTree: referenceDocPlaneDictionary, modTree: modifyedPlaneDictionary);
                    
                    //If we use the alignment data
                    if (request.Settings.IsAlignmentEnabled)
                    {
                        //Transform
                        var referenceRootCoordinateSys = referenceDoc.CoordinateSystems.Item(request.Settings.ReferenceModelCoordinateSystemIndex);
                        // The chosen coordinate system's transformation is combined into every
                        // valid node's already accumulated matrix. Both models are then expressed
                        // relative to their selected root frames, so an assembly that was moved as
                        // a whole does not show as changed.
                        var referenceRootTransform = MatrixHelper.GetTransformation(ref referenceRootCoordinateSys) as double[];

                        var modifyedRootCoordinateSys = modifyedDoc.CoordinateSystems.Item(request.Settings.WorkingModelCoordinateSystemIndex);
                        var modifyedRootTransform = MatrixHelper.GetTransformation(ref modifyedRootCoordinateSys) as double[];

                        foreach (var item in pairedDocPlaneDictionary.Values)
                        {
                            if (item.IsRefDocValid)
                            {
                                item.RefDoc.Matrix = MatrixHelper.Multiply(item.RefDoc.Matrix as double[], referenceRootTransform);
                            }

                            if (item.IsModDocValid)
                            {
                                item.ModDoc.Matrix = MatrixHelper.Multiply(item.ModDoc.Matrix as double[], modifyedRootTransform);
                            }
                        }
                    }

                    //For progress notification
                    var counter = 0;

                    //Compare all even
                    foreach (var treeKey in pairedDocPlaneDictionary.Keys)
                    {
                        var pair = pairedDocPlaneDictionary[treeKey];
                        PieceType currentpieceType = new PieceType()
                        {
                            TreeKey = treeKey
                        };

                        // counter is post-incremented, so the first report shows 0 of Count.
                        // Cancellation is checked once per key, after the report and before any
                        // geometry work for that key.
                        request.ProgressNotifier?.Report(new CommandProgress(pairedDocPlaneDictionary.Count, counter++, string.Format(AppConstants.CompareWorkingWithReference, PathHelper.GetFilename(request.Settings.ReferenceModel), PathHelper.GetFilename(request.Settings.WorkingModel))));

                        //Interrupt compare if the Task has been canceled
                        if (cancellationToken.IsCancellationRequested)
                        {
                            // Caught below, where the result document is closed unsaved and null
                            // is returned instead of a partial result.
                            throw new TaskCanceledException();
                        }

                        // The branches below choose the classification. Both sides present leads
                        // to a path and geometry check. Only the reference present means Removed.
                        // Only the working side present means Added. A key with neither side valid
                        // is skipped and produces no PieceType.
                        if (pair.IsRefDocValid && pair.IsModDocValid)
                        {
                            //At first, we check the absolute path, otherwise we check the file name
                            var refPath = request.refTree.ContainsKey(treeKey) ? request.refTree[treeKey] : pair.RefDoc.FullName;
                            // Paths supplied in the request's tree maps take precedence over the
                            // loaded document's full name, which only serves as a fallback.
                            var modPath = request.modTree.ContainsKey(treeKey) ? request.modTree[treeKey] : pair.ModDoc.FullName;

                            var isFileNameEquals = false;
                            var isGeometricVersionEquals = false;

                            // When the full paths differ but the bare file names match, the pair
                            // still counts as unchanged if the geometric version and the placement
                            // matrix are both equal. For example, a part moved to another folder
                            // without edits becomes Common rather than being recomputed.
                            if (!string.Equals(refPath, modPath, StringComparison.OrdinalIgnoreCase))
                            {
                                var refFileName = PathHelper.GetFilename(refPath);
                                var modFileName = PathHelper.GetFilename(modPath);

                                if (string.Equals(refFileName, modFileName, StringComparison.OrdinalIgnoreCase))
                                {
                                    if(pair.RefDoc.Geometricversion == pair.ModDoc.Geometricversion &&
                                       MatrixHelper.Equals(pair.RefDoc.Matrix as double[], pair.ModDoc.Matrix as double[]))
                                    {
                                        isGeometricVersionEquals = true;
                                        isFileNameEquals = true;
                                    }
                                }
                            }

                            // Paths differ and the shortcut did not apply, so a full boolean
                            // comparison runs. Equal paths never reach ComparePairNode and fall
                            // through to the matrix test instead.
                            if (!string.Equals(refPath, modPath, StringComparison.OrdinalIgnoreCase) && !isGeometricVersionEquals)
                            {
                                currentpieceType.VolumeType = this.ComparePairNode(resultdoc: resultdoc, workplace: workplace, node: pair);
                            }
                            else if (isFileNameEquals || MatrixHelper.Equals(pair.RefDoc.Matrix as double[], pair.ModDoc.Matrix as double[]))
                            {
                                // Either the same file at the same placement or the file-name
                                // shortcut applies. The working copy is added whole as common
                                // volume.
                                AddBodies(pieceType: ref currentpieceType, resultdoc: resultdoc, inputdoc: pair.ModDoc, volumeType: AppConstants.CommonVolume);
                            }
                            else
                            {
                                // Same file, but the placement matrices differ, so the part is
                                // reported as translated rather than geometrically changed.
                                AddBodies(pieceType: ref currentpieceType, resultdoc: resultdoc, inputdoc: pair.ModDoc, volumeType: AppConstants.TranslatedVolume);
                            }
                        }
                        else if (pair.IsRefDocValid)
                        {
                            AddBodies(pieceType: ref currentpieceType, resultdoc: resultdoc, inputdoc: pair.RefDoc, volumeType: AppConstants.RemovedVolume);
                        }
                        else if (pair.IsModDocValid)
                        {
                            AddBodies(pieceType: ref currentpieceType, resultdoc: resultdoc, inputdoc: pair.ModDoc, volumeType: AppConstants.AddedVolume);
                        }
                        else
                        {
                            continue;
                        }
                        pieceTypes.Add(currentpieceType);
                    }

                    //Distinguish the Removed and the Modified(Common) faces. We paint them together.
                    //The same faces will paint by cololr blue, the different faces will paint by colour red.
                    var paintedFaceInfos = this.DistinguishFace(resultdoc);
                    //Based on the Box Coordinates we merge and order the body pairs.
                    var overlapedBodyIDs = OverlapedBodies(pieceTypes);

                    // Committed only after every pair, including the face and overlap analysis,
                    // has finished. A failure or cancellation before this point closes the result
                    // document without saving it.
                    resultdoc.Commit();

                    // Root-level keys start with the delimiter because the root path segment is
                    // empty, so it is trimmed off for the returned map. ToDictionary throws if two
                    // trimmed keys collide.
                    var volumetypebyBody = pieceTypes.ToDictionary(k => k.TreeKey.TrimStart(AppConstants.AssemblyTreeDelimiter), v => v.VolumeType);

                    return await Task.FromResult(new ComparisonResult(request.Settings)
                    {
                        ResultModel = resultdoc.FullName,
                        OverlapedBodies = overlapedBodyIDs,
                        RemoveExceptFaces = paintedFaceInfos.Item1,
                        CommonExceptFaces = paintedFaceInfos.Item2,
                        AssemblyCompare    = volumetypebyBody
                    });

                }
                catch (TaskCanceledException)
                {
                    // Cancellation is not reported as an error. The caller receives null, and the
                    // finally block still closes the workplace.
                    resultdoc.Close(saveChanges: false);
                    return null;
                }
                catch (Exception)
                {
                    resultdoc.Close(saveChanges: false);
                    throw;
                }
                finally
                {
                    workplace.Close(saveChanges: false);
                }
            }
        }

        #region [ Private methods ]

        /// <summary>
        /// Recursively walks the assembly's occurrences. transform is the accumulated placement of
        /// the parent subassembly (identity at the root), and wbs is the parent's tree key, so keys
        /// grow as parent, delimiter, name. Occurrences whose file is missing on disk are skipped
        /// silently.
        /// </summary>
        private void BuildPlaneDictionary(Dictionary<string, DocNode> tree, AssemblyDocument assembly,
          double[] transform = null, string wbs = "")
        {
            if (transform == null)
                transform = MatrixHelper.Identity();

            foreach (var part in ((dynamic)assembly).Parts)
            {
                if (!File.Exists(part.PartFileName))
                    continue;

                var treekey = string.Join(AppConstants.AssemblyTreeDelimiter.ToString(), wbs, part.Name);

                double[] matrix = MatrixHelper.Identity();
                // GetMatrix fills the occurrence's placement within its immediate parent.
                // Combining it with transform expresses it relative to the top-level assembly, and
                // the result is passed on as the parent transform when recursing.
                part.GetMatrix(ref matrix);

                matrix = MatrixHelper.Multiply(matrix, transform);

                if (part.PartDocument is PartDocument || part.PartDocument is SheetMetalDocument)
                {
                    int gemoetricVersion = -1;

                    if (part.PartDocument is PartDocument)
                        gemoetricVersion = ((PartDocument)part.PartDocument).GeometricVersion;
                    else if (part.PartDocument is SheetMetalDocument)
                        gemoetricVersion = ((SheetMetalDocument)part.PartDocument).GeometricVersion;

                    // Dictionary.Add throws if the same tree key is produced twice.
                    tree.Add(treekey, new DocNode
                    {
                        Document = part.PartDocument,
                        Matrix = matrix,
                        Geometricversion = gemoetricVersion
                    });
                }
                else if (part.PartDocument is AssemblyDocument)
                {
                    // Subassemblies produce no node of their own. Only their leaf parts are
                    // recorded, with this occurrence's combined matrix and key passed down.
                    BuildPlaneDictionary(tree, assembly: part.PartDocument as AssemblyDocument, transform: matrix, wbs: treekey);
                }
                else
                {
                    Logger.Info($"The assembly contains not supported type.");
                }
            }
        }

        /// <summary>
        /// Find the paired part can crate dictionary with PairNode type.
        /// </summary>
        /// <param name="refTree"></param>
        /// <param name="modTree"></param>
        /// <returns></returns>
        private Dictionary<string, PairNode> MergePlaneDictionaries(Dictionary<string, DocNode> refTree,
          Dictionary<string, DocNode> modTree)
        {
            // Iterating the union of keys visits each key once, so Add cannot collide. Each
            // PairNode gets whichever sides exist under that key.
            var result = new Dictionary<string, PairNode>();

            foreach (var key in refTree.Keys.Union(modTree.Keys))
            {
                result.Add(key, new PairNode());

                if (refTree.ContainsKey(key)) result[key].RefDoc = refTree[key];
                if (modTree.ContainsKey(key)) result[key].ModDoc = modTree[key];
            }

            return result;
        }
        
        /// <summary>
        /// Places both documents in the scratch workplace at their own matrices, merges each side
        /// into a single body, and runs three features on them. Intersect gives common volume,
        /// reference minus working gives removed volume, and working minus reference gives added
        /// volume. Each successful result's pieces are copied into resultdoc. The return value
        /// summarizes which of the three were non-empty.
        /// </summary>
        private string ComparePairNode(ISEDocument resultdoc, ISEDocument workplace, PairNode node)
        {
            object status = string.Empty;//Warning. Local variable might not be initialized before accessing.
            List<int> commonBodyIndexes = new List<int>();
            List<int> addedBodyIndexes = new List<int>();
            List<int> remBodyIndexes = new List<int>();
            
            var workplaceConstructions = workplace.Constructions;
            var workplaceCoordinateSystems = workplace.CoordinateSystems;

            Array refMatrix = node.RefDoc.Matrix;
            // Each matrix becomes a temporary coordinate system in the workplace, so the copy
            // construction lands at the occurrence's assembly placement. Both are deleted in the
            // finally block.
            var refMatrixCoordSys = workplaceCoordinateSystems.AddByMatrix(ref refMatrix);
            Array modMatrix = node.ModDoc.Matrix;
            var modMatrixCoordSys = workplaceCoordinateSystems.AddByMatrix(ref modMatrix);

            //Merge to the 0,0,0 position 
            var refIndexes = GetCopiedBodyIndexes(workplaceConstructions, node.RefDoc.FullName, refMatrixCoordSys);
            var modIndexes = GetCopiedBodyIndexes(workplaceConstructions, node.ModDoc.FullName, modMatrixCoordSys);

            try
            {
                // A null means one of the copies failed. NA is returned, and the finally block
                // still removes whatever was created.
                if (refIndexes == null || modIndexes == null)
                    return AppConstants.NA;

                // Union fuses a multi-body copy into its lowest index, so refIndex and modIndex
                // below each refer to a single body holding the whole part. For a single-body copy
                // it returns null.
                var coalescedRefBody = this.Union(workplaceConstructions, refIndexes.Item1);
                var coalescedModBody = this.Union(workplaceConstructions, modIndexes.Item1);

                var refIndex = refIndexes.Item1.First();
                var modIndex = modIndexes.Item1.First();
                // Construction count before each boolean. With the non-manifold option, extra
                // result bodies are appended after it. For example, with 6 constructions and a
                // result that adds 2, Range(7, 8 - 6) gives 7 and 8, and the modified target
                // refIndex is appended.
                var added = workplace.Constructions.Count;

                //Calculate common body
                var commonBody = this.Intersect(workplaceConstructions, refIndex, modIndex);
                if (commonBody.GetStatusEx(out status) == FeatureStatusConstants.igFeatureOK)
                {
                    commonBodyIndexes = Enumerable.Range(added + 1, workplaceConstructions.Count - added).ToList();
                    commonBodyIndexes.Add(refIndex);

                    AddBodiesByTag(resultdoc, workplace, commonBodyIndexes, AppConstants.CommonVolume);
                }
                // Each feature is deleted right after its bodies are copied out, so the next
                // boolean again operates on the original, unmodified ref and mod bodies.
                commonBody.Delete();


                //Calc removed body
                var remainedBody = this.Subtract(workplaceConstructions, refIndex, modIndex);
                // If no common volume was found, the reference body is reported as removed even
                // when the subtract status is not OK. In that case the range may be empty and only
                // refIndex is added.
                if (remainedBody.GetStatusEx(out status) == FeatureStatusConstants.igFeatureOK || !commonBodyIndexes.Any())
                {
                    remBodyIndexes = Enumerable.Range(added + 1, workplaceConstructions.Count - added).ToList();
                    remBodyIndexes.Add(refIndex);

                    this.AddBodiesByTag(resultdoc, workplace, remBodyIndexes, AppConstants.RemovedVolume);
                }
                remainedBody.Delete();


                //Calc added body
                var addedBody = this.Subtract(workplaceConstructions, modIndex, refIndex);
                if (addedBody.GetStatusEx(out status) == FeatureStatusConstants.igFeatureOK || !commonBodyIndexes.Any())
                {
                    addedBodyIndexes = Enumerable.Range(added + 1, workplaceConstructions.Count - added).ToList();
                    addedBodyIndexes.Add(modIndex);

                    this.AddBodiesByTag(resultdoc, workplace, addedBodyIndexes, AppConstants.AddedVolume);
                }
                addedBody.Delete();

                coalescedRefBody?.Delete();
                coalescedModBody?.Delete();
            }
            finally
            {
                // Runs on every exit, including the early NA return and a Union exception. It
                // removes the copy features and temporary coordinate systems so the workplace
                // stays reusable for the next pair.
                refIndexes?.Item2.Delete();
                modIndexes?.Item2.Delete();

                refMatrixCoordSys.Delete();
                modMatrixCoordSys.Delete();
            }

            // Exactly one non-empty list yields that category. Any mix of them, such as common
            // plus removed, yields Modified. Nothing at all yields NA.
            if (commonBodyIndexes.Any() && !remBodyIndexes.Any() && !addedBodyIndexes.Any())
            {
                return AppConstants.CommonVolume;
            }
            else if (!commonBodyIndexes.Any() && remBodyIndexes.Any() && !addedBodyIndexes.Any())
            {
                return AppConstants.RemovedVolume;
            }
            else if (!commonBodyIndexes.Any() && !remBodyIndexes.Any() && addedBodyIndexes.Any())
            {
                return AppConstants.AddedVolume;
            }
            else if (commonBodyIndexes.Any() || remBodyIndexes.Any() || addedBodyIndexes.Any())
            {
                return AppConstants.ModifiedVolume;
            }

            return AppConstants.NA;
        }

        /// <summary>
        /// Copies every body of inputdoc into resultdoc at the node's placement. Each new
        /// construction is renamed with an _volumeType suffix, which DistinguishFace later matches,
        /// and the bodies are toggled to design bodies. Their boxes are accumulated into pieceType.
        /// </summary>
        private void AddBodies(ref PieceType pieceType, ISEDocument resultdoc, DocNode inputdoc, string volumeType)
        {
            var startindex = resultdoc.Constructions.Count;
            List<object> insertedBodies = new List<object>();

            try
            {
                //Transform the data from the reference model to zero position
                var refCoordSys = resultdoc.AddCSByMatrix(inputdoc.Matrix);

                resultdoc.Constructions.CopyConstructions.Add(inputdoc.FullName,
                                                              XScale: Type.Missing,
                                                              YScale: Type.Missing,
                                                              ZScale: Type.Missing,
                                                              MirrorPlane: Type.Missing,
                                                              FamilyOfPartsMember: Type.Missing,
                                                              CoordinateSystem: refCoordSys,
                                                              IncludeDesignBody: Type.Missing,
                                                              IncludeConstructionSolidBodies: Type.Missing,
                                                              IncludeConstructionSurfaceBodies: Type.Missing,
                                                              IncludeConstructionCurveBodies: Type.Missing,
                                                              NumberOfIncludeBodies: Type.Missing,
                                                              IncludeBodies: Type.Missing,
                                                              CopyColors: Type.Missing);

                // Only constructions appended by this copy are touched. For example, with 3 before
                // and 2 added, i runs 5 then 4.
                for (int i = resultdoc.Constructions.Count; i > startindex; i--)
                {
                    var construction = resultdoc.Constructions.Item(i);
                    construction.BodyName = string.Format("{0}_{1}", construction.BodyName, volumeType);

                    insertedBodies.Add(construction.Body);
                }

                var bodies = insertedBodies.ToArray();
                Array bodiesArray = bodies;

                resultdoc.Models.ToggleToDesigns.Add(bodies.Count(), ref bodiesArray);

                foreach (Body insertedBody in bodies.Cast<Body>())
                {
                    // BoxInfo's + operator folds every inserted body into the piece's box data, so
                    // a multi-body part yields one combined entry.
                    pieceType.BoxInfo += new BoxInfo(insertedBody);
                }
            }
            catch (COMException cex)
            {
                // A COM failure is logged rather than rethrown, so one broken part does not abort
                // the whole comparison.
                Logger.Warning($"The body adding is failed, reason: {cex.Message}");
            }
            finally
            {
                // Set in finally, so the piece keeps its intended classification even when copying
                // failed and the box stayed empty.
                pieceType.VolumeType = volumeType;
            }
        }

        /// <summary>
        /// Transfers workplace bodies by tag into new bodies of resultdoc. The name carries
        /// pieceType as a suffix, which DistinguishFace recognizes. The numeric part comes from the
        /// current model count, so it increases as bodies are added. Indexes whose body cannot be
        /// read are logged and skipped.
        /// </summary>
        private void AddBodiesByTag(ISEDocument resultdoc, ISEDocument workplace, IEnumerable<int> bodyIndexes, string pieceType)
        {
            foreach (var index in bodyIndexes)
            {
                var construction = workplace.Constructions.Item(index);

                Body body = null;

                try
                {
                    body = (Body)construction.Body;
                }
                catch (COMException)
                {
                    Logger.Warning($"AddBodiesByTag can't read body/construction in '{resultdoc.FullName}' at index {index}");
                }

                if (body != null)
                {
                    //adding body and border
                    var bodyname = string.Format("{0}_{1}_{2}", AppConstants.DesignBodyName, resultdoc.Models.Count + 2, pieceType);

                    resultdoc.AddBody(bodyname);
                    resultdoc.AddBodyByTag(body.Tag);
                }
            }
        }
        
        /// <summary>
        /// Build the body copy and return the body indexes.
        /// </summary>
        /// <param name="constructions"></param>
        /// <param name="docFullName"></param>
        /// <param name="coordinates"></param>
        /// <returns></returns>
        private Tuple<SortedSet<int>, CopyConstruction> GetCopiedBodyIndexes(Constructions constructions, string docFullName, CoordinateSystem coordinates)
        {
            // Snapshot of the index range before copying. Because new constructions are appended,
            // the set difference afterwards is exactly the copied bodies. For example, 4 before
            // and 3 copied gives 5, 6 and 7.
            var bodyBefore = this.GetIndexes(constructions);

            var copyShape = constructions.CopyConstructions.Add(FileName: docFullName,
                                                                XScale: Type.Missing,
                                                                YScale: Type.Missing,
                                                                ZScale: Type.Missing,
                                                                MirrorPlane: Type.Missing,
                                                                FamilyOfPartsMember: Type.Missing,
                                                                CoordinateSystem: coordinates,
                                                                IncludeDesignBody: Type.Missing,
                                                                IncludeConstructionSolidBodies: Type.Missing,
                                                                IncludeConstructionSurfaceBodies: Type.Missing,
                                                                IncludeConstructionCurveBodies: Type.Missing,
                                                                NumberOfIncludeBodies: Type.Missing,
                                                                IncludeBodies: Type.Missing,
                                                                CopyColors: Type.Missing);

            object status = string.Empty;//Warning. Local variable might not be initialized before accessing.
            // Returns null on a failed copy. The caller then reports the pair as not compared.
            if (copyShape.GetStatusEx(out status) != FeatureStatusConstants.igFeatureOK)
                return null;

            // The SortedSet makes First() the lowest new index, which Union and ComparePairNode
            // use as the target. The copy feature is returned alongside so the caller can delete
            // it afterwards.
            return new Tuple<SortedSet<int>, CopyConstruction>(new SortedSet<int>(this.GetIndexes(constructions).Except(bodyBefore)), copyShape);
        }

        private IEnumerable<int> GetIndexes(Constructions constructions)
        {
            // Collection items are addressed from 1 to Count. A zero count gives an empty
            // sequence.
            return Enumerable.Range(1, constructions.Count);
        }
        
        /// <summary>
        /// Group the copied face to blue and red
        /// </summary>
        /// <param name="document"></param>
        private Tuple<IEnumerable<FaceInfo>, IEnumerable<FaceInfo>> DistinguishFace(ISEDocument document)
        {
            List<FaceInfo> remList = new List<FaceInfo>();
            List<FaceInfo> comList = new List<FaceInfo>();

            foreach (Model model in document.Models)
            {
                if (model.BodyName.Contains(AppConstants.RemovedVolume))
                {
                    Faces faces = (model.Body as Body)[FeatureTopologyQueryTypeConstants.igQueryAll] as Faces;
                    remList.AddRange(faces.Cast<Face>().Select(x => new FaceInfo(x, model.BodyName)));
                }

                if (model.BodyName.Contains(AppConstants.CommonVolume))
                {
                    Faces faces = (model.Body as Body)[FeatureTopologyQueryTypeConstants.igQueryAll] as Faces;
                    comList.AddRange(faces.Cast<Face>().Select(x => new FaceInfo(x, model.BodyName)));
                }
            }

            return new Tuple<IEnumerable<FaceInfo>, IEnumerable<FaceInfo>>(remList.Except(comList), comList.Intersect(remList));
        }


        /// <summary>
        /// Find which BoxInfos are fully covered by other BoxInfos
        /// </summary>
        /// <param name="pieceTypes"></param>
        /// <returns></returns>
        private HashSet<byte> OverlapedBodies(IList<PieceType> pieceTypes)
        {
            var boxInfosRemoved = pieceTypes.Where(x => x.BoxInfo.IDs.Any()).Where(x => x.VolumeType == AppConstants.RemovedVolume)
                            .Select(x => x.BoxInfo);
            var boxInfosAdded = pieceTypes.Where(x => x.BoxInfo.IDs.Any()).Where(x => x.VolumeType == AppConstants.AddedVolume)
                            .Select(x => x.BoxInfo);

            var intersectiveBoxIdsRowOne = boxInfosRemoved.Intersect(boxInfosAdded).SelectMany(x => x.IDs);
            var intersectiveBoxIdsRowTwo = boxInfosAdded.Intersect(boxInfosRemoved).SelectMany(x => x.IDs);

            return new HashSet<byte>(intersectiveBoxIdsRowOne.Concat(intersectiveBoxIdsRowTwo));
        }
        
        /// <summary>
        /// Create SolidEdge.Part.Interop.Subtract object. 
        /// </summary>
        /// <param name="constructions"></param>
        /// <param name="target"></param>
        /// <param name="tool"></param>
        /// <returns></returns>
        private Subtract Subtract(Constructions constructions, int target, int tool)
        {
            var subtracts = constructions.Item(target).Subtracts;

            Array targetBodies = new object[] { constructions.Item(target).Body };

            Array toolBodies = new object[] { constructions.Item(tool).Body };

            //creating the directions to subtract
            Array directions = new SESubtractDirection[1];

            //Perform the subtract
            return subtracts.Add(
              nNumTargets: 1,
              TargetArray: ref targetBodies,
              nNumTools: 1,
              ToolsArray: ref toolBodies,
              DirectionArray: ref directions,
              TargetDesignBodyOption: SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption,
              TargetConstructionBodyOption: SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption
              );
        }

        /// <summary>
        /// Create SolidEdge.Part.Interop.Intersect object.
        /// </summary>
        /// <param name="constructions"></param>
        /// <param name="target"></param>
        /// <param name="tool"></param>
        /// <returns></returns>
        private Intersect Intersect(Constructions constructions, int target, int tool)
        {
            var intersects = constructions.Item(target).Intersects;

            Array targetBodies = new object[] { constructions.Item(target).Body };

            Array toolBodies = new object[] { constructions.Item(tool).Body };

            //Perform the intersect
            return intersects.Add(
              nNumTargets: 1,
              TargetArray: ref targetBodies,
              nNumTools: 1,
              ToolsArray: ref toolBodies,
              TargetDesignBodyOption: SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption,
              TargetConstructionBodyOption: SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption
              );
        }

        /// <summary>
        /// Create SolidEdge.Part.Interop.Union object.
        /// </summary>
        /// <param name="constructions"></param>
        /// <param name="items"></param>
        /// <returns></returns>
        private Union Union(Constructions constructions, SortedSet<int> items)
        {
            Union coalescedBody = null;

            var target = items.First();
            var tools = items.Where(x => x != target);

            if (tools.Any())
            {
                var unions = constructions.Item(target).Unions;

                Array targetBodies = new object[] { constructions.Item(target).Body };

                Array toolBodies = tools.Select(x => (object)constructions.Item(x).Body).ToArray();

                //Perform the union
                coalescedBody = unions.Add(
                  nNumTargets: 1,
                  TargetArray: ref targetBodies,
                  nNumTools: tools.Count(),
                  ToolsArray: ref toolBodies,
                  TargetDesignBodyOption: SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption,
                  TargetConstructionBodyOption: SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption);

                object status = string.Empty;//Warning. Local variable might not be initialized before accessing.
                // A failed union throws instead of returning. The exception passes through
                // ComparePairNode's cleanup and reaches Handle, which closes the result document
                // and rethrows.
                if (coalescedBody.GetStatusEx(out status) != FeatureStatusConstants.igFeatureOK)
                    throw new InvalidOperationException("The 'Union' operation can not be performed.");

            }

            return coalescedBody;
        }
        #endregion
    }
}
