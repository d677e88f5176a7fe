/*
 * Compares a reference part with a working part by volume. Both models are copied to temporary
 * files and placed as constructions in a scratch workplace document, and each model's construction
 * bodies are unioned into one. Three boolean steps then copy three sets of bodies into a new
 * output document as named design bodies: the intersection (common volume), reference minus
 * working (removed) and working minus reference (added). If removed plus added volume is under the
 * percentage tolerance, the output is discarded and an aligned copy of the working model is
 * returned; otherwise the output document and its face sets are returned. Each step goes through
 * NextStep, which checks cancellation and reports progress, and the temporary workplace and copies
 * are closed and deleted at the end. The request, token and step counter live in fields, so calls
 * to Handle on one instance must not overlap.
 */
using PartCompare.Application.Documents;
using PartCompare.Application.Identity;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Exceptions;
using PartCompare.Utils;
using SolidEdge.Geometry.Interop;
using SolidEdge.Part.Interop;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace PartCompare.Application.Commands
{
	public class CompareVolumeRequestHandler : IRequestHandler<CompareVolumeRequest, ComparisonResult>
	{
		/// <summary>
		/// Starts at -1 so the first NextStep&lt;T&gt; call reports step 0. It is shared by all
		/// calls on this instance, and Handle does not reset it.
		/// </summary>
		private int _currentStep = -1;

		/// <summary>
		/// Set by Handle and read by the step helpers, which take no request parameter.
		/// </summary>
		private CompareVolumeRequest _request;

		private CancellationToken _ct;

		/// <summary>
		/// Returns false when the factory is missing, geometry comparison is off, either model path
		/// is null or empty, or either tolerance is negative. Zero tolerances are accepted, and
		/// Settings is read without a null check.
		/// </summary>
		public bool CanHandle(CompareVolumeRequest request)
		{
			if (request.Factory == null)
			{
				return false;
			}
			if (!request.Settings.CompareGeometry)
			{
				return false;
			}
			if (string.IsNullOrEmpty(request.Settings.ReferenceModel))
			{
				return false;
			}
			if (string.IsNullOrEmpty(request.Settings.WorkingModel))
			{
				return false;
			}
			if (request.Settings.VolumePercentageTolerance < 0.0)
			{
				return false;
			}
			if (request.Settings.AngularTolerance < 0.0)
			{
				return false;
			}
			return true;
		}

		public async Task<ComparisonResult> Handle(CompareVolumeRequest request, CancellationToken cancellationToken = default(CancellationToken))
		{
			// Applies AppConstants.CurrentCulture to the running thread before any progress or
			// error text is formatted.
			System.Threading.Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;
			_ct = cancellationToken;
			if (_ct.IsCancellationRequested)
			{
				return null;
			}
			_request = request;
			IProgress<CommandProgress> progressNotifier = request.ProgressNotifier;
			// Works on copies of both models; the finally block below closes and deletes them.
			string refModelPath = DocumentManager.CreateCopy(request.Settings.ReferenceModel);
			string modModelPath = DocumentManager.CreateCopy(request.Settings.WorkingModel);
			string workplaceName = string.Empty;
			// First counted step. It creates a blank document only to obtain a workplace file
			// name, then fills that workplace via SetConstructions. A null result, meaning a union
			// failed, becomes a ComparisonException carrying the progress text. workplaceName is
			// assigned inside this lambda and read by the later steps.
			Tuple<int, int> constructions = NextStep((string m) =>
			{
				using (ISEDocument newDocument = request.Factory.CreateDocument())
				{
					workplaceName = newDocument.FullName;
				}
				Tuple<int, int> tuple = SetConstructions(workplaceName, refModelPath, modModelPath);
				if (tuple == null)
				{
					throw new ComparisonException(m);
				}
				return tuple;
			});
			// The output document receives the result bodies; the try below covers only the steps
			// that run after it exists.
			using (ISEDocument outDocument = request.Factory.CreateDocument())
			{
				try
				{
					outDocument.ModelingMode = ModelingModeConstants.seModelingModeOrdered;
					// This NextStep overload does not advance _currentStep, so the three boolean
					// steps report the same step number as the construction step.
					NextStep(delegate (string m)
					{
						if (!IntersectModels(outDocument, workplaceName, constructions.Item1, constructions.Item2, AppConstants.CommonVolume))
						{
							throw new ComparisonException(m);
						}

					});
					// Reference minus working: material present only in the reference.
					NextStep(delegate (string m)
					{
						if (!SubtractModels(outDocument, workplaceName, constructions.Item1, constructions.Item2, AppConstants.RemovedVolume))
						{
							throw new ComparisonException(m);
						}

					});
					// Arguments are swapped here: working minus reference gives material present
					// only in the working model.
					NextStep(delegate (string m)
					{
						if (!SubtractModels(outDocument, workplaceName, constructions.Item2, constructions.Item1, AppConstants.AddedVolume))
						{
							throw new ComparisonException(m);
						}

					});
					outDocument.Commit();
					// Second counted step. Within tolerance, the volume bodies are dropped and the
					// result is an aligned copy of the working model.
					if (NextStep((string m) => IsCoincideWithTolerance(outDocument)))
					{
						outDocument.Close(false);
						return await CreateAlignedCopy(modModelPath);
					}
					// Otherwise the output document itself is the result, with the faces of
					// removed bodies split by whether they also occur on common bodies.
					Tuple<IEnumerable<FaceInfo>, IEnumerable<FaceInfo>> t = DistinguishFace(outDocument);
					return await Task.FromResult(new ComparisonResult(request.Settings)
					{
						ResultModel = outDocument.FullName,
						RemoveExceptFaces = t.Item1,
						CommonExceptFaces = t.Item2
					});
				}
				catch (TaskCanceledException)
				{
					// Cancellation raised by NextStep yields null rather than an exception, after
					// the output document is closed with false.
					outDocument.Close(false);
					return null;
				}
				catch (Exception)
				{
					// Any other failure closes the output document and propagates unchanged.
					outDocument.Close(false);
					throw;
				}
				finally
				{
					string[] array = new string[3]
					{
						workplaceName,
						refModelPath,
						modModelPath
					};
					// Each temporary document is closed through the factory. Its attributes are
					// then reset to Normal so that File.Delete is not refused on a read-only file,
					// and the existence check skips paths that were never created.
					foreach (string text in array)
					{
						request.Factory.CloseDocument(text);
						if (!string.IsNullOrEmpty(text) && File.Exists(text))
						{
							File.SetAttributes(text, FileAttributes.Normal);
							File.Delete(text);
						}
					}
				}
			}
		}

		/// <summary>
		/// Runs a step without advancing _currentStep. It throws TaskCanceledException if
		/// cancellation was requested, then reports MaxComparisonSteps, the current step and the
		/// formatted reference and working file names. It passes that text to the step, which uses
		/// it as its error message.
		/// </summary>
		private void NextStep(Action<string> step)
		{
			if (_ct.IsCancellationRequested)
			{
				throw new TaskCanceledException();
			}
			string text = string.Format(AppConstants.CompareWorkingWithReference, PathHelper.GetFilename(_request.Settings.ReferenceModel), PathHelper.GetFilename(_request.Settings.WorkingModel));
			_request.ProgressNotifier?.Report(new CommandProgress(AppConstants.MaxComparisonSteps, _currentStep, text));
			step(text);
		}

		/// <summary>
		/// Like the Action overload, but it advances _currentStep before reporting and returns the
		/// step's value. A failure while formatting the message is swallowed and leaves the message
		/// empty.
		/// </summary>
		private T NextStep<T>(Func<string, T> step)
		{
			if (_ct.IsCancellationRequested)
			{
				throw new TaskCanceledException();
			}
			_currentStep++;
			string arg = "";
			try
			{
				arg = string.Format(AppConstants.CompareWorkingWithReference, PathHelper.GetFilename(_request.Settings.ReferenceModel), PathHelper.GetFilename(_request.Settings.WorkingModel));
			}
			catch (Exception)
			{
			}
			_request.ProgressNotifier?.Report(new CommandProgress(AppConstants.MaxComparisonSteps, _currentStep, arg));
			return step(arg);
		}

		/// <summary>
		/// Sends a CreateAlignedCopyCommand through BridgeCQRS for a copy of the working model,
		/// aligned by the chosen coordinate system and merged into one body. The returned path
		/// becomes ResultModel.
		/// </summary>
		private async Task<ComparisonResult> CreateAlignedCopy(string modModelPath)
		{
			CreateAlignedCopyCommand createAlignedCopyCommand = new CreateAlignedCopyCommand();
			// Renames the last model's body with the common volume suffix, so a coinciding result
			// is marked as wholly common.
			createAlignedCopyCommand.BeforeSaveAction = delegate (ISEDocument d)
			{
				d.Models.Item(d.Models.Count).BodyName = GetDesignBodyName(d, AppConstants.CommonVolume);
			};
			createAlignedCopyCommand.CoordinateSystemIndex = _request.Settings.WorkingModelCoordinateSystemIndex;
			createAlignedCopyCommand.DocumentFullName = modModelPath;
			createAlignedCopyCommand.Factory = _request.Factory;
			createAlignedCopyCommand.IsAlignmentEnabled = _request.Settings.IsAlignmentEnabled;
			createAlignedCopyCommand.MergeIntoSingleBody = true;
			string text = await BridgeCQRS.Send<string>(createAlignedCopyCommand);
			return await Task.FromResult(new ComparisonResult(_request.Settings)
			{
				ResultModel = text
			});
		}

		/// <summary>
		/// Gathers a FaceInfo for every face of each model whose body name contains the removed or
		/// common volume marker; a model matching both markers feeds both lists.
		/// </summary>
		private Tuple<IEnumerable<FaceInfo>, IEnumerable<FaceInfo>> DistinguishFace(ISEDocument document)
		{
			List<FaceInfo> list = new List<FaceInfo>();
			List<FaceInfo> list2 = new List<FaceInfo>();
			foreach (Model model in document.Models)
			{
				if (model.BodyName.Contains(AppConstants.RemovedVolume))
				{
					Faces faces = (Faces)(((SolidEdge.Geometry.Interop.Body)model.Body)[FeatureTopologyQueryTypeConstants.igQueryAll]);
					list.AddRange(from face in faces.Cast<Face>()
						select new FaceInfo(face, model.BodyName));
				}
				if (model.BodyName.Contains(AppConstants.CommonVolume))
				{
					Faces faces2 = (Faces)(((SolidEdge.Geometry.Interop.Body)model.Body)[FeatureTopologyQueryTypeConstants.igQueryAll]);
					list2.AddRange(from face in faces2.Cast<Face>()
						select new FaceInfo(face, model.BodyName));
				}
			}
			// Comparison uses FaceInfo equality. Item1 holds removed faces with no equal among
			// common faces, and Item2 holds the common faces that do have an equal among removed
			// faces. Both LINQ results are lazy and drop duplicates.
			return new Tuple<IEnumerable<FaceInfo>, IEnumerable<FaceInfo>>(list.Except(list2), list2.Intersect(list));
		}

		/// <summary>
		/// Gives the differing volume as a percentage of removed plus common, which together make
		/// up the reference body. Example: common 90, removed 10, added 5 gives 15 / 100 * 100 =
		/// 15, which passes a tolerance of 20 but not of 15. A zero denominator yields NaN or
		/// infinity, and the comparison is then false.
		/// </summary>
		private bool IsCoincideWithTolerance(ISEDocument outDocument)
		{
			double bodyVolume = GetBodyVolume(outDocument, AppConstants.CommonVolume);
			double bodyVolume2 = GetBodyVolume(outDocument, AppConstants.RemovedVolume);
			double bodyVolume3 = GetBodyVolume(outDocument, AppConstants.AddedVolume);
			return (bodyVolume2 + bodyVolume3) / (bodyVolume2 + bodyVolume) * 100.0 < _request.Settings.VolumePercentageTolerance;
		}

		/// <summary>
		/// Sums volumes over every model whose body name contains pieceType, since a non-manifold
		/// boolean can produce several design bodies for one piece. No match gives 0.
		/// </summary>
		private double GetBodyVolume(ISEDocument document, string pieceType)
		{
			double num = 0.0;
			foreach (Model model in document.Models)
			{
				SolidEdge.Geometry.Interop.Body body = model.Body as SolidEdge.Geometry.Interop.Body;
				if (model.BodyName.Contains(pieceType))
				{
					num += body.Volume;
				}
			}
			return num;
		}

		/// <summary>
		/// Loads the workplace by name, subtracts the tool construction body from the target one,
		/// and copies the resulting bodies into outDocument under pieceType.
		/// </summary>
		private bool SubtractModels(ISEDocument outDocument, string workplaceName, int targetIndex, int toolIndex, string pieceType)
		{
			using (ISEDocument iSEDocument = _request.Factory.LoadDocument(workplaceName))
			{
				try
				{
					SESubtractDirection[] subtractDir = new SESubtractDirection[1];
					object[] array = new object[1]
					{
						iSEDocument.Constructions.Item(targetIndex).Body
					};
					object[] tools = new object[1]
					{
						iSEDocument.Constructions.Item(toolIndex).Body
					};
					if (!IsValidBodies(array) || !IsValidBodies(tools))
					{
						return false;
					}
					// Constructions created by the subtract get indices after this count. With 2
					// before and 4 after, Range(3, 2) gives 3 and 4, and targetIndex is added
					// because it holds the modified target body.
					int count = iSEDocument.Constructions.Count;
					Array targetBodies = array;
					Array toolBodies = tools;
					Array directions = subtractDir;
					Subtract objSubtract = iSEDocument.Constructions.Item(targetIndex).Subtracts.Add(array.Count(), ref targetBodies, tools.Count(), ref toolBodies, ref directions, SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption, SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption);
					List<int> list = Enumerable.Range(count + 1, iSEDocument.Constructions.Count - count).ToList();
					list.Add(targetIndex);
					object error = string.Empty;
					// A null objSubtract makes the status null, which counts as not OK below.
					FeatureStatusConstants? featureStatus = objSubtract?.GetStatusEx(out error);
					bool flag = ContainsPiece(outDocument, AppConstants.CommonVolume);
					// Results are copied when the feature succeeded, and also on failure while
					// outDocument has no common volume body yet.
					if (featureStatus == FeatureStatusConstants.igFeatureOK || !flag)
					{
						AddBodiesByTag(outDocument, iSEDocument, list, pieceType);
					}
					// Only a failure whose message contains BooleanOperationOnSolidFailed fails
					// the step; other non-OK statuses still return true.
					if (featureStatus != FeatureStatusConstants.igFeatureOK && (error?.ToString().Contains(AppConstants.BooleanOperationOnSolidFailed)).GetValueOrDefault())
					{
						return false;
					}
					return true;
				}
				finally
				{
					// Closed with false, while SetConstructions closes the workplace with true;
					// each boolean step loads it again by name.
					iSEDocument.Close(false);
				}
			}
		}

		/// <summary>
		/// True when the array is non-empty and at least one element is a geometry Body; an array
		/// holding only nulls fails.
		/// </summary>
		private bool IsValidBodies(object[] objBodies)
		{
			if (objBodies == null || !objBodies.Any())
			{
				return false;
			}
			if (!objBodies.OfType<SolidEdge.Geometry.Interop.Body>().Any())
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Same flow as SubtractModels, but with an Intersect feature whose result in the target
		/// construction is the volume both bodies share.
		/// </summary>
		private bool IntersectModels(ISEDocument outDocument, string workplaceName, int targetIndex, int toolIndex, string pieceType)
		{
			using (ISEDocument iSEDocument = _request.Factory.LoadDocument(workplaceName))
			{
				try
				{
					object[] array = new object[1]
					{
						iSEDocument.Constructions.Item(targetIndex).Body
					};
					object[] toolBodies = new object[1]
					{
						iSEDocument.Constructions.Item(toolIndex).Body
					};
					if (!IsValidBodies(array) || !IsValidBodies(toolBodies))
					{
						return false;
					}
					Intersects intersects = iSEDocument.Constructions.Item(targetIndex).Intersects;
					int count = iSEDocument.Constructions.Count;
					Array targets = array;
					Array tools = toolBodies;
					Intersect intersect = intersects.Add(array.Count(), ref targets, toolBodies.Count(), ref tools, SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption, SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption);
					// A null feature is reported as ArgumentNullException rather than as a false
					// result.
					if (intersect == null)
					{
						throw new ArgumentNullException("objIntersect");
					}
					List<int> list = Enumerable.Range(count + 1, iSEDocument.Constructions.Count - count).ToList();
					list.Add(targetIndex);
					// A target body with no facets at BodyFaceTolerance after intersecting stops
					// the comparison with ZeroThicknessPartCompareException.
					if (((SolidEdge.Geometry.Interop.Body)iSEDocument.Constructions.Item(targetIndex).Body).FacetCount[AppConstants.BodyFaceTolerance] == 0)
					{
						throw new ZeroThicknessPartCompareException();
					}
					object errorString = string.Empty;
					FeatureStatusConstants status = intersect.GetStatusEx(out errorString);
					// Unlike SubtractModels, bodies are copied only when the intersect succeeded.
					if (status == FeatureStatusConstants.igFeatureOK)
					{
						AddBodiesByTag(outDocument, iSEDocument, list, pieceType);
					}
					if (status != FeatureStatusConstants.igFeatureOK && (errorString?.ToString().Contains(AppConstants.BooleanOperationOnSolidFailed)).GetValueOrDefault())
					{
						return false;
					}
					return true;
				}
				finally
				{
					iSEDocument.Close(false);
				}
			}
		}

		/// <summary>
		/// Unions the bodies at toolIndexes into the target construction body. An empty index set
		/// needs no union and counts as success; otherwise success means the feature status is OK.
		/// </summary>
		private bool UnionConstructionBodies(ISEDocument workplace, int targetIndex, IEnumerable<int> toolIndexes)
		{
			if (!toolIndexes.Any())
			{
				return true;
			}
			object[] unionBodies = new object[1]
			{
				workplace.Constructions.Item(targetIndex).Body
			};
			object[] array = toolIndexes.Select((int x) => (object)workplace.Constructions.Item(x).Body).ToArray();
			Unions unions = workplace.Constructions.Item(targetIndex).Unions;
			int count = unionBodies.Count();
			Array targets = unionBodies;
			Array tools = array;
			Union union = unions.Add(count, ref targets, array.Count(), ref tools, SETargetDesignBodyOption.igCreateMultipleDesignBodiesOnNonManifoldOption, SETargetConstructionBodyOption.igCreateMultipleConstructionBodiesOnNonManifoldOption);
			object errorString = string.Empty;
			if (union.GetStatusEx(out errorString) != FeatureStatusConstants.igFeatureOK)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Builds DesignBodyName_n_pieceType with n equal to the model count plus 2; for example, 3
		/// models give n = 5. GetBodyVolume, ContainsPiece and DistinguishFace find pieces by
		/// matching the pieceType suffix with Contains.
		/// </summary>
		private string GetDesignBodyName(ISEDocument document, string pieceType)
		{
			return $"{AppConstants.DesignBodyName}_{document.Models.Count + 2}_{pieceType}";
		}

		/// <summary>
		/// For each construction index, reads its body. If the body is readable, adds a design body
		/// named for pieceType to outDocument and brings the body in by its tag; a COMException on
		/// reading is logged and that index is skipped.
		/// </summary>
		private void AddBodiesByTag(ISEDocument outDocument, ISEDocument workplace, IEnumerable<int> bodyIndexes, string pieceType)
		{
			foreach (int bodyIndex in bodyIndexes)
			{
				ConstructionModel target = workplace.Constructions.Item(bodyIndex);
				SolidEdge.Geometry.Interop.Body body = null;
				try
				{
					body = (SolidEdge.Geometry.Interop.Body)target.Body;
				}
				catch (System.Runtime.InteropServices.COMException)
				{
					Logger.Warning($"AddBodiesByTag can't read body/construction in '{outDocument.FullName}' at index {bodyIndex}");
				}
				if (body != null)
				{
					outDocument.AddBody(GetDesignBodyName(outDocument, pieceType));
					outDocument.AddBodyByTag(body.Tag);
				}
			}
		}

		/// <summary>
		/// False for a document with no models; otherwise true when any body name contains
		/// pieceType.
		/// </summary>
		private bool ContainsPiece(ISEDocument document, string pieceType)
		{
			if (document.Models.Count > 0)
			{
				return document.Models.Cast<Model>().Any((Model x) => x.BodyName.Contains(pieceType));
			}
			return false;
		}

		/// <summary>
		/// Copies the reference and then the working model into the workplace as constructions and
		/// unions each model's constructions into its first one. Returns the two union target
		/// indices, or null if a union failed.
		/// </summary>
		private Tuple<int, int> SetConstructions(string workplaceName, string refDocName, string modDocName)
		{
			int num;
			int num2;
			using (ISEDocument iSEDocument = _request.Factory.LoadDocument(workplaceName))
			{
				CopyConstructions copyConstructions = null;
				CoordinateSystem coordinateSystem = null;
				CoordinateSystem coordinateSystem2 = null;
				try
				{
					iSEDocument.ModelingMode = ModelingModeConstants.seModelingModeOrdered;
					copyConstructions = iSEDocument.Constructions.CopyConstructions;
					using (ISEDocument iSEDocument2 = _request.Factory.LoadDocument(refDocName))
					{
						using (ISEDocument iSEDocument3 = _request.Factory.LoadDocument(modDocName))
						{
							int num3 = -1;
							int num4 = -1;
							// With alignment on, each model is placed through a coordinate system
							// added to the workplace. That system is built from the model's own
							// coordinate system, picked by the index in the settings.
							if (_request.Settings.IsAlignmentEnabled)
							{
								coordinateSystem = iSEDocument2.CoordinateSystems.Item(_request.Settings.ReferenceModelCoordinateSystemIndex);
								Array transformation = MatrixHelper.GetTransformation(ref coordinateSystem);
								CoordinateSystem coordinateSystem3 = iSEDocument.AddCSByMatrix(transformation);
								copyConstructions.Add(refDocName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, coordinateSystem3, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
								// Every construction so far comes from the reference, so this
								// count is the reference's construction count; num4 below is what
								// the working copy added.
								num3 = iSEDocument.Constructions.Count;
								coordinateSystem2 = iSEDocument3.CoordinateSystems.Item(_request.Settings.WorkingModelCoordinateSystemIndex);
								Array transformation2 = MatrixHelper.GetTransformation(ref coordinateSystem2);
								CoordinateSystem coordinateSystem4 = iSEDocument.AddCSByMatrix(transformation2);
								copyConstructions.Add(modDocName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, coordinateSystem4, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
								num4 = iSEDocument.Constructions.Count - num3;
							}
							else
							{
								copyConstructions.Add(refDocName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
								num3 = iSEDocument.Constructions.Count;
								copyConstructions.Add(modDocName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
								num4 = iSEDocument.Constructions.Count - num3;
							}
							// Reference constructions start at index 1 and working ones follow
							// them. Example: 3 reference and 2 working constructions give targets
							// 1 and 4, with tools 2 and 3 for the reference and 5 for the working
							// model. Each model must add at least one construction, or Range gets
							// a negative count and throws.
							num = 1;
							num2 = num + num3;
							// The && skips the working union when the reference union fails.
							bool flag = UnionConstructionBodies(iSEDocument, num, Enumerable.Range(num + 1, num3 - 1)) && UnionConstructionBodies(iSEDocument, num2, Enumerable.Range(num2 + 1, num4 - 1));
							iSEDocument2.Close(false);
							iSEDocument3.Close(false);
							if (!flag)
							{
								return null;
							}
						}
					}
				}
				finally
				{
					// Runs on the null return as well: the workplace is closed with true and the
					// COM references are dropped.
					iSEDocument.Close(true);
					copyConstructions = null;
					coordinateSystem2 = null;
					coordinateSystem = null;
				}
			}
			return new Tuple<int, int>(num, num2);
		}
	}
}
