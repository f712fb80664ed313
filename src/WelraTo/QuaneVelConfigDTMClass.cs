/*
 * Declares a creatable COM class for a configurable DTM whose members are all extern with DispIds,
 * so every call, property access and event subscription is carried out by the COM component, not
 * by managed code. Other DTMs of the same interface type pass in as ctrl, parent or child, and
 * together with AddChild, RemoveChild, ParentDTM and ChildDTMs this lets instances refer to their
 * parents and children. Parameter data moves between instances as QuaneVelParameters, either
 * synchronously through Upload and Download or asynchronously through the Async methods.
 * Notifications come back through the four events.
 */
namespace WelraTo
{
	using System; 
	using System.Runtime.InteropServices; 

    
	/// <summary>
	/// COM-created wrapper; ComSourceInterfaces names the event interface the sink helper
	/// implements, and members have no managed body, so calls go to the COM object.
	/// </summary>
	[Guid("CF550129-985C-11D4-9515-0050DA5F994D"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComSourceInterfaces("WelraTo.__QuaneVelConfigDTM\0\0"), ClassInterface(ClassInterfaceType.None), ComImport()] 
	public class QuaneVelConfigDTMClass : _QuaneVelConfigDTM, QuaneVelConfigDTM, __QuaneVelConfigDTM_Event
	{
		/// <summary>
		/// pars is in/out, so the component may replace the caller's parameter object.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(1610809409)]
		public virtual extern QuaneVelConfigDTM AddChild([In, MarshalAs(UnmanagedType.BStr)] String Class, [In, MarshalAs(UnmanagedType.BStr)] String typename, [MarshalAs(UnmanagedType.Interface), In, Out] ref QuaneVelParameters pars);
			/// <summary>
			/// The dtmtype argument goes in as a VARIANT, and the BSTR result is marshaled to a
			/// managed String.
			/// </summary>
			[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1610809410)]
		public virtual extern String DTMTypeClass([MarshalAs(UnmanagedType.Struct), In] Object dtmtype);
		/// <summary>
		/// Takes the same VARIANT dtmtype as DTMTypeClass, while the dtmtype property below is a
		/// plain Int32.
		/// </summary>
		[DispId(1610809411)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern QuaneVelContextMenue QueryContextMenue([MarshalAs(UnmanagedType.Struct), In] Object dtmtype);
		[DispId(1610809412)]
		public virtual extern bool RemoveChild([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM dtm);
		/// <summary>
		/// Connect and DisConnect both take the peer DTM as ctrl, and the component reports the
		/// outcome only through the bool result.
		/// </summary>
		[DispId(1610809413)]
		public virtual extern bool Connect([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl);
		[DispId(1610809414)]
		public virtual extern bool Create([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM parent);
		[DispId(1610809415)]
		public virtual extern bool DisConnect([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl);
			/// <summary>
			/// data and the result travel as VARIANTs, so their shape depends on the action string.
			/// </summary>
			[return: MarshalAs(UnmanagedType.Struct)]
		[DispId(1610809416)]
		public virtual extern Object Escape([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.BStr), In] String action, [MarshalAs(UnmanagedType.Struct), In] Object data);
		/// <summary>
		/// LoadParameter, Refresh and SaveParameter take no arguments and return nothing, so they
		/// act only on state the component keeps.
		/// </summary>
		[DispId(1610809417)]
		public virtual extern void LoadParameter();
		[DispId(1610809418)]
		public virtual extern void Refresh();
		[DispId(1610809419)]
		public virtual extern void SaveParameter();
		/// <summary>
		/// format is a 16-bit Int16, and the picture comes back as an OLE stdole.StdPicture
		/// interface.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(1610809420)]
		public virtual extern stdole.StdPicture LoadResPicture([In] Int32 id, [In] Int16 format);
			/// <summary>
			/// Reads a string resource by an Int32 id, in the same way that LoadResPicture reads a
			/// picture.
			/// </summary>
			[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1610809421)]
		public virtual extern String LoadResString([In] Int32 id);
		[DispId(1610809422)]
		public virtual extern void SetDefaultParameters();
		/// <summary>
		/// Upload and Download take the peer DTM and the parameter set as interface references and
		/// return nothing.
		/// </summary>
		[DispId(1610809423)]
		public virtual extern void UploadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters pars);
		[DispId(1610809424)]
		public virtual extern void DownloadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters pars);
		/// <summary>
		/// The returned Int32 identifies the asynchronous operation and is what AsyncAbort and
		/// AsyncCallback take as id.
		/// </summary>
		[DispId(1610809425)]
		public virtual extern Int32 AsyncDownloadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		[DispId(1610809426)]
		public virtual extern Int32 AsyncUploadParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		/// <summary>
		/// Takes the parameters of an asynchronous operation together with that operation's id.
		/// </summary>
		[DispId(1610809427)]
		public virtual extern void AsyncCallback([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [In] Int32 id, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameters par);
		[DispId(1610809428)]
		public virtual extern void AsyncAbort([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM ctrl, [In] Int32 id);
		/// <summary>
		/// Validates a single QuaneVelParameter, not the QuaneVelParameters set used by the other
		/// methods.
		/// </summary>
		[DispId(1610809429)]
		public virtual extern Boolean ValidateChildParameter([MarshalAs(UnmanagedType.Interface), In] QuaneVelConfigDTM child, [MarshalAs(UnmanagedType.Interface), In] QuaneVelParameter par);
		[DispId(1610809430)]
		public virtual extern void Analyse();
		/// <summary>
		/// hdc is a 32-bit handle, which limits printing to hosts whose device context fits in 32
		/// bits.
		/// </summary>
		[DispId(1610809431)]
		public virtual extern void PrintParameter([In] Int32 hdc);
		/// <summary>
		/// Write-only: there is no getter, so a value set here cannot be read back through this
		/// class.
		/// </summary>
		[DispId(1610809432)]
		public virtual extern String typename { [param: MarshalAs(UnmanagedType.BStr), In] set; }
		/// <summary>
		/// Language is write-only, like typename.
		/// </summary>
		[DispId(1610809433)]
		public virtual extern Int32 Language { [param: In] set; }
		/// <summary>
		/// Parameter can be both read and replaced, unlike typename and Language.
		/// </summary>
		[DispId(1610809434)]
		public virtual extern QuaneVelParameters Parameter { [return: MarshalAs(UnmanagedType.Interface)] get; [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// Write-only, and the only member that accepts a QuaneVelEvent object.
		/// </summary>
		[DispId(1610809435)]
		public virtual extern QuaneVelEvent DTMEvent { [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// The child collection can be read or replaced as a whole with another QuaneVelConfigDTMs.
		/// </summary>
		[DispId(1610809436)]
		public virtual extern QuaneVelConfigDTMs ChildDTMs { [return: MarshalAs(UnmanagedType.Interface)] get; [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// ParentDTM is write-only, while Create also takes a parent DTM as its argument.
		/// </summary>
		[DispId(1610809437)]
		public virtual extern QuaneVelConfigDTM ParentDTM { [param: MarshalAs(UnmanagedType.Interface), In] set; }
		/// <summary>
		/// Read-only: there is no setter.
		/// </summary>
		[DispId(1610809438)]
		public virtual extern Boolean Connected { get; }
		/// <summary>
		/// Holds the DTM type as an Int32, whereas DTMTypeClass and QueryContextMenue take it as a
		/// VARIANT.
		/// </summary>
		[DispId(1610809439)]
		public virtual extern Int32 dtmtype { get; [param: In] set; }
			/// <summary>
			/// Events of the source interface __QuaneVelConfigDTM, one per source method.
			/// </summary>
		public virtual extern event __QuaneVelConfigDTM_ChangeEventHandler Change;
		/// <summary>
		/// Busy carries no arguments, so handlers learn only that the event was raised.
		/// </summary>
		public virtual extern event __QuaneVelConfigDTM_BusyEventHandler Busy;
		/// <summary>
		/// Handlers receive typ as an int and data as a string, as forwarded by the sink helper's
		/// Protocoll.
		/// </summary>
		public virtual extern event __QuaneVelConfigDTM_ProtocollEventHandler Protocoll;
		/// <summary>
		/// ConnectRequest is the only one of the four events that passes its argument by reference.
		/// </summary>
		public virtual extern event __QuaneVelConfigDTM_ConnectRequestEventHandler ConnectRequest;
	}
}
