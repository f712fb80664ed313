/*
 * Wraps a COM collection of QuaneVelConfigDTM objects; every member is extern, so each call is
 * dispatched by its DispId to the COM object. Items are added, looked up and removed through the
 * COM server, counted, and enumerated through DispId -4.
 */
namespace WelraTo
{
	using System; 
	using System.Runtime.InteropServices; 
	using System.Reflection; 
	using System.Collections; 

    
	[Guid("CF55012C-985C-11D4-9515-0050DA5F994D"), ClassInterface(ClassInterfaceType.None), ComImport(), TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId), DefaultMember("Item")] 
	public class QuaneVelConfigDTMsClass : _QuaneVelConfigDTMs, QuaneVelConfigDTMs, IEnumerable
	{
		[DispId(1610809347)]
		public virtual extern void Add([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM data);
		/// <summary>
		/// DispId 0 together with DefaultMember makes Item the default property; the index travels
		/// as a VARIANT, so the COM server decides which index types it accepts.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0)]
		public virtual extern QuaneVelConfigDTM Item([MarshalAs(UnmanagedType.Struct), In] Object Index);
			/// <summary>
			/// The custom marshaler turns the COM enumerator from DispId -4 into an IEnumerator,
			/// which lets foreach walk the collection.
			/// </summary>
			[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[DispId(-4)]
		public virtual extern IEnumerator GetEnumerator();
		[DispId(1610809348)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] Object Index);
		/// <summary>
		/// Count is read from the COM object on each access, not cached on the .NET side.
		/// </summary>
		[DispId(1610809349)]
		public virtual extern Int32 Count { get; }
	}
}
