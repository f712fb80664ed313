/*
 * Wraps a COM collection of QuaneVelContextMenueItem objects; each extern member is dispatched by
 * its DispId to the COM object. Items are created, fetched, removed and cleared there, and
 * enumerated through DispId -4; unlike the DTM collection, this class exposes no Count.
 */
namespace WelraTo
{
	using System; 
	using System.Runtime.InteropServices; 
	using System.Reflection; 
	using System.Collections; 

    
	[Guid("0B3F7863-3D38-11D4-94D9-0050DA5F994D"), ClassInterface(ClassInterfaceType.None), ComImport(), TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId), DefaultMember("Item")] 
	public class QuaneVelContextMenueClass : _QuaneVelContextMenue, QuaneVelContextMenue, IEnumerable
	{
		/// <summary>
		/// Add creates the item in the COM server and returns it; the position is a plain Int32,
		/// while typeid is passed as a VARIANT.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(1610809345)]
		public virtual extern QuaneVelContextMenueItem Add([In] Int32 Index, [MarshalAs(UnmanagedType.BStr), In] String text, [MarshalAs(UnmanagedType.Struct), In] Object typeid);
		/// <summary>
		/// Clear removes all items in a single COM call.
		/// </summary>
		[DispId(1610809346)]
		public virtual extern void Clear();
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0)]
		public virtual extern QuaneVelContextMenueItem Item([MarshalAs(UnmanagedType.Struct), In] Object Index);
			/// <summary>
			/// This marshaler wraps the COM enumerator so that foreach can iterate the menu items.
			/// </summary>
			[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[DispId(-4)]
		public virtual extern IEnumerator GetEnumerator();
		/// <summary>
		/// Remove takes a VARIANT index, like Item, so it may accept other index types than Add's
		/// Int32.
		/// </summary>
		[DispId(1610809347)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] Object Index);
	}
}
