/*
 * Declares late-bound COM bindings that let managed code read names from part-modeling objects. A
 * CoordinateSystems collection takes a name or a collection index in Item and returns a typed
 * CoordinateSystem, whose DisplayName gives that system's name. PartDocument and
 * SheetMetalDocument each expose only their FullName path. Each interface is tied to its COM
 * counterpart by its GUID, and its members are reached through IDispatch by DispId, so those
 * numbers must stay as they are for calls to land on the right property. Every property here is
 * get-only, so this binding reads values and never writes them.
 */
namespace SolidEdge.Part.Interop {
    /// <summary>
    /// Coordinate system interface (similar to a work plane).
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("A71C54E7-F998-11D2-BEE5-080036B4D502")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface CoordinateSystem {
        
        /// <summary>
        /// The name of the Coordinate System.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5046)]
        string DisplayName {
            // DisplayName has only this getter, so the property is read-only through this binding.
            // The DispId on the getter must equal the 5046 on the property, since the call is
            // dispatched by that number rather than by name. The BStr return is marshalled into a
            // managed string.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(5046)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }
    
    /// <summary>
    /// Coordinate System object interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("A71C54F3-F998-11D2-BEE5-080036B4D502")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface CoordinateSystems : System.Collections.IEnumerable {
        
        /// <summary>
        /// Returns the Coordinate System object at the specified index.
        /// </summary>
        /// <param name="Index">Coordinate System name or Collection array index.</param>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        CoordinateSystem Item(
                    [System.Runtime.InteropServices.In()]
                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }

    /// <summary>
    /// Part document object.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("23C52E80-4698-11CE-B307-0800363A1E02")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface PartDocument {
        
        /// <summary>
        /// The full name of the document including its path and extension.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        string FullName {
            // FullName uses DispId 9, the same number SheetMetalDocument uses for its FullName. A
            // document object can only be read through this interface if it answers to this
            // interface's GUID. A sheet metal document has to be cast to SheetMetalDocument
            // instead.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }

    /// <summary>
    /// SheetMetal Document is received from documents collection.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("DD8522E0-2375-11D0-AC05-080036FD1802")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface SheetMetalDocument {
        
        /// <summary>
        /// The full name of the document including its path and extension.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        string FullName {
            // This getter mirrors PartDocument.FullName with the same DispId 9 and BStr
            // marshalling, but it belongs to an interface with a different GUID. Code that handles
            // both kinds of document therefore needs one cast and one read for each type.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }
}
