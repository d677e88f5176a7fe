namespace SolidEdge.Framework.Interop {
    /// <summary>
    /// Specifies the access mode when opening a document file.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.DocumentAccess")]
    public enum DocumentAccess : int {
        /// <summary>
        /// Read/write access.
        /// </summary>
        igReadWrite = 0,
        /// <summary>
        /// Read only access.
        /// </summary>
        igReadOnly = 1,
        /// <summary>
        /// Read exclusive access.
        /// </summary>
        igReadExclusive = 2,
    }
    
    /// <summary>
    /// Specifies the document type.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.DocumentTypeConstants")]
    public enum DocumentTypeConstants : int {
        /// <summary>
        /// Solid Edge Part document.
        /// </summary>
        igPartDocument = 1,
        /// <summary>
        /// Solid Edge Draft document.
        /// </summary>
        igDraftDocument = 2,
        /// <summary>
        /// Solid Edge Assembly document.
        /// </summary>
        igAssemblyDocument = 3,
        /// <summary>
        /// Solid Edge Sheetmetal document.
        /// </summary>
        igSheetMetalDocument = 4,
        /// <summary>
        /// Unknown document.
        /// </summary>
        igUnknownDocument = 5,
        /// <summary>
        /// Weldment Part document.
        /// </summary>
        igWeldmentDocument = 6,
        /// <summary>
        /// Weldment assembly document.
        /// </summary>
        igWeldmentAssemblyDocument = 7,
        /// <summary>
        /// Synchronous Part document.
        /// </summary>
        igSyncPartDocument = 8,
        /// <summary>
        /// Synchronous Sheetmetal document.
        /// </summary>
        igSyncSheetMetalDocument = 9,
        /// <summary>
        /// Synchronous Assembly document.
        /// </summary>
        igSyncAssemblyDocument = 10,
        /// <summary>
        /// Assembly Viewer document.
        /// </summary>
        igAssemblyViewerDocument = 11,
        /// <summary>
        /// Part Viewer document.
        /// </summary>
        igPartViewerDocument = 12,
    }
    
    /// <summary>
    /// Specifies how links are updated when a document is opened.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.LinksUpdateOption")]
    public enum LinksUpdateOption : int {
        /// <summary>
        /// Links are not updated.
        /// </summary>
        igNoLinksUpdate = 0,
        /// <summary>
        /// Links are updated using the default path.
        /// </summary>
        igLinksUpdateWithDefpath = 1,
        /// <summary>
        /// Links are updated using the alternate path.
        /// </summary>
        igLinksUpdateWithAltPath = 2,
    }
    
    /// <summary>
    /// Specifies what to do if there is a notification waiting on a file when it is opened.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.NotifyOption")]
    public enum NotifyOption : int {
        /// <summary>
        /// Notify when the original document is changed.
        /// </summary>
        igNotifyWhenReadable = 0,
        /// <summary>
        /// Notify when the original document is changed or saved.
        /// </summary>
        igNotifyWhenWriteable = 1,
        /// <summary>
        /// Notify when the original document is available. Changes or saves are ignored.
        /// </summary>
        igNotifyWhenAvailable = 2,
        /// <summary>
        /// Do not notify when the original document changes.
        /// </summary>
        igNoNotify = 3,
        /// <summary>
        /// Notify when the original document closes.
        /// </summary>
        igNotifyWhenExclusive = 4,
    }
    
    /// <summary>
    /// Specifies the style of a modelessly displayed AutoButton.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.SeButtonStyle")]
    public enum SeButtonStyle : int {
        /// <summary>
        /// Default.
        /// </summary>
        seButtonAutomatic = 1,
        /// <summary>
        /// Text button.
        /// </summary>
        seButtonCaption = 2,
        /// <summary>
        /// Icon button.
        /// </summary>
        seButtonIcon = 3,
        /// <summary>
        /// Icon and text button.
        /// </summary>
        seButtonIconAndCaption = 4,
        /// <summary>
        /// Icon button with text below.
        /// </summary>
        seButtonIconAndCaptionBelow = 5,
        /// <summary>
        /// Check style button.
        /// </summary>
        seCheckButton = 6,
        /// <summary>
        /// Check style icon button.
        /// </summary>
        seCheckButtonAndIcon = 7,
        /// <summary>
        /// Radio style button.
        /// </summary>
        seRadioButton = 8,
    }
    
    /// <summary>
    /// Specifies how an add-in connects to Solid Edge.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.SeConnectMode")]
    public enum SeConnectMode : int {
        /// <summary>
        /// The add-in connects to Solid Edge at start-up.
        /// </summary>
        seConnectAtStartup = 1,
        /// <summary>
        /// The user connects the add-in to Solid Edge.
        /// </summary>
        seConnectByUser = 2,
        /// <summary>
        /// The add-in is connected to Solid Edge externally.
        /// </summary>
        seConnectExternally = 3,
    }
    
    /// <summary>
    /// Specifies how the add-in should disconnect from Solid Edge.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.SeDisconnectMode")]
    public enum SeDisconnectMode : int {
        /// <summary>
        /// The add-in is disconnecting due to the Solid Edge session shutting down.
        /// </summary>
        seDisconnectAtShutdown = 1,
        /// <summary>
        /// The user has requested the add-in to be disconnected.
        /// </summary>
        seDisconnectByUser = 2,
        /// <summary>
        /// The add-in is being disconnected externally.
        /// </summary>
        seDisconnectExternally = 3,
    }
    
    /// <summary>
    /// List of supported unit types for formatting and return by FormatUnit.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("8A7EFA3A-F000-11D1-BDFC-080036B4D502", "SolidEdge.Framework.Interop.UnitTypeConstants")]
    public enum UnitTypeConstants : int {
        /// <summary>
        /// Distance (e.g. meters, inches).
        /// </summary>
        igUnitDistance = 1,
        /// <summary>
        /// Angle (e.g. degrees, radians).
        /// </summary>
        igUnitAngle = 2,
        /// <summary>
        /// Mass (e.g. kilograms).
        /// </summary>
        igUnitMass = 3,
        /// <summary>
        /// Time (e.g. seconds).
        /// </summary>
        igUnitTime = 4,
        /// <summary>
        /// Temperature (e.g. degrees Fahrenheit, Celsius).
        /// </summary>
        igUnitTemperature = 5,
        /// <summary>
        /// Electric Charge (e.g. amperes).
        /// </summary>
        igUnitElectricCharge = 6,
        /// <summary>
        /// Luminous Intensity (e.g. candelas).
        /// </summary>
        igUnitLuminousIntensity = 7,
        /// <summary>
        /// Amount of Substance (e.g. moles).
        /// </summary>
        igUnitAmountOfSubstance = 8,
        /// <summary>
        /// Solid Angle (e.g. steradians).
        /// </summary>
        igUnitSolidAngle = 9,
        /// <summary>
        /// Angular Acceleration.
        /// </summary>
        igUnitAngularAcceleration = 10,
        /// <summary>
        /// Angular Momentum.
        /// </summary>
        igUnitAngularMomentum = 11,
        /// <summary>
        /// Angular Velocity.
        /// </summary>
        igUnitAngularVelocity = 12,
        /// <summary>
        /// Area.
        /// </summary>
        igUnitArea = 13,
        /// <summary>
        /// Body Force.
        /// </summary>
        igUnitBodyForce = 14,
        /// <summary>
        /// Coefficient of Thermal Expansion.
        /// </summary>
        igUnitCoefficientOfThermalExpansion = 15,
        /// <summary>
        /// Density.
        /// </summary>
        igUnitDensity = 16,
        /// <summary>
        /// Electrical Capacitance.
        /// </summary>
        igUnitElectricalCapacitance = 17,
        /// <summary>
        /// Electrical Conductance.
        /// </summary>
        igUnitElectricalConductance = 18,
        /// <summary>
        /// Electrical Field Strength.
        /// </summary>
        igUnitElectricalFieldStrength = 19,
        /// <summary>
        /// Electrical Inductance.
        /// </summary>
        igUnitElectricalInductance = 20,
        /// <summary>
        /// Electrical Potential.
        /// </summary>
        igUnitElectricalPotential = 21,
        /// <summary>
        /// Electrical Resistance.
        /// </summary>
        igUnitElectricalResistance = 22,
        /// <summary>
        /// Energy.
        /// </summary>
        igUnitEnergy = 23,
        /// <summary>
        /// Entropy.
        /// </summary>
        igUnitEntropy = 24,
        /// <summary>
        /// Film Coefficient.
        /// </summary>
        igUnitFilmCoefficient = 25,
        /// <summary>
        /// Force.
        /// </summary>
        igUnitForce = 26,
        /// <summary>
        /// Force/Area.
        /// </summary>
        igUnitForcePerArea = 27,
        /// <summary>
        /// Force/Distance.
        /// </summary>
        igUnitForcePerDistance = 28,
        /// <summary>
        /// Frequency.
        /// </summary>
        igUnitFrequency = 29,
        /// <summary>
        /// Heat Capacity.
        /// </summary>
        igUnitHeatCapacity = 30,
        /// <summary>
        /// Heat Flux/Area.
        /// </summary>
        igUnitHeatFluxPerArea = 31,
        /// <summary>
        /// Heat Flux/Distance.
        /// </summary>
        igUnitHeatFluxPerDistance = 32,
        /// <summary>
        /// Heat Source.
        /// </summary>
        igUnitHeatSource = 33,
        /// <summary>
        /// Illuminance.
        /// </summary>
        igUnitIlluminance = 34,
        /// <summary>
        /// Linear Acceleration.
        /// </summary>
        igUnitLinearAcceleration = 35,
        /// <summary>
        /// Linear/Angular.
        /// </summary>
        igUnitLinearPerAngular = 36,
        /// <summary>
        /// Linear Velocity.
        /// </summary>
        igUnitLinearVelocity = 37,
        /// <summary>
        /// Luminous Flux.
        /// </summary>
        igUnitLuminousFlux = 38,
        /// <summary>
        /// Magnetic Field Strength.
        /// </summary>
        igUnitMagneticFieldStrength = 39,
        /// <summary>
        /// Magnetic Flux.
        /// </summary>
        igUnitMagneticFlux = 40,
        /// <summary>
        /// Magnetic Flux Density.
        /// </summary>
        igUnitMagneticFluxDensity = 41,
        /// <summary>
        /// Mass/Flow Rate.
        /// </summary>
        igUnitMassFlowRate = 42,
        /// <summary>
        /// Mass Moment of Inertia.
        /// </summary>
        igUnitMassMomentOfInertia = 43,
        /// <summary>
        /// Mass/Area.
        /// </summary>
        igUnitMassPerArea = 44,
        /// <summary>
        /// Mass/Length.
        /// </summary>
        igUnitMassPerLength = 45,
        /// <summary>
        /// Momentum.
        /// </summary>
        igUnitMomentum = 46,
        /// <summary>
        /// Per Distance.
        /// </summary>
        igUnitPerDistance = 47,
        /// <summary>
        /// Power.
        /// </summary>
        igUnitPower = 48,
        /// <summary>
        /// Quantity of Electricity.
        /// </summary>
        igUnitQuantityOfElectricity = 49,
        /// <summary>
        /// Radiant Intensity.
        /// </summary>
        igUnitRadiantIntensity = 50,
        /// <summary>
        /// Rotational Stiffness.
        /// </summary>
        igUnitRotationalStiffness = 51,
        /// <summary>
        /// Second Moment of Area.
        /// </summary>
        igUnitSecondMomentOfArea = 52,
        /// <summary>
        /// Thermal Conductivity.
        /// </summary>
        igUnitThermalConductivity = 53,
        /// <summary>
        /// Viscosity dynamic.
        /// </summary>
        igUnitDynamicViscosity = 54,
        /// <summary>
        /// Viscosity kinematic.
        /// </summary>
        igUnitKinematicViscosity = 55,
        /// <summary>
        /// Volume.
        /// </summary>
        igUnitVolume = 56,
        /// <summary>
        /// Volume Flow Rate.
        /// </summary>
        igUnitVolumeFlowRate = 57,
        /// <summary>
        /// Scalar.
        /// </summary>
        igUnitScalar = 58,
        /// <summary>
        /// Torque.
        /// </summary>
        igUnitTorque = 59,
        /// <summary>
        /// Energy/Volume.
        /// </summary>
        igUnitEnergyDensity = 60,
        /// <summary>
        /// Pressure.
        /// </summary>
        igUnitPressure = 61,
        /// <summary>
        /// Heat Generation.
        /// </summary>
        igUnitHeatGeneration = 62,
        /// <summary>
        /// Temperature Gradient.
        /// </summary>
        igUnitTemperatureGradient = 63,
    }
    
    /// <summary>
    /// Class as list of documents.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.GuidAttribute("290D47B0-F718-11CD-8B57-080036181E02")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public partial interface Documents : System.Collections.IEnumerable {
        
        /// <summary>
        /// Returns the document object at the specified index.
        /// </summary>
        /// <param name="Index">Document name or Collection array index.</param>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Item(
                    [System.Runtime.InteropServices.In()]
                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }
    
    /// <summary>
    /// Face style used to render faces.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("7F5EF5C0-A66F-11CE-815F-08003601E504")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface FaceStyle {
        
        /// <summary>
        /// Returns the current face style name.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string StyleName {
            // The getter and setter both carry DispId 1 because the property is called through
            // IDispatch::Invoke, where one DISPID serves both the read and the write and only the
            // call kind differs. The value must match the number the running application assigns
            // to this property. A wrong number fails at call time, not at compile time. The string
            // comes back as a BSTR, which the marshaler copies into a managed string.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            // The new name is passed in as a BSTR built from the managed string. The In attribute
            // makes the value flow into the call only, so nothing is copied back afterwards. This
            // accessor keeps DispId 1, the same as the getter. If either number is changed on its
            // own, reads and writes will reach different members of the application object.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// The amount of ambient red color.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        float AmbientRed {
            // The colour parts are exposed as float, which travels through IDispatch as a
            // single-precision value. Passing a double-typed variable needs an explicit cast in
            // C#. The attribute gives no range for the value, so callers should treat it as
            // whatever the application reports and not assume bounds. The getter and setter share
            // DispId 18.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(18)]
            get;
            // Writing this value changes the face style inside the running CAD session, not a
            // local copy held by this tool. The setter must keep DispId 18 so that it stays paired
            // with the getter above.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(18)]
            set;
        }
        
        /// <summary>
        /// The amount of ambient green color.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        float AmbientGreen {
            // The green part follows the same pattern as the red one and uses DispId 19 for both
            // accessors. The three ambient parts are separate properties, each with its own round
            // trip to the application. A full colour is therefore read or written in three calls,
            // not as a single value.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(19)]
            get;
            // This accessor must keep DispId 19 so the write reaches the same property the getter
            // reads. It changes the style in the running session.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(19)]
            set;
        }
        
        /// <summary>
        /// The amount of ambient blue color.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        float AmbientBlue {
            // The blue part uses DispId 20 for both accessors. The ambient parts have the
            // consecutive numbers 18, 19 and 20 only because the application defines them so. A
            // maintainer must not work out a number from its neighbours; each one has to match the
            // application's own value.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(20)]
            get;
            // This accessor must keep DispId 20, the same number as the getter, so the write
            // reaches the same property the getter reads.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(20)]
            set;
        }
        
        /// <summary>
        /// An unique identifier for this style.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(75)]
        int StyleID {
            // StyleID has only a getter, so any attempt to assign to it fails to compile. It is
            // marshalled as a 32-bit int. DispId 75 is far from the numbers used by the colour
            // properties; this is allowed because IDispatch looks up members by number, not by
            // their order in this declaration.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(75)]
            get;
        }
    }
    
    /// <summary>
    /// Collection of face styles.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.GuidAttribute("A5E9BF70-A66F-11CE-815F-08003601E504")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface FaceStyles : System.Collections.IEnumerable {
        
        /// <summary>
        /// Returns the object at the specified index.
        /// </summary>
        /// <param name="Index">Face style name or Collection array index.</param>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Item(
                        [System.Runtime.InteropServices.In()]
                        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// The specified Collection object's enumerator.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// The number of objects in the collection.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int Count {
            // Count is read through DispId 3 and returns a 32-bit int. The Item method takes an
            // object Index, so the same call accepts either a style name or a position. The
            // accepted range of positions and the base of the numbering are set by the
            // application, not by this declaration.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            get;
        }
    }
    
    /// <summary>
    /// Interface used to notify the AddIn when various events occur.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0F539244-4816-11D2-B5AC-080036E8B802")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface ISEAddInEvents {
        
        /// <summary>
        /// Ribbon command notification.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnCommand([System.Runtime.InteropServices.In()] int CommandID);
        
        /// <summary>
        /// Ribbon command help notification.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnCommandHelp([System.Runtime.InteropServices.In()] int hFrameWnd, [System.Runtime.InteropServices.In()] int HelpCommandID, [System.Runtime.InteropServices.In()] int CommandID);
        
        /// <summary>
        /// Notification for displayed commands when the UI is about to update.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnCommandUpdateUI([System.Runtime.InteropServices.In()] int CommandID, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int CommandFlags, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] out string MenuItemText, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int BitmapID);
    }
    
    /// <summary>
    /// Interface which is implemented by an AddIn application.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D3F30AE5-2582-11D2-BAF9-080036230602")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface ISolidEdgeAddIn {
        
        /// <summary>
        /// AddIn connection notification.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnConnection([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Application, [System.Runtime.InteropServices.In()] SeConnectMode ConnectMode, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] AddIn AddInInstance);
        
        /// <summary>
        /// AddIn environment specific item connect notification.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnConnectToEnvironment([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string EnvCatID, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pEnvironmentDispatch, [System.Runtime.InteropServices.In()] bool bFirstTime);
        
        /// <summary>
        /// AddIn disconnection notification.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void OnDisconnection([System.Runtime.InteropServices.In()] SeDisconnectMode DisconnectMode);
    }
    
    /// <summary>
    /// Defines members that return flags indicating the enabled state of Team Center features.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("9214A28E-88FA-46E5-96D8-FA25882D6C6F")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public partial interface SolidEdgeTCE {
        
        /// <summary>
        /// Is in Team Center Enterprise mode.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610678278)]
        void GetTeamCenterMode(out bool bIsTeamCenterMode);
    }
    
    /// <summary>
    /// Represents a unit of measure.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("6FE25D8D-331E-4449-AC45-58D52B08AEEF")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface UnitOfMeasure {
        
        /// <summary>
        /// Returns a UnitTypeConstants enumeration value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        UnitTypeConstants Type {
            // Type is read-only and is marshalled as a UnitTypeConstants value. C# allows an enum
            // to hold any int, so a number that the enum does not list still comes through without
            // an error. Code that switches on this value should therefore keep a default branch.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            get;
        }
        
        /// <summary>
        /// Returns/sets a SeUnitsConstants enumeration value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int Units {
            // Units is declared as a plain int rather than as an enum. Any integer compiles here,
            // so the compiler cannot tell whether a value fits the unit type returned by Type. The
            // number read from this property is of the same kind as the Index argument that
            // FormatUnit takes.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            get;
            // Writing Units changes the unit of measure in the running session, not a copy held by
            // this tool. The setter must keep DispId 2 so that it stays paired with the getter
            // above.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            set;
        }
    }
    
    /// <summary>
    /// Collection of units of measure.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("431DF110-2D0D-11CF-9442-08003601E047")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface UnitsOfMeasure : System.Collections.IEnumerable {
        
        /// <summary>
        /// Return formated value.
        /// </summary>
        /// <param name="Index">SeUnitsConstants enumeration.</param>
        /// <param name="Dbus">Value in primary data base units.</param>
        /// <param name="PrecisionConstant">Precision constanst - could be integer or double.</param>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object FormatUnit(
                    [System.Runtime.InteropServices.In()] int Index, 
                    [System.Runtime.InteropServices.In()] double Dbus, 
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object PrecisionConstant);
    }
}
