/*
 * Builds a flat list of name/value records describing one Solid Edge document, for side-by-side
 * comparison. The public factory first copies every property-set entry of the source document. It
 * then aligns the measure units of a temporary document with the source and the requested length
 * and mass units. Last, it computes physical properties through that temporary document and
 * formats them with its units. Because formatting reads the temporary document's units, the unit
 * step must run before the physical-property step. The collected records are exposed by
 * enumerating the object.
 */
using SolidEdge.Constant.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace PartCompare.Domain.Entities
{
    /// <summary>
    /// Read-only sequence of the collected properties. It can only be built through Create, so
    /// every instance is filled before anyone enumerates it.
    /// </summary>
    public class DocumentProperties : IEnumerable<DocumentProperty>
    {
        /// <summary>
        /// The source document's FullName. It is stamped onto every record as the owning document.
        /// </summary>
        public string DocumentName { get; }

        /// <summary>
        /// Filled only inside Create: document properties come first, then physical properties.
        /// Enumeration returns them in that order.
        /// </summary>
        private List<DocumentProperty> _properties = new List<DocumentProperty>();

        private DocumentProperties(ISEDocument document)
        {
            DocumentName = document.FullName;
        }

        /// <summary>
        /// Maps each length readout to the area readout and the volume readout used with it. Each
        /// array holds exactly one area value and one volume value, and GetAreaVolumeUnits picks
        /// between them by type, not by position. A length value missing from this table makes the
        /// lookup in GetAreaVolumeUnits throw KeyNotFoundException.
        /// </summary>
        private Dictionary<UnitOfMeasureLengthReadoutConstants, object[]> _unitsMapping =
            new Dictionary<UnitOfMeasureLengthReadoutConstants, object[]>()
        {
            {UnitOfMeasureLengthReadoutConstants.seLengthCentimeter,    new object[]{UnitOfMeasureAreaReadoutConstants.seAreaCentimeterSquared, UnitOfMeasureVolumeReadoutConstants.seVolumeCentimeterCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthChain,         new object[]{UnitOfMeasureAreaReadoutConstants.seAreaYardSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthFoot,          new object[]{UnitOfMeasureAreaReadoutConstants.seAreaFootSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeFootCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthFootAbbr,      new object[]{UnitOfMeasureAreaReadoutConstants.seAreaFootSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeFootCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthFootInch,      new object[]{UnitOfMeasureAreaReadoutConstants.seAreaFootSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeFootCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthFootInchAbbr,  new object[]{UnitOfMeasureAreaReadoutConstants.seAreaFootSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeFootCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthFurlong,       new object[]{UnitOfMeasureAreaReadoutConstants.seAreaMileSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthHundredth,     new object[]{UnitOfMeasureAreaReadoutConstants.seAreaInchSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeInchCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthInch,          new object[]{UnitOfMeasureAreaReadoutConstants.seAreaInchSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeInchCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthInchAbbr,      new object[]{UnitOfMeasureAreaReadoutConstants.seAreaInchSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeInchCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthKilometer,     new object[]{UnitOfMeasureAreaReadoutConstants.seAreaKilometerSquared,  UnitOfMeasureVolumeReadoutConstants.seVolumeMiterCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthMeter,         new object[]{UnitOfMeasureAreaReadoutConstants.seAreaMeterSquared,      UnitOfMeasureVolumeReadoutConstants.seVolumeMiterCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthMile,          new object[]{UnitOfMeasureAreaReadoutConstants.seAreaMileSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthMillimeter,    new object[]{UnitOfMeasureAreaReadoutConstants.seAreaMillimeterSquared, UnitOfMeasureVolumeReadoutConstants.seVolumeMillimeterCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthNanometer,     new object[]{UnitOfMeasureAreaReadoutConstants.seAreaMillimeterSquared, UnitOfMeasureVolumeReadoutConstants.seVolumeMillimeterCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthPole,          new object[]{UnitOfMeasureAreaReadoutConstants.seAreaYardSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthRod,           new object[]{UnitOfMeasureAreaReadoutConstants.seAreaYardSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthTenth,         new object[]{UnitOfMeasureAreaReadoutConstants.seAreaInchSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeInchCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthThousandth,    new object[]{UnitOfMeasureAreaReadoutConstants.seAreaInchSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeInchCubed}},
            {UnitOfMeasureLengthReadoutConstants.seLengthYard,          new object[]{UnitOfMeasureAreaReadoutConstants.seAreaYardSquared,       UnitOfMeasureVolumeReadoutConstants.seVolumeYardCubed}},
        };

        /// <summary>
        /// srcDocument supplies the property sets, variables and coordinate systems. tmpDocument is
        /// a scratch document that receives a copied body and whose units control formatting.
        /// csIndex selects a coordinate system of the source and is used only when
        /// isAlignmentEnabled is true. Exceptions from the physical-property step are logged and
        /// then escape to the caller.
        /// </summary>
        public static DocumentProperties Create(ISEDocument srcDocument, ISEDocument tmpDocument, UnitOfMeasureLengthReadoutConstants linearUnits, UnitOfMeasureMassReadoutConstants massUnits, bool isAlignmentEnabled, int csIndex)
        {
            var documentProperties = new DocumentProperties(srcDocument);
            documentProperties
                ._properties
                .AddRange(documentProperties.GetDocumentProperties(srcDocument));
            // Must precede GetPhysicalProperties, because that method's formatter reads
            // tmpDocument.UnitsOfMeasure. Reversing the order would format values in the temporary
            // document's previous units.
            documentProperties.SetUnits(srcDocument, tmpDocument, linearUnits, massUnits);
            documentProperties
                ._properties
                .AddRange(documentProperties.GetPhysicalProperties(tmpDocument, srcDocument, isAlignmentEnabled, csIndex));
            return documentProperties;
        }

        /// <summary>
        /// Returns an empty list for a null document. Otherwise it walks every property set and
        /// keeps every non-empty entry.
        /// </summary>
        private IEnumerable<DocumentProperty> GetDocumentProperties(ISEDocument srcDocument)
        {
            var list = new List<DocumentProperty>();
            if (srcDocument == null)
            {
                return list;
            }
            // The property-set collection is cast and filtered with OfType, so items that are not
            // Properties objects are skipped.
            foreach (var propertySet in ((PropertySets)srcDocument.Properties).OfType<Properties>())
            {
                // Each property is handled as dynamic, so Name and Value are resolved at run time.
                foreach (dynamic property in propertySet)
                {
                    // A property passes if its name is not excluded. Entries of the custom set
                    // always pass, even when their name appears in the exclusion list.
                    if (property != null &&
                        (!AppConstants.ExcludedProperties.Contains(property.Name) || propertySet.Name == AppConstants.CustomPropertySetName))
                    {
                        // Starts at the not-available marker. Any exception from reading Value, or
                        // from the status lookup in MapPropertyValue, is swallowed and leaves this
                        // marker in place instead of aborting the scan.
                        object value = AppConstants.NA;
                        try
                        {
                            value = MapPropertyValue(property.Name, property.Value);
                        }
                        catch { }
                        var documentProperty = new DocumentProperty(DocumentName, propertySet.Name, property.Name, value);
                        // Records that DocumentProperty reports as empty are dropped.
                        if (!documentProperty.IsEmpty)
                        {
                            list.Add(documentProperty);
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Returns an empty list when there is no temporary document. Parts and assemblies take
        /// different routes to the same output variables, and one shared block then turns those
        /// variables into records.
        /// </summary>
        private IEnumerable<DocumentProperty> GetPhysicalProperties(ISEDocument tmpDocument, ISEDocument srcDocument, bool isAlignmentEnabled, int csIndex)
        {
            var list = new List<DocumentProperty>();
            if (tmpDocument == null)
            {
                return list;
            }

            try
            {
                // Output properties
                double outDensity = 0;
                // Array sizes match the slicing further down: 3 values for each centre point and
                // the radii, 6 for the global inertia (two triples), 3 for the principal moments,
                // and 9 for the principal axes (three triples). These double arrays start as
                // zeros, so any value a branch does not write is reported as zero.
                double outAccuracy = 0;
                double outArea = 0;
                double outVolume = 0;
                double outMass = 0;
                Array outCenterOfGravity = Array.CreateInstance(typeof(double), 3);
                Array outCenterOfVolume = Array.CreateInstance(typeof(double), 3);
                Array outGlobalMsOfInertia = Array.CreateInstance(typeof(double), 6);
                Array outPrincipalMsOfInertia = Array.CreateInstance(typeof(double), 3);
                Array outPrincipalAxes = Array.CreateInstance(typeof(double), 9);
                Array outRadiiOfGyration = Array.CreateInstance(typeof(double), 3);
                double outAchievedAccuracy = 0;
                // Other data
                int status = 0;
                // Function to format
                Func<UnitTypeConstants, double, string> format = (t, v) =>
                {
                    // NaN becomes the not-available marker. Any other value is formatted with the
                    // temporary document's units, which SetUnits has already set.
                    return double.IsNaN(v) ? AppConstants.NA : tmpDocument.UnitsOfMeasure.FormatUnit((int)t, v, Type.Missing).ToString();
                };
                // Defining document type
                if (srcDocument.Type != DocumentTypeConstants.igAssemblyDocument)
                {
                    // Non-assembly route: the source is copied into the temporary document as a
                    // model, and that copy is measured.
                    Model tmpPart = null;
                    if (isAlignmentEnabled)
                    {
                        // With alignment on, the source coordinate system at csIndex is turned
                        // into a matrix. A matching system is added to the temporary document, and
                        // the part is copied relative to it, so the results are expressed in that
                        // frame.
                        var cs = (CoordinateSystem)srcDocument.CoordinateSystems.Item(csIndex);
                        var tCS1 = tmpDocument.AddCSByMatrix(Utils.MatrixHelper.GetTransformation(ref cs));
                        tmpPart = tmpDocument.AddCopiedPartEx(DocumentName, tCS1, true, false);
                    }
                    else
                    {
                        tmpPart = tmpDocument.AddCopiedPartEx(DocumentName, null, true, false);
                    }
                    // Density and accuracy are read from the source document's variables. The Get
                    // call below also returns them through out parameters, so the Compute call
                    // receives whatever values they hold after that call.
                    outDensity = ((variable)srcDocument.Variables.Item(AppConstants.PhysicalProperties_Density)).Value;
                    outAccuracy = ((variable)srcDocument.Variables.Item(AppConstants.PhysicalProperties_Accuracy)).Value;
                    tmpPart.GetPhysicalProperties(out status, out outDensity, out outAccuracy, out outVolume, out outArea, out outMass,
                                                 ref outCenterOfGravity, ref outCenterOfVolume, ref outGlobalMsOfInertia,
                                                 ref outPrincipalMsOfInertia, ref outPrincipalAxes, ref outRadiiOfGyration,
                                                 out outAchievedAccuracy);
                    // When the status returned by the Get call equals 2, the properties are
                    // recomputed with ComputePhysicalProperties, which also rewrites status.
                    if (status == 2)
                    {
                        tmpPart.ComputePhysicalProperties(outDensity, outAccuracy, out outVolume, out outArea, out outMass,
                                             ref outCenterOfGravity, ref outCenterOfVolume, ref outGlobalMsOfInertia,
                                             ref outPrincipalMsOfInertia, ref outPrincipalAxes, ref outRadiiOfGyration,
                                             out outAchievedAccuracy, out status);
                    }
                    tmpPart = null;
                }
                else if (srcDocument.PhysicalProperties != null)
                {
                    // Assembly route: stale assembly physical properties are refreshed before they
                    // are read.
                    if (!srcDocument.PhysicalProperties.IsUpToDate)
                    {
                        srcDocument.PhysicalProperties.Update();
                    }
                    var outAlignedStruct = false;
                    var outFullyUptoDateWrtOccurences = false;
                    Array CofG = Array.CreateInstance(typeof(double), 3);
                    Array COV = Array.CreateInstance(typeof(double), 3);
                    Array MofI = Array.CreateInstance(typeof(double), 3);
                    Array PMofI = Array.CreateInstance(typeof(double), 3);
                    Array GMofI = Array.CreateInstance(typeof(double), 6);
                    // Defaults to the first coordinate system. The system at csIndex is used only
                    // when alignment is enabled and the index is not 1.
                    CoordinateSystem coordinateSystem = (CoordinateSystem)srcDocument.CoordinateSystems.Item(1);
                    if (isAlignmentEnabled && csIndex != 1)
                    {
                        coordinateSystem = (CoordinateSystem)srcDocument.CoordinateSystems.Item(csIndex);
                    }
                    var pp = srcDocument.PhysicalProperties;
                    // This call fills mass, volume, area, centre of gravity, centre of volume,
                    // global inertia and radii. COV, MofI, PMofI and GMofI are local scratch
                    // arrays that are never read afterwards. Density, achieved accuracy, status,
                    // principal moments and principal axes keep their initial zeros on this route.
                    pp.GetAsmPhysicalPropsRelativeToCoordSystem(coordinateSystem, out outMass, out outVolume, out outArea, ref outCenterOfGravity,
                        ref outCenterOfVolume, ref outGlobalMsOfInertia, ref COV, ref MofI, ref PMofI, ref GMofI,
                        ref outRadiiOfGyration, out outFullyUptoDateWrtOccurences, out outAlignedStruct);
                }
                // Process results
                if (srcDocument.Type != DocumentTypeConstants.igAssemblyDocument)
                {
                    // Area is reported only for non-assembly documents. An assembly's record list
                    // therefore has one entry fewer.
                    list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.Area, format(UnitTypeConstants.igUnitArea, outArea)));
                }
                list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.Density, format(UnitTypeConstants.igUnitDensity, outDensity)));
                list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.Volume, format(UnitTypeConstants.igUnitVolume, outVolume)));
                list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.Mass, format(UnitTypeConstants.igUnitMass, outMass)));
                // Achieved accuracy is stored as the raw double, not passed through the unit
                // formatter.
                list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.RelativeAccuracyAchieved, outAchievedAccuracy));
                list.Add(new DocumentProperty(DocumentName, AppConstants.PhysicalProperties, AppConstants.Status, MapPhysicalPropertiesStatus((PhysicalPropertiesStatusConstants)status)));
                // OfType<double> flattens the interop Array into a plain double array so LINQ
                // slicing can be used.
                var xyz1 = outCenterOfGravity.OfType<double>().ToArray();
                list.Add(new DocumentProperty(DocumentName, AppConstants.CenterOfGravity, AppConstants.XYZ, ArrayToString(xyz1, format, 3, UnitTypeConstants.igUnitDistance)));
                var xyz2 = outCenterOfVolume.OfType<double>().ToArray();
                list.Add(new DocumentProperty(DocumentName, AppConstants.CenterOfVolume, AppConstants.XYZ, ArrayToString(xyz2, format, 3, UnitTypeConstants.igUnitDistance)));
                var inertia = outGlobalMsOfInertia.OfType<double>().ToArray();
                // The six global inertia values are split into two rows. Items 0 to 2 are labelled
                // IxxIyyIzz and items 3 to 5 are labelled IxyIxzIyz.
                list.Add(new DocumentProperty(DocumentName, AppConstants.GlobalMomentsOfInertia, AppConstants.IxxIyyIzz, ArrayToString(inertia.Take(3), format, 3, UnitTypeConstants.igUnitMassMomentOfInertia)));
                list.Add(new DocumentProperty(DocumentName, AppConstants.GlobalMomentsOfInertia, AppConstants.IxyIxzIyz, ArrayToString(inertia.Skip(3).Take(3), format, 3, UnitTypeConstants.igUnitMassMomentOfInertia)));
                var principalMoments = outPrincipalMsOfInertia.OfType<double>().ToArray();
                list.Add(new DocumentProperty(DocumentName, AppConstants.PrincipalMomentsOfInertia, AppConstants.IxxIyyIzz, ArrayToString(principalMoments, format, 3, UnitTypeConstants.igUnitMassMomentOfInertia)));
                var principalAxes = outPrincipalAxes.OfType<double>().ToArray();
                // The nine axis values are read as three consecutive triples: items 0 to 2, 3 to 5
                // and 6 to 8.
                list.Add(new DocumentProperty(DocumentName, AppConstants.PrincipalAxes, AppConstants.X1Y1Z1, ArrayToString(principalAxes.Take(3), format, 3, UnitTypeConstants.igUnitDistance)));
                list.Add(new DocumentProperty(DocumentName, AppConstants.PrincipalAxes, AppConstants.X2Y2Z2, ArrayToString(principalAxes.Skip(3).Take(3), format, 3, UnitTypeConstants.igUnitDistance)));
                list.Add(new DocumentProperty(DocumentName, AppConstants.PrincipalAxes, AppConstants.X3Y3Z3, ArrayToString(principalAxes.Skip(6).Take(3), format, 3, UnitTypeConstants.igUnitDistance)));
                var radii = outRadiiOfGyration.OfType<double>().ToArray();
                // The three radii are formatted as one "(x, y, z)" line and then split back into
                // single strings. Each axis therefore becomes its own record, while still using
                // the same formatter.
                var radiiCoordinates = SplitCoordinates(ArrayToString(radii.Take(3), format, 3, UnitTypeConstants.igUnitDistance));
                list.Add(new DocumentProperty(DocumentName, AppConstants.RadiiOfGyration, AppConstants.XCoordindate, radiiCoordinates[0]));
                list.Add(new DocumentProperty(DocumentName, AppConstants.RadiiOfGyration, AppConstants.YCoordinate, radiiCoordinates[1]));
                list.Add(new DocumentProperty(DocumentName, AppConstants.RadiiOfGyration, AppConstants.ZCoordinate, radiiCoordinates[2]));
            }
            catch (Exception ex)
            {
                // The error is logged and rethrown. Create then fails as a whole, and no partial
                // physical list is kept.
                Logger.Error(ex);
                throw;
            }

            return list;
        }
        /// <summary>
        /// Synchronizes the temporary document measure units with the source document and the requested units.
        /// </summary>
        private void SetUnits(ISEDocument srcDocument, ISEDocument tmpDocument, UnitOfMeasureLengthReadoutConstants linearUnits, UnitOfMeasureMassReadoutConstants massUnits)
        {
            // Indexes both unit collections by unit type. ToDictionary throws if a collection
            // holds the same type twice.
            var srcUnits = ((IEnumerable)srcDocument.UnitsOfMeasure)
                .OfType<UnitOfMeasure>()
                .ToDictionary(x => x.Type, x => x);
            var tmpUnits = ((IEnumerable)tmpDocument.UnitsOfMeasure)
                .OfType<UnitOfMeasure>()
                .ToDictionary(x => x.Type, x => x);
            // Copies every unit setting from the source into the temporary document. A type
            // present in the source but absent from the temporary document makes the indexer throw
            // KeyNotFoundException.
            foreach (var type in srcUnits.Keys)
            {
                tmpUnits[type].Units = srcUnits[type].Units;
            }
            // Derived units are overridden only when the copied length or mass units differ from
            // the requested ones. When both already match, the source's area, volume and density
            // settings stay as copied. Example: requesting inch and pound mass gives inch-squared
            // area, inch-cubed volume and pound-mass-per-inch-cubed density.
            if (tmpUnits[UnitTypeConstants.igUnitDistance].Units != (int)linearUnits || tmpUnits[UnitTypeConstants.igUnitMass].Units != (int)massUnits)
            {
                tmpUnits[UnitTypeConstants.igUnitDistance].Units = (int)linearUnits;
                tmpUnits[UnitTypeConstants.igUnitMass].Units = (int)massUnits;

                // The type argument is a nullable enum, so a length with no matching entry in the
                // array yields null and leaves that unit as copied.
                var areaUnits = GetAreaVolumeUnits<UnitOfMeasureAreaReadoutConstants?>(linearUnits);
                if (areaUnits != null)
                {
                    tmpUnits[UnitTypeConstants.igUnitArea].Units = (int)areaUnits;
                }

                var volumeUnits = GetAreaVolumeUnits<UnitOfMeasureVolumeReadoutConstants?>(linearUnits);
                if (volumeUnits != null)
                {
                    tmpUnits[UnitTypeConstants.igUnitVolume].Units = (int)volumeUnits;
                }

                var densityUnits = GetDensityUnits(linearUnits, massUnits);
                if (densityUnits != null)
                {
                    tmpUnits[UnitTypeConstants.igUnitDensity].Units = (int)densityUnits;
                }
            }
        }

        /// <summary>
        /// Picks the first mapped value whose boxed type matches T. For example, seLengthFoot with
        /// T as the nullable area type gives seAreaFootSquared, and with the nullable volume type
        /// gives seVolumeFootCubed. If nothing matches, the null from FirstOrDefault casts to a
        /// null nullable.
        /// </summary>
        private T GetAreaVolumeUnits<T>(UnitOfMeasureLengthReadoutConstants linearUnits)
        {
            return (T)_unitsMapping[linearUnits].FirstOrDefault(x => x is T);
        }

        /// <summary>
        /// The mass unit chooses the density family, and the length unit then picks the volume
        /// base. A mass outside every branch returns null, so SetUnits leaves density as copied
        /// from the source.
        /// </summary>
        private UnitOfMeasureDensityReadoutConstants? GetDensityUnits(UnitOfMeasureLengthReadoutConstants linearUnits, UnitOfMeasureMassReadoutConstants massUnits)
        {
            var lengthFtX = new List<UnitOfMeasureLengthReadoutConstants>()
            {
                UnitOfMeasureLengthReadoutConstants.seLengthFoot,
                UnitOfMeasureLengthReadoutConstants.seLengthFootAbbr,
                UnitOfMeasureLengthReadoutConstants.seLengthFootInch,
                UnitOfMeasureLengthReadoutConstants.seLengthFootInchAbbr,
            };
            if (massUnits == UnitOfMeasureMassReadoutConstants.seMassPoundMass)
            {
                // Pound mass pairs with foot-cubed for the four foot readouts and with inch-cubed
                // for every other length. For example, yard gives pound mass per inch cubed.
                return lengthFtX.Contains(linearUnits)
                    ? UnitOfMeasureDensityReadoutConstants.seDensityPoundMassPerFootCubed
                    : UnitOfMeasureDensityReadoutConstants.seDensityPoundMassPerInchCubed;
            }
            else if ((int)massUnits == 0)
            {
                // A mass value of 0 always maps to slug per foot cubed, whatever the length unit.
                return UnitOfMeasureDensityReadoutConstants.seDensitySlugPerFootCubed;
            }
            else if (massUnits == UnitOfMeasureMassReadoutConstants.seMassSlinch)
            {
                return UnitOfMeasureDensityReadoutConstants.seDensitySlinchPerFootCubed;
            }
            else if (new List<UnitOfMeasureMassReadoutConstants>()
            {
                UnitOfMeasureMassReadoutConstants.seMassKilogram,
                UnitOfMeasureMassReadoutConstants.seMassNetTon,
                UnitOfMeasureMassReadoutConstants.seMassTon,
                UnitOfMeasureMassReadoutConstants.seMassTonne
            }.Contains(massUnits))
            {
                // For the kilogram and ton group, centimetre and millimetre or nanometre get their
                // own cubed bases, and every other length falls back to per metre cubed. For
                // example, kilogram with inch gives kilogram per metre cubed.
                switch (linearUnits)
                {
                    case UnitOfMeasureLengthReadoutConstants.seLengthCentimeter:
                        return UnitOfMeasureDensityReadoutConstants.seDensityKilogramPerCentimeterCubed;
                    case UnitOfMeasureLengthReadoutConstants.seLengthMillimeter:
                    case UnitOfMeasureLengthReadoutConstants.seLengthNanometer:
                        return UnitOfMeasureDensityReadoutConstants.seDensityKilogramPerMillimeterCubed;
                    default:
                        return UnitOfMeasureDensityReadoutConstants.seDensityKilogramPerMeterCubed;
                }
            }
            else if (new List<UnitOfMeasureMassReadoutConstants>()
            {
                UnitOfMeasureMassReadoutConstants.seMassGram,
                UnitOfMeasureMassReadoutConstants.seMassMegagram,
            }.Contains(massUnits))
            {
                // For gram and megagram, centimetre and metre or kilometre are matched explicitly,
                // and every other length falls back to per millimetre cubed. For example, gram
                // with foot gives gram per millimetre cubed.
                switch (linearUnits)
                {
                    case UnitOfMeasureLengthReadoutConstants.seLengthCentimeter:
                        return UnitOfMeasureDensityReadoutConstants.seDensityGramPerCentimeterCubed;
                    case UnitOfMeasureLengthReadoutConstants.seLengthMeter:
                    case UnitOfMeasureLengthReadoutConstants.seLengthKilometer:
                        return UnitOfMeasureDensityReadoutConstants.seDensityGramPerMeterCubed;
                    default:
                        return UnitOfMeasureDensityReadoutConstants.seDensityGramPerMillimeterCubed;
                }
            }
            return null;
        }

        /// <summary>
        /// Emits one "(a, b, c) " line per complete group of cols values, each followed by a
        /// newline. Trailing values that do not fill a group are dropped, and an empty input gives
        /// an empty string. Example: three values with cols 3 give one line. Values go through
        /// formatter, or through ToString when formatter is null.
        /// </summary>
        private string ArrayToString(IEnumerable<double> array, Func<UnitTypeConstants, double, string> formatter, int cols = 3, UnitTypeConstants unitType = UnitTypeConstants.igUnitDistance)
        {
            var doc = new StringBuilder();
            for (var i = 0; i < array.Count() / cols; i++)
            {
                doc.AppendLine($"({string.Join(", ", array.Skip(i * cols).Take(cols).Select(x => formatter != null ? formatter(unitType, x) : x.ToString()))}) ");
            }
            return doc.ToString();
        }

        private List<string> SplitCoordinates(string coordinates)
        {
            // Takes the text between the first '(' and the next ')', then splits it with the
            // configured comma pattern. An input without '(' makes the [1] index throw. With the
            // three-value input built by ArrayToString, the callers expect exactly three parts.
            return Regex.Split(coordinates.Split(new char[] { '(', ')' })[1], AppConstants.CoordinateSplitByComma).ToList();
        }

        /// <summary>
        /// Yields the stored records in insertion order.
        /// </summary>
        public IEnumerator<DocumentProperty> GetEnumerator()
        {
            return _properties.GetEnumerator();
        }
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private string MapPhysicalPropertiesStatus(PhysicalPropertiesStatusConstants key)
        {
            // Dictionary lookup by status. A status with no entry throws, and the catch in
            // GetPhysicalProperties logs it and rethrows it.
            return AppConstants.PhysicalPropertiesStatus_Names[key];
        }

        private object MapPropertyValue(string propertyName, object propertyValue)
        {
            // Only the status property is translated, by casting its value to DocumentStatus and
            // looking up its display name. A bad cast or a missing key throws, and
            // GetDocumentProperties turns that into the not-available marker. Every other value is
            // returned unchanged.
            if (propertyName == AppConstants.StatusPropertyName)
            {
                return AppConstants.DocumentStatus_Names[(DocumentStatus)propertyValue];
            }
            return propertyValue;
        }
    }
}
