/*
 * Declares the managed view of a COM object model of configuration drivers, their child
 * collections, parameter collections, context menus and an event sink. Each underscored interface
 * fixes a vtable layout and a set of DispIds. The ComImport classes have no managed bodies: new on
 * them creates the COM class named by their GUID, and the runtime forwards every extern member to
 * that object. The interfaces marked CoClass let callers write new on the interface and receive
 * the matching class. No managed state is kept; every value, list and callback lives in the COM
 * server, and because these interfaces default to dual, the order of members is their slot order.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Collections;

namespace WelraTo
{
	/// <summary>
	/// Each numeric value has two names with different prefixes, so a cast from int or a switch
	/// sees one value for both. Enum.ToString on such a value may return either name, so only the
	/// numbers should be compared. The Guid matters only when the enum is exported to a type
	/// library.
	/// </summary>
	[Guid("3A695A95-B359-11D4-9533-0050DA5F994D")]
	public enum ProtocollID
	{
		PW_DTM_ERROR = 5,
		FDT_DTM_ERROR = 5,
		PW_COMM_ERROR = 8,
		FDT_COMM_ERROR = 8,
		PW_COMM_INFORMATION = 0x10,
		FDT_COMM_INFORMATION = 0x10,
		PW_COMM_TRACE = 0x1C,
		FDT_COMM_TRACE = 0x1C
	}
	/// <summary>
	/// TypeLibType 0x10d0 combines the hidden, dual, nonextensible and dispatchable type flags.
	/// Callers bind either through the vtable, in declaration order after the IDispatch slots, or
	/// late through the DispIds, which run without a gap from 0x60030041 to 0x6003005f across
	/// methods and properties.
	/// </summary>
	[ComImport, TypeLibType((short)0x10d0), Guid("CF550128-985C-11D4-9515-0050DA5F994D")]
	public interface _QuaneVelConfigDTM
	{
		/// <summary>
		/// pars is passed in and out by reference, so the server may hand back a different
		/// parameter collection; read the caller's variable again after the call. The new child
		/// comes back as the return value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x60030041)]
		QuaneVelConfigDTM AddChild([MarshalAs(UnmanagedType.BStr), In] string Class, [MarshalAs(UnmanagedType.BStr), In] string typename, [MarshalAs(UnmanagedType.Interface), Out, In] ref QuaneVelParameters pars);
		/// <summary>
		/// dtmtype travels as a VARIANT, so an int, a string or any other automation value can be
		/// passed; how it is read is up to the server.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(0x60030042)]
		string DTMTypeClass([MarshalAs(UnmanagedType.Struct), In] object dtmtype);
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x60030043)]
		QuaneVelContextMenue QueryContextMenue([MarshalAs(UnmanagedType.Struct), In] object dtmtype);
		/// <summary>
		/// Each bool in these dual methods is marshalled by default as a VARIANT_BOOL, where true
		/// is -1 and false is 0. A failing HRESULT is not folded into the bool; the runtime turns
		/// it into an exception instead.
		/// </summary>
		[DispId(0x60030044)]
		bool RemoveChild([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		[DispId(0x60030045)]
		bool Connect([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl);
		[DispId(0x60030046)]
		bool Create([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM parent);
		[DispId(0x60030047)]
		bool DisConnect([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl);
		/// <summary>
		/// Escape passes an action name and any VARIANT data, and returns a VARIANT, so the result
		/// arrives as object and the caller must cast it.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Struct)]
		[DispId(0x60030048)]
		object Escape([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.BStr), In] string action, [MarshalAs(UnmanagedType.Struct), In] object data);
		[DispId(0x60030049)]
		void LoadParameter();
		[DispId(0x6003004a)]
		void Refresh();
		[DispId(0x6003004b)]
		void SaveParameter();
		/// <summary>
		/// The picture comes back as stdole.StdPicture, so the project needs a reference to the
		/// stdole assembly; id and format are passed by value as a 32-bit and a 16-bit integer.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x6003004c)]
		stdole.StdPicture LoadResPicture([In] int id, [In] short format);
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(0x6003004d)]
		string LoadResString([In] int id);
		[DispId(0x6003004e)]
		void SetDefaultParameters();
		/// <summary>
		/// Upload and Download return nothing, while the Async variants below return an int.
		/// AsyncCallback and AsyncAbort in turn take an int id next to the driver.
		/// </summary>
		[DispId(0x6003004f)]
		void UploadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters pars);
		[DispId(0x60030050)]
		void DownloadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters pars);
		[DispId(0x60030051)]
		int AsyncDownloadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		[DispId(0x60030052)]
		int AsyncUploadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		[DispId(0x60030053)]
		void AsyncCallback([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [In] int id, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		[DispId(0x60030054)]
		void AsyncAbort([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [In] int id);
		/// <summary>
		/// Only a single parameter is checked here, not a collection, and the answer is a bool.
		/// </summary>
		[DispId(0x60030055)]
		bool ValidateChildParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM child, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameter par);
		[DispId(0x60030056)]
		void Analyse();
		/// <summary>
		/// hdc is a plain int, passed as is with no handle marshalling.
		/// </summary>
		[DispId(0x60030057)]
		void PrintParameter([In] int hdc);
		/// <summary>
		/// The properties below are appended after the methods; their DispIds continue the
		/// method range and are not taken from a type library.
		/// </summary>
		[DispId(0x60030058)]
		string typename { [param: MarshalAs(UnmanagedType.BStr), In] set; }
		/// <summary>
		/// Language and typename are set-only, so code can assign them but cannot read them back
		/// through this interface.
		/// </summary>
		[DispId(0x60030059)]
		int Language { [param: In] set; }
		/// <summary>
		/// The parameter collection; callers index it by parameter name, .Parameter(name).
		/// Assigning it back hands the changed parameters to the driver.
		/// </summary>
		[DispId(0x6003005a)]
		QuaneVelParameters Parameter { [return: MarshalAs(UnmanagedType.Interface)] get; [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// Set-only. The host assigns its event sink here, an object implementing QuaneVelEvent,
		/// such as one made with new QuaneVelEvent().
		/// </summary>
		[DispId(0x6003005b)]
		QuaneVelEvent DTMEvent { [param: MarshalAs(UnmanagedType.Interface), In] set; }
		[DispId(0x6003005c)]
		QuaneVelConfigDTMs ChildDTMs { [return: MarshalAs(UnmanagedType.Interface)] get; [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// ParentDTM is set-only as well, so a child can be told its parent but cannot be asked for
		/// it.
		/// </summary>
		[DispId(0x6003005d)]
		QuaneVelConfigDTM ParentDTM { [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// Connected is read-only; its value comes from the server on every read.
		/// </summary>
		[DispId(0x6003005e)]
		bool Connected { get; }
		/// <summary>
		/// A bit mask of DTM_TYPE values.
		/// </summary>
		[DispId(0x6003005f)]
		int dtmtype { get; [param: In] set; }
	}
	/// <summary>
	/// DefaultMember Item with DispId 0 lets late-bound and Visual Basic callers write col(index).
	/// DispId -4 is the standard DISPID_NEWENUM, and EnumeratorToEnumVariantMarshaler wraps the
	/// server's IEnumVARIANT as an IEnumerator. The new modifier hides IEnumerable.GetEnumerator,
	/// so foreach uses this marshalled version.
	/// </summary>
	[ComImport, Guid("CF55012B-985C-11D4-9515-0050DA5F994D"), TypeLibType((short)0x10d0), DefaultMember("Item")]
	public interface _QuaneVelConfigDTMs : IEnumerable
	{
		/// <summary>
		/// Slot order here is Add, Item, GetEnumerator, Remove, Count, and the DispIds are
		/// 0x60030003, 0, -4, 0x60030004 and 0x60030005. Vtable callers depend on the first list,
		/// late-bound callers on the second.
		/// </summary>
		[DispId(0x60030003)]
		void Add([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM data);
		/// <summary>
		/// Index is a VARIANT, so an int position or another automation value can be passed.
		/// </summary>
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		QuaneVelConfigDTM Item([MarshalAs(UnmanagedType.Struct), In] object Index);
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
		[DispId(0x60030004)]
		void Remove([MarshalAs(UnmanagedType.Struct), In] object Index);
		/// <summary>
		/// Positions run from 1 to Count. Remove takes a position or a driver object.
		/// </summary>
		[DispId(0x60030005)]
		int Count { get; }
	}
	/// <summary>
	/// This interface must keep the same vtable order as _QuaneVelConfigDTMs, because the layout is
	/// fixed by the type library.
	/// </summary>
	[ComImport, Guid("CF55011F-985C-11D4-9515-0050DA5F994D"), TypeLibType((short)0x10d0), DefaultMember("Item")]
	public interface _QuaneVelContextMenue : IEnumerable
	{
		/// <summary>
		/// Slots here run Add, Clear, Item, GetEnumerator, Remove, with DispIds 0x60030001,
		/// 0x60030002, 0, -4 and 0x60030003. Add takes an int Index, unlike the VARIANT indexes of
		/// Item and Remove. Its result is typed as the empty QuaneVelContextMenueItem, which offers
		/// no members to call.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x60030001)]
		QuaneVelContextMenueItem Add([In] int Index, [MarshalAs(UnmanagedType.BStr), In] string text, [MarshalAs(UnmanagedType.Struct), In] object typeid);
		[DispId(0x60030002)]
		void Clear();
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0)]
		QuaneVelContextMenueItem Item([MarshalAs(UnmanagedType.Struct), In] object Index);
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
		[DispId(0x60030003)]
		void Remove([MarshalAs(UnmanagedType.Struct), In] object Index);
	}
	/// <summary>
	/// The driver invokes this callback interface on its host. Its DispIds run 0x60030000 to
	/// 0x60030007 in slot order, and QuaneVelEventClass repeats them member for member.
	/// </summary>
	[ComImport, Guid("CF55011D-985C-11D4-9515-0050DA5F994D"), TypeLibType((short)0x10d0)]
	public interface _QuaneVelEvent
	{
		/// <summary>
		/// Change and Busy pass only the driver that raised them and return no result.
		/// </summary>
		[DispId(0x60030000)]
		void Change([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		[DispId(0x60030001)]
		void Busy([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		/// <summary>
		/// StateChanged passes the new state as an int and returns an int to the driver.
		/// </summary>
		[DispId(0x60030002)]
		int StateChanged([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [In] int newstate);
		[DispId(0x60030003)]
		bool ConnectRequest([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		/// <summary>
		/// typ is a plain int, not ProtocollID, so an enum value has to be cast to int to be
		/// passed; data is the text as a BSTR.
		/// </summary>
		[DispId(0x60030004)]
		void Protocoll([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [In] int typ, [MarshalAs(UnmanagedType.BStr), In] string data);
		/// <summary>
		/// ShowWindow, RemoveWindow and IsWindowLoaded each take the driver and a VARIANT type id,
		/// and answer with a bool.
		/// </summary>
		[DispId(0x60030005)]
		bool ShowWindow([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
		[DispId(0x60030006)]
		bool RemoveWindow([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
		[DispId(0x60030007)]
		bool IsWindowLoaded([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
	}
	/// <summary>
	/// value and let_value both carry DispId 0, and DefaultMember names value, so late-bound code
	/// that assigns the object itself reaches the default value. let_value still takes a vtable
	/// slot of its own before name and value.
	/// </summary>
	[ComImport, Guid("CF55011E-985C-11D4-9515-0050DA5F994D"), TypeLibType((short)0x10d0), DefaultMember("value")]
	public interface _QuaneVelParameter
	{
		[DispId(0), SpecialName]
		void let_value([MarshalAs(UnmanagedType.Struct), In] object value);
		[DispId(0x60030001)]
		string name { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr), In] set; }
		/// <summary>
		/// Read and write access to the default value; let_value above stays the put-only entry.
		/// </summary>
		[DispId(0)]
		object value { [return: MarshalAs(UnmanagedType.Struct)] get; [param: MarshalAs(UnmanagedType.Struct), In] set; }
	}

	/// <summary>
	/// ComImport with a GUID makes new create this COM class. Each InternalCall extern member is
	/// forwarded by the runtime to that object. TypeLibType 2 is the can-create flag, and
	/// ClassInterface 0 is ClassInterfaceType.None, so no extra class interface is generated.
	/// </summary>
	[ComImport, Guid("0B3F7865-3D38-11D4-94D9-0050DA5F994D"), TypeLibType((short)2), ClassInterface((short)0)]
	public class QuaneVelEventClass : _QuaneVelEvent, QuaneVelEvent
	{
		// Methoden
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030000)]
		public virtual extern void Change([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030001)]
		public virtual extern void Busy([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030002)]
		public virtual extern int StateChanged([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [In] int newstate);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030003)]
		public virtual extern bool ConnectRequest([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030004)]
		public virtual extern void Protocoll([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [In] int typ, [MarshalAs(UnmanagedType.BStr), In] string data);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030005)]
		public virtual extern bool ShowWindow([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030006)]
		public virtual extern bool RemoveWindow([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030007)]
		public virtual extern bool IsWindowLoaded([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm, [MarshalAs(UnmanagedType.Struct), In] object typid);
	}

	/// <summary>
	/// TypeLibType 11 combines the app-object, can-create and predeclared-id flags. Otherwise this
	/// class works like QuaneVelEventClass, with DispIds matching _QuaneVelParameter.
	/// </summary>
	[ComImport, TypeLibType((short)11), Guid("0B3F785F-3D38-11D4-94D9-0050DA5F994D"), ClassInterface((short)0), DefaultMember("value")]
	public class QuaneVelParameterClass : _QuaneVelParameter, QuaneVelParameter
	{
		// Methoden
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0), SpecialName]
		public virtual extern void let_value([MarshalAs(UnmanagedType.Struct), In] object value);
		[DispId(0x60030001)]
		public virtual extern string name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][param: MarshalAs(UnmanagedType.BStr), In] set; }
		/// <summary>
		/// value and let_value share DispId 0, so late-bound use reaches one default member, while
		/// early-bound code picks between them by name.
		/// </summary>
		[DispId(0)]
		public virtual extern object value { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][param: MarshalAs(UnmanagedType.Struct), In] set; }
	}

	/// <summary>
	/// The DispIds here must mirror those on _QuaneVelParameters, because late-bound callers
	/// dispatch by id.
	/// </summary>
	[ComImport, Guid("0B3F7861-3D38-11D4-94D9-0050DA5F994D"), ClassInterface((short)0), DefaultMember("Item"), TypeLibType((short)11)]
	public class QuaneVelParametersClass : _QuaneVelParameters, QuaneVelParameters, IEnumerable
	{
		// Methoden
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x60030001)]
		public virtual extern QuaneVelParameter Add([In, MarshalAs(UnmanagedType.BStr)] string name, [In, Optional, Out, MarshalAs(UnmanagedType.Struct)] ref object data, [In, Optional, DefaultParameterValue(true), Out] ref bool persistent);
		/// <summary>
		/// Add, declared just before, takes data and persistent as optional ref arguments, with
		/// persistent defaulting to true, so C# callers of this COM method may omit both. Slot
		/// order is Add, Clear, Item, GetEnumerator, Remove.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0x60030002)]
		public virtual extern void Clear();
		/// <summary>
		/// Item and the explicit indexer below share DispId 0, so a late-bound call and an indexer
		/// call through the interface reach the same member.
		/// </summary>
		[DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern QuaneVelParameter Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
		/// <summary>
		/// Uses the same IEnumVARIANT wrapping as the other collections, so foreach yields the
		/// server's parameter objects.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		[DispId(0x60030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Remove([In, MarshalAs(UnmanagedType.Struct)] object Index);
		/// <summary>
		/// The indexer of QuaneVelParameters; explicit, because Item is already the method above.
		/// </summary>
		[DispId(0)]
		extern QuaneVelParameter QuaneVelParameters.this[[In, MarshalAs(UnmanagedType.Struct)] object Index] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)] get; }
	}

	/// <summary>
	/// Coclass interfaces: each carries the GUID of its dual interface, and CoClass tells the
	/// compiler which class New would create. The driver, its collection and its parameters are
	/// declared under the PACTware names the device object uses; the QuaneVel names used in this
	/// part point to them (GlobalUsings.cs). PACTwareConfigDTM also takes the driver's events.
	/// </summary>
	[ComImport, Guid("CF550128-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelConfigDTMClass))]
	public interface PACTwareConfigDTM : _QuaneVelConfigDTM, __PACTwareConfigDTM_Event
	{
	}
	/// <summary>
	/// Carries the GUID of _QuaneVelConfigDTMs, so casting a server object to it asks for the same
	/// IID, and new on it creates QuaneVelConfigDTMsClass.
	/// </summary>
	[ComImport, Guid("CF55012B-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelConfigDTMsClass))]
	public interface PACTwareConfigDTMs : _QuaneVelConfigDTMs
	{
	}
	/// <summary>
	/// The dual interface names a method as its default member, and Visual Basic indexes only
	/// through a default property. The indexer gives callers params(name) and params(position).
	/// </summary>
	[ComImport, Guid("CF550120-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelParametersClass))]
	public interface PACTwareParameters : _PACTwareParameters
	{
		/// <summary>
		/// The indexer returns the parameter interface, so an item fetched by name or position can
		/// have its name and value read at once.
		/// </summary>
		[DispId(0)]
		PACTwareParameter this[[MarshalAs(UnmanagedType.Struct), In] object Index] { [return: MarshalAs(UnmanagedType.Interface)] get; }
	}
	/// <summary>
	/// Has the same GUID as _QuaneVelParameter, with QuaneVelParameterClass as the class that new
	/// creates.
	/// </summary>
	[ComImport, Guid("CF55011E-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelParameterClass))]
	public interface PACTwareParameter : _QuaneVelParameter
	{
	}
	/// <summary>
	/// new QuaneVelContextMenue() creates QuaneVelContextMenueClass; the GUID equals that of
	/// _QuaneVelContextMenue.
	/// </summary>
	[ComImport, Guid("CF55011F-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelContextMenueClass))]
	public interface QuaneVelContextMenue : _QuaneVelContextMenue
	{
	}
	/// <summary>
	/// new QuaneVelEvent() creates QuaneVelEventClass, whose DispIds match this interface, and the
	/// result can be assigned to a driver's DTMEvent property.
	/// </summary>
	[ComImport, Guid("CF55011D-985C-11D4-9515-0050DA5F994D"), CoClass(typeof(QuaneVelEventClass))]
	public interface QuaneVelEvent : _QuaneVelEvent
	{
	}
	/// <summary>
	/// An entry of a context menu. Nothing calls a member of it, so none is declared, and its
	/// GUID is not known; it is therefore a plain managed interface.
	/// </summary>
	public interface QuaneVelContextMenueItem
	{
	}


}
