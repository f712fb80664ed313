/*
 * Dual COM interface over a collection of PACTwareParameter objects, with adding, lookup, removal,
 * clearing and enumeration.
 */
namespace WelraTo
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// DefaultMember("Item") together with DispId 0 on Item makes Item the default member for
    /// late-bound indexing.
    /// </summary>
    [ComImport, Guid("CF550120-985C-11D4-9515-0050DA5F994D"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FHidden), DefaultMember("Item")]
    public interface _PACTwareParameters : IEnumerable
    {
        /// <summary>
        /// The name goes as a BSTR; data is an optional by-ref VARIANT and persistent an optional
        /// by-ref bool that defaults to true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809345)]
        [return: MarshalAs(UnmanagedType.Interface)]
        PACTwareParameter Add([MarshalAs(UnmanagedType.BStr), In] string name, [MarshalAs(UnmanagedType.Struct), Optional, In, Out] ref object data, [Optional, In, Out, DefaultParameterValue(true)] ref bool persistent);
        [DispId(1610809346), MethodImpl(MethodImplOptions.InternalCall)]
        void Clear();
        /// <summary>
        /// The index is a VARIANT, so this declaration does not fix its type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        PACTwareParameter Item([MarshalAs(UnmanagedType.Struct), In] object Index);
        /// <summary>
        /// DispId -4 is the standard new-enumerator id, and the custom marshaler wraps the returned
        /// enumerator as an IEnumerator so foreach works.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Takes the same VARIANT index form as Item.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809347)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object Index);
    }
}
