using PartCompare.Application.Interfaces;
using SolidEdge.Constant.Interop;

namespace PartCompare.Domain.Entities
{
    /// <summary>Represents Document Report Options.</summary>
    /// <remarks>Implements the <see cref="IStorable" /></remarks>
    /// <seealso cref="IStorable" />
    public class ReportOptions : IStorable
    {
        /// <summary>Gets or sets <c>true</c> to include back view in the report.</summary>
        public bool BackView { get; set; }
        /// <summary>Gets or sets <c>true</c> to include bottom view in the report.</summary>
        public bool BottomView { get; set; }
        /// <summary>Gets or sets <c>true</c> to include right side view in the report.</summary>
        public bool RightSideView { get; set; }
        /// <summary>Gets or sets <c>true</c> to include front view in the report.</summary>
        public bool FrontView { get; set; } = true;
        /// <summary>Gets or sets <c>true</c> to include top view in the report.</summary>
        public bool TopView { get; set; } = true;
        /// <summary>Gets or sets <c>true</c> to include left side view in the report.</summary>
        public bool LeftSideView { get; set; } = true;
        /// <summary>Gets or sets linear units for the measured values in the report.</summary>
        public UnitOfMeasureLengthReadoutConstants LinearUnits { get; set; }
        /// <summary>Gets or sets mass units for the measured values in the report.</summary>
        public UnitOfMeasureMassReadoutConstants MassUnits { get; set; }

        /// <summary>Save data per the implementing class details.</summary>
        /// <param name="settingsStorage">Settings Storage adapter.</param>
        public void Save(ISettingsStorage settingsStorage)
        {
            // These keys must match the ones read in Load; a renamed key silently falls back to
            // the default on the next load.
            settingsStorage.Put("LinearUnits", LinearUnits);
            settingsStorage.Put("MassUnits", MassUnits);
            settingsStorage.Put("BackView", BackView);
            settingsStorage.Put("BottomView", BottomView);
            settingsStorage.Put("FrontView", FrontView);
            settingsStorage.Put("LeftSideView", LeftSideView);
            settingsStorage.Put("RightSideView", RightSideView);
            settingsStorage.Put("TopView", TopView);
        }

        /// <summary>Load data per the implementing class details.</summary>
        /// <param name="settingsStorage">Settings Storage adapter</param>
        public void Load(ISettingsStorage settingsStorage)
        {
            // LinearUnits must load before MassUnits, because the mass default is derived from it.
            LinearUnits = settingsStorage.Get("LinearUnits", LinearUnits);
            // With no stored mass unit, the default follows the loaded linear unit. For example, a
            // stored millimeter with no mass entry gives kilogram, and a stored inch gives pound
            // mass.
            MassUnits = settingsStorage.Get("MassUnits", GetDefaultMassUnits(LinearUnits));
            // The current property values act as defaults, so front, top and left side views are
            // on and back, bottom and right side are off unless stored.
            BackView = settingsStorage.Get("BackView", BackView);
            BottomView = settingsStorage.Get("BottomView", BottomView);
            FrontView = settingsStorage.Get("FrontView", FrontView);
            LeftSideView = settingsStorage.Get("LeftSideView", LeftSideView);
            RightSideView = settingsStorage.Get("RightSideView", RightSideView);
            TopView = settingsStorage.Get("TopView", TopView);
        }

        /// <summary>
        /// Gets the default mass units based on the linear units.
        /// </summary>
        /// <param name="base">The linear units. This sets the default mass unit appropriately.</param>
        /// <returns></returns>
        private UnitOfMeasureMassReadoutConstants GetDefaultMassUnits(UnitOfMeasureLengthReadoutConstants @base)
        {
            // Only these metric length units map to kilogram; every other value, including any
            // enum value not listed, gets pound mass.
            if (@base == UnitOfMeasureLengthReadoutConstants.seLengthNanometer
                || @base == UnitOfMeasureLengthReadoutConstants.seLengthMillimeter
                || @base == UnitOfMeasureLengthReadoutConstants.seLengthCentimeter
                || @base == UnitOfMeasureLengthReadoutConstants.seLengthMeter
                || @base == UnitOfMeasureLengthReadoutConstants.seLengthKilometer)
            {
                return UnitOfMeasureMassReadoutConstants.seMassKilogram;
            }
            return UnitOfMeasureMassReadoutConstants.seMassPoundMass;
        }
    }
}
