/*
 * Declares a managed view of the host application's automation object, whose members are invoked
 * late-bound through IDispatch by DispId rather than by vtable slot. Callers reach documents
 * through ActiveDocument or Documents, read or write global parameters with a matching get and set
 * pair, look up default template paths, reach the SolidEdgeTCE object, and switch event delivery
 * for a given add-in off and on. Because dispatch goes by number, declaration order has no effect;
 * each member's DispId alone selects what the server runs, and gaps between the numbers are
 * allowed. The MarshalAs attributes fix how each argument and result is converted between COM and
 * .NET types.
 */
namespace SolidEdge.Framework.Interop
{
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("DED89DB0-45B6-11CE-B307-0800363A1E02")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public partial interface Application
    {

        /// <summary>
        /// ActiveDocument comes back as a raw IDispatch object rather than a typed interface, so
        /// callers must cast it to a specific document interface or use late binding; the getter
        /// repeats DispId 2 so the property and its accessor resolve to the same dispatch member.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        object ActiveDocument
        {
            [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
            [global::System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// The getter and setter share DispId 18; COM tells them apart by the property-get versus
        /// property-put invoke flag, so both accessors must keep the same number.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(18)]
        bool DisplayAlerts
        {
            [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
            [global::System.Runtime.InteropServices.DispIdAttribute(18)]
            get;

            [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
            [global::System.Runtime.InteropServices.DispIdAttribute(18)]
            set;
        }

        /// <summary>
        /// Documents is marshaled as an interface pointer, so unlike ActiveDocument it arrives
        /// already typed as the Documents collection.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(21)]
        Documents Documents
        {
            [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
            [global::System.Runtime.InteropServices.DispIdAttribute(21)]
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Value is an in/out VARIANT: the caller passes a variable, which is sent in, and on
        /// return the same variable holds the parameter's current setting boxed as object. Callers
        /// then unbox or convert it to the type that the chosen ApplicationGlobalConstants member
        /// carries.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [global::System.Runtime.InteropServices.DispIdAttribute(83)]
        void GetGlobalParameter(
            [global::System.Runtime.InteropServices.InAttribute()]
            ApplicationGlobalConstants Parameter,
            [global::System.Runtime.InteropServices.InAttribute()]
            [global::System.Runtime.InteropServices.OutAttribute()]
            [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
            ref object Value);

        /// <summary>
        /// Value is passed in only, as a VARIANT, so a boxed primitive or string is converted by
        /// the marshaler. A value read by GetGlobalParameter can be passed back here unchanged,
        /// since both methods carry it the same way.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [global::System.Runtime.InteropServices.DispIdAttribute(84)]
        void SetGlobalParameter(
            [global::System.Runtime.InteropServices.InAttribute()]
            ApplicationGlobalConstants Parameter,
            [global::System.Runtime.InteropServices.InAttribute()]
            [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
                object Value);

        /// <summary>
        /// The result is a BSTR converted to a managed string, and DocType picks which document
        /// kind's default template path is asked for.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [global::System.Runtime.InteropServices.DispIdAttribute(108)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetDefaultTemplatePath(
            [global::System.Runtime.InteropServices.InAttribute()]
            DocumentTypeConstants DocType);

        /// <summary>
        /// Returns the SolidEdgeTCE object as a typed interface pointer; a property named the same
        /// as its type is legal in C#, and in this declaration the name refers to the type.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(102)]
        SolidEdgeTCE SolidEdgeTCE
        {
            [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
            [global::System.Runtime.InteropServices.DispIdAttribute(102)]
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The string is marshaled as a BSTR. Disabling and enabling are separate dispatch members,
        /// 105 and 107, with the same argument shape, so the string passed to one can be passed
        /// unchanged to the other.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [global::System.Runtime.InteropServices.DispIdAttribute(105)]
        void DisableEventsForGivenAddIn(
            [global::System.Runtime.InteropServices.InAttribute()]
            [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            string bstrClsid);

        /// <summary>
        /// Mirrors the disable call's signature at DispId 107; its string is likewise converted to
        /// a BSTR only for the duration of the call.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute((global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [global::System.Runtime.InteropServices.DispIdAttribute(107)]
        void EnableEventsForGivenAddIn(
            [global::System.Runtime.InteropServices.InAttribute()]
            [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            string bstrClsid);
    }
}
