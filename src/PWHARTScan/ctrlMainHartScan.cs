/*
 * Declares the controls of a Windows Forms user control derived from ctrlPWBase, its scan and
 * window state fields, and integer constants for menu, match, info and tree categories, layout
 * sizes and list column positions. The m_oBusinessObject property ties the control to a clsBO
 * instance: each assignment detaches thirty handlers from the previous object and attaches the
 * same thirty to the new one. Through those handlers, notifications about scans, applies,
 * time-outs, progress, projects and added, updated or deleted devices, channels and communication
 * DTMs reach the m_oBusinessObject_* methods. The constructor builds the controls with
 * InitializeComponent and only then records the instance in m_Control.
 */
#region Using Directives

using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using System.Runtime.CompilerServices;

#endregion

namespace PWHARTScan
{
    public partial class ctrlMainHartScan : ctrlPWBase
    {
        #region Designer Variables

        private System.Windows.Forms.Panel _pnlFooter;
        private AsynchronizerLibrary.ctrlAsynchronizer _ctrlFdtScanAsync;
        private AsynchronizerLibrary.ctrlAsynchronizer _ctrlOnlineAsyncronizer;
        private AsynchronizerLibrary.ctrlAsynchronizer _ctrlScanAsync;
        private System.Windows.Forms.Button _btnHelp;
        private System.Windows.Forms.ColumnHeader _chScanInfo;
        private System.Windows.Forms.TabPage _tabAbout;
        private System.Windows.Forms.GroupBox _grpAbout;
        private System.Windows.Forms.TextBox _txtAboutText;
        private System.Windows.Forms.Panel _pnlAbout;
        private System.Windows.Forms.ColumnHeader _ColumnHeader8;
        private System.Windows.Forms.ColumnHeader _ColumnHeader7;
        private System.Windows.Forms.ColumnHeader _ColumnHeader6;
        private System.Windows.Forms.ColumnHeader _ColumnHeader5;
        private System.Windows.Forms.ColumnHeader _chComments;
        private System.Windows.Forms.Panel _pnlWaitCancel;
        private System.Windows.Forms.ImageList _imgOnlineIndicator;
        /// <summary>
        /// Unlike _tmrTimeOut and _tmrEffect, this is a System.Timers.Timer; it raises Elapsed on a
        /// thread-pool thread unless SynchronizingObject is set, so a handler that touches controls
        /// must marshal back to the UI thread.
        /// </summary>
        private System.Timers.Timer _tmrOnlineIndicator;
        private System.Windows.Forms.PictureBox _picOnlineIndicator;
        private System.Windows.Forms.Button _btnCancel;
        private System.Windows.Forms.GroupBox _grpAdvanced;
        private System.Windows.Forms.Panel _pnlAdvancedSettings;
        private System.Windows.Forms.Panel _pnlSettings;
        private System.Windows.Forms.RichTextBox _rtfLog;
        private System.Windows.Forms.GroupBox _grpProject;
        private System.Windows.Forms.ImageList _imgContextMenu;
        private System.Windows.Forms.GroupBox _grpFoundDevices;
        private System.Windows.Forms.GroupBox _grpCommDtm;
        private System.Windows.Forms.Button _btnClearLog;
        private System.Windows.Forms.PictureBox _picHeader;
        private System.Windows.Forms.PictureBox _picTimeOut;
        private System.Windows.Forms.GroupBox _grpLog;
        private System.Windows.Forms.ImageList _imgTimeOut;
        /// <summary>
        /// A System.Windows.Forms.Timer raises Tick on the UI thread, so its handlers may update
        /// controls directly.
        /// </summary>
        private System.Windows.Forms.Timer _tmrTimeOut;
        private System.Windows.Forms.OpenFileDialog _dlgOpenXml;
        private System.Windows.Forms.ColumnHeader _chOnlineScanData;
        private System.Windows.Forms.Button _btnClearXml;
        private System.Windows.Forms.Button _btnLoadXml;
        private System.Windows.Forms.RichTextBox _rtfXml;
        private System.Windows.Forms.CheckBox _chkAdditionalScan;
        private System.Windows.Forms.TabPage _tabAdvanced;
        private System.Windows.Forms.Panel _pnlLog;
        private System.Windows.Forms.ImageList _imgList;
        private System.Windows.Forms.ImageList _imgMenu;
        private System.Windows.Forms.SaveFileDialog _dlgSaveFile;
        private System.Windows.Forms.Button _btnSavePath;
        private System.Windows.Forms.TextBox _txtProjectName;
        private System.Windows.Forms.CheckBox _chkSaveAs;
        private System.Windows.Forms.Panel _pnlWaiting;
        private System.Windows.Forms.CheckBox _chkMinimize;
        private System.Windows.Forms.CheckBox _chkCloseWindow;
        private System.Windows.Forms.Label _lblTitle;
        private System.Windows.Forms.PictureBox _picIcon;
        private System.Windows.Forms.PictureBox _picManufacturer;
        private System.Windows.Forms.TabPage _tabLog;
        /// <summary>
        /// Backing field for m_oBusinessObject; assign through the property, because writing this
        /// field directly would leave the event handlers attached to whichever object was there
        /// before.
        /// </summary>
        private clsBO _m_oBusinessObject;
        private System.Windows.Forms.ToolTip _ToolTip;
        private System.Windows.Forms.TabPage _tabTopology;
        private System.Windows.Forms.TabPage _tabSettings;
        private System.Windows.Forms.Label _lblHeader;
        private System.Windows.Forms.Button _btnStop;
        private System.Windows.Forms.Button _btnStart;
        private System.Windows.Forms.Button _btnMinMax;
        private System.Windows.Forms.Panel _pnlInfo;
        private System.Windows.Forms.TabControl _tbMain;
        private System.Windows.Forms.ListView _lstInfo;
        private System.Windows.Forms.Panel _pnlHeader;
        private System.Windows.Forms.HelpProvider _hlpMain;
        private System.Windows.Forms.ColumnHeader _chDTMInfo;
        private System.Windows.Forms.Panel _pnlMain;
        private System.Windows.Forms.Panel _pnlTopology;
        private System.Windows.Forms.ProgressBar _pbProgress;
        private System.Windows.Forms.Timer _tmrEffect;
        private System.Windows.Forms.ImageList _imgTree;
        private System.Windows.Forms.ColumnHeader _Properties;
        private System.Windows.Forms.ComboBox _cbxDTMs;
        private System.Windows.Forms.ListView _lstDTMInfo;
        private System.Windows.Forms.Panel _pnlDTMInfo;
        private System.Windows.Forms.TreeView _trTopology;
        private System.Windows.Forms.Splitter _Splitter1;
        private System.Windows.Forms.Label _lblWaitingText;
        private System.Windows.Forms.Button _btnApply;
        private System.Windows.Forms.ColumnHeader _ColumnHeader3;
        private System.Windows.Forms.Button _btnMatch;
        private System.Windows.Forms.Label _lblAction;
        private System.Windows.Forms.Label _lblProgressMessage;
        private System.Windows.Forms.CheckBox _chkAutoScan;
        private System.Windows.Forms.CheckBox _chkConnectBefore;
        private System.Windows.Forms.CheckBox _chkConnectAfter;
        private System.Windows.Forms.CheckBox _chkUpload;
        private System.Windows.Forms.CheckBox _chkAddFound;

        /// <summary>
        /// Container field that InitializeComponent can use for components it creates.
        /// </summary>
        private System.ComponentModel.IContainer components;

        #endregion

        #region Class Variables


        // Refrences
        private PWID.IPACTwareWindow m_PWWindow = null;
        /// <summary>
        /// Has no initializer, so like m_PWWindow it starts as null.
        /// </summary>
        private PWID.IPACTwareControlEvents m_PWEvent;
        private clsAddin m_Source = null;
        /// <summary>
        /// Starts as an empty Size, with a width and height of zero, until something assigns a real
        /// size.
        /// </summary>
        private System.Drawing.Size m_DefaultWinSize = new System.Drawing.Size();
        /// <summary>
        /// These three flags start false.
        /// </summary>
        private bool m_bMinimized = false;
        private bool m_bStarted = false;
        private bool m_bVDragStarted = false;
        private clsDevice m_CurrentDevice = null;
        /// <summary>
        /// Set to this in the constructor, so it refers to the same instance; it stays null while
        /// InitializeComponent runs.
        /// </summary>
        private ctrlMainHartScan m_Control = null;
        /// <summary>
        /// Error count starting at zero.
        /// </summary>
        private int m_iNumErrors = 0;
        /// <summary>
        /// Scan state starts at ScanSteps.NotScaning.
        /// </summary>
        private ScanSteps m_enumScanState = ScanSteps.NotScaning;

        /// <summary>
        /// Integer counter starting at zero.
        /// </summary>
        private int m_iApplyMinimization = 0;

        /// <summary>
        /// Both position counters start at zero.
        /// </summary>
        private int m_iTimeOutImagePos = 0;
        private int m_iOnlineIndicatorPos = 0;

        /// <summary>
        /// Both flags start false.
        /// </summary>
        private bool m_bWindowClosing = false;
        
        private bool m_bIgnoreSelectedDtmChanges = false;

        



        // Menu constants
        private const int CMENU_EXCLUDE = 0;
        /// <summary>
        /// The CMENU_ values 0 to 2 and the CMATCH_ values 3 to 7 form one range from 0 to 7 with
        /// no gaps and no repeats across the two groups.
        /// </summary>
        private const int CMENU_REMOVE = 1;
        private const int CMENU_ONLINE = 2;

        private const int CMATCH_BEST = 3;
        private const int CMATCH_BAD = 4;
        private const int CMATCH_NOTFOUND = 5;
        private const int CMATCH_BESTUNKNOWN = 6;
        private const int CMATCH_BEST_DEVREVLEV = 7;


        // Other constants
        private const int CINFO_EQUAL = 0;
        /// <summary>
        /// The CINFO_ values run from 0 to 3, each distinct.
        /// </summary>
        private const int CINFO_NOTEQUAL = 1;
        private const int CINFO_INFO = 2;
        private const int CINFO_NOINFO = 3;

        private const int CTREE_DRIVER = 0;
        /// <summary>
        /// The CTREE_ values run from 0 to 3, each distinct.
        /// </summary>
        private const int CTREE_CHANNEL = 1;
        private const int CTREE_PROJECT = 2;
        private const int CTREE_DTM = 3;

        /// <summary>
        /// Layout sizes as integers; Windows Forms sizes and positions controls in pixels.
        /// </summary>
        private const int CHEADER_HEIGHT = 80;
        private const int CMAIN_HEIGHT = 500;
        private const int CVERT_SEPARATOR = 8;
        private const int CMAIN_VERT_SEPARATOR = 4;
        private const int CMAIN_PNL_INFO_HEIGHT = 134;
        private const int CFOOTER_HEIGHT = 40;
        private const int CDTMINFO_WIDTH = 216;

        /// <summary>
        /// Horizontal margins and footer button spacing, also integer pixel values.
        /// </summary>
        private const int CLEFT_MARGIN = 4;
        private const int CRIGHT_MARGIN = 4;
        private const int CFOOTER_BTN_TOP = 10;
        private const int CFOOTER_BTN_SEPARATOR = 10;

        /// <summary>
        /// Margin around the header pictures and the fixed width for the settings groups.
        /// </summary>
        private const int CHEADER_PIC_MARGIN = 5;
        private const int CSETTINGS_GRP_WIDTH = 450;

        // Constants for lstInfo
        private const int LST_INFO_TAG = 0;
        /// <summary>
        /// Indexes run from 0 to 7. In a ListViewItem, SubItems[0] is the item's own text, so index
        /// 0 (tag) addresses that text and 7 (device revision level) the eighth column.
        /// </summary>
        private const int LST_INFO_ADDR = 1;
        private const int LST_INFO_DEV_TYPE = 2;
        private const int LST_INFO_MAN_ID = 3;
        private const int LST_INFO_HW_REV = 4;
        private const int LST_INFO_SW_REV = 5;
        private const int LST_INFO_CMD_REV = 6;
        private const int LST_INFO_DEV_REV_LEV = 7;

        // Constants for lstDTMInfo
        private const int LST_DTM_INFO_MAN_ID = 0;
        /// <summary>
        /// Same scheme for the DTM list, but the order differs from _lstInfo: manufacturer ID is 0
        /// here, while in _lstInfo it is 3. Index constants from the two groups therefore can't be
        /// swapped.
        /// </summary>
        private const int LST_DTM_INFO_DEV_TYPE = 1;
        private const int LST_DTM_INFO_SUBDEV_TYPE = 2;
        private const int LST_DTM_INFO_NAME = 3;
        private const int LST_DTM_INFO_VENDOR = 4;
        private const int LST_DTM_INFO_DESCR = 5;
        private const int LST_DTM_INFO_VERSION = 6;
        private const int LST_DTM_INFO_DEVREVLEV = 7;


        #endregion

        #region Properties

        /// <summary>
        /// Wraps _m_oBusinessObject so that subscribing to and unsubscribing from its events always
        /// follows the current object.
        /// </summary>
        private clsBO m_oBusinessObject
        {
            // The getter is not synchronized and simply returns the current reference.
            get
            {
                return _m_oBusinessObject;
            }
            // MethodImplOptions.Synchronized on an instance member locks on the instance for the
            // whole setter, so two threads assigning at once run the detach, store and attach
            // steps one after the other rather than interleaved.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // On the first assignment the field is null and removal is skipped. Otherwise the
                // old object's handlers are removed first, so it can no longer call into this
                // control.
                if (_m_oBusinessObject != null)
                {
                    // The removals mirror the additions below one for one, so a handler added to
                    // the list below also needs its matching removal here. Otherwise the old
                    // object keeps calling it after a swap.
                    _m_oBusinessObject.OnScanCancel -= m_oBusinessObject_OnScanCancel;
                    _m_oBusinessObject.OnError -= m_oBusinessObject_OnError;
                    _m_oBusinessObject.OnLanguageChanged -= m_oBusinessObject_OnLanguageChanged;
                    _m_oBusinessObject.OnTimeOutHide -= m_oBusinessObject_OnTimeOutHide;
                    _m_oBusinessObject.OnTimeOutProgress -= m_oBusinessObject_OnTimeOutProgress;
                    _m_oBusinessObject.OnTimeOutFinished -= m_oBusinessObject_OnTimeOutFinished;
                    _m_oBusinessObject.OnTimeOutStarted -= m_oBusinessObject_OnTimeOutStarted;
                    _m_oBusinessObject.OnManualApplyStarted -= m_oBusinessObject_OnManualApplyStarted;
                    _m_oBusinessObject.OnManualScanStarted -= m_oBusinessObject_OnManualScanStarted;
                    _m_oBusinessObject.OnProjectSaved -= m_oBusinessObject_OnProjectSaved;
                    _m_oBusinessObject.OnApplyStarted -= m_oBusinessObject_OnApplyStarted;
                    _m_oBusinessObject.OnAddinFinalizing -= m_oBusinessObject_OnAddinFinalizing;
                    _m_oBusinessObject.OnDtmsUploadFinished -= m_oBusinessObject_OnDtmsUploadFinished;
                    _m_oBusinessObject.OnDtmsConnectionFinished -= m_oBusinessObject_OnDtmsConnectionFinished;
                    _m_oBusinessObject.OnLoadConfiguration -= m_oBusinessObject_OnLoadConfiguration;
                    _m_oBusinessObject.OnAddProjectStarted -= m_oBusinessObject_OnAddProjectStarted;
                    _m_oBusinessObject.OnAddProjectFinished -= m_oBusinessObject_OnAddProjectFinished;
                    _m_oBusinessObject.OnScanStarted -= m_oBusinessObject_OnScanStarted;
                    _m_oBusinessObject.OnScanFinished -= m_oBusinessObject_OnScanFinished;
                    _m_oBusinessObject.OnComDtmsConnectionFinished -= m_oBusinessObject_OnComDtmsConnectionFinished;
                    _m_oBusinessObject.OnCommDtmUpdated -= m_oBusinessObject_OnCommDtmUpdated;
                    _m_oBusinessObject.OnCommDtmAdded -= m_oBusinessObject_OnCommDtmAdded;
                    _m_oBusinessObject.OnChannelDeleted -= m_oBusinessObject_OnChannelDeleted;
                    _m_oBusinessObject.OnDeviceDeleted -= m_oBusinessObject_OnDeviceDeleted;
                    _m_oBusinessObject.OnCommDtmDeleted -= m_oBusinessObject_OnCommDtmDeleted;
                    _m_oBusinessObject.OnDeviceUpdated -= m_oBusinessObject_OnDeviceUpdated;
                    _m_oBusinessObject.OnOnlineScanFinished -= m_oBusinessObject_OnOnlineScanFinished;
                    _m_oBusinessObject.OnChannelUpdated -= m_oBusinessObject_OnChannelUpdated;
                    _m_oBusinessObject.OnProgress -= m_oBusinessObject_OnProgress;
                    _m_oBusinessObject.OnFdtScanFinished -= m_oBusinessObject_OnFdtScanFinished;
                }

                // The field is stored before subscribing, so handlers that read m_oBusinessObject
                // already see the new object.
                _m_oBusinessObject = value;

                // Assigning null leaves the control with no subscriptions at all. Reassigning the
                // same object removes and then re-adds each handler, so each handler is still
                // attached exactly once.
                if (_m_oBusinessObject != null)
                {
                    // Attaches the same thirty handlers that were detached above, in the same
                    // order.
                    _m_oBusinessObject.OnScanCancel += m_oBusinessObject_OnScanCancel;
                    _m_oBusinessObject.OnError += m_oBusinessObject_OnError;
                    _m_oBusinessObject.OnLanguageChanged += m_oBusinessObject_OnLanguageChanged;
                    _m_oBusinessObject.OnTimeOutHide += m_oBusinessObject_OnTimeOutHide;
                    _m_oBusinessObject.OnTimeOutProgress += m_oBusinessObject_OnTimeOutProgress;
                    _m_oBusinessObject.OnTimeOutFinished += m_oBusinessObject_OnTimeOutFinished;
                    _m_oBusinessObject.OnTimeOutStarted += m_oBusinessObject_OnTimeOutStarted;
                    _m_oBusinessObject.OnManualApplyStarted += m_oBusinessObject_OnManualApplyStarted;
                    _m_oBusinessObject.OnManualScanStarted += m_oBusinessObject_OnManualScanStarted;
                    _m_oBusinessObject.OnProjectSaved += m_oBusinessObject_OnProjectSaved;
                    _m_oBusinessObject.OnApplyStarted += m_oBusinessObject_OnApplyStarted;
                    _m_oBusinessObject.OnAddinFinalizing += m_oBusinessObject_OnAddinFinalizing;
                    _m_oBusinessObject.OnDtmsUploadFinished += m_oBusinessObject_OnDtmsUploadFinished;
                    _m_oBusinessObject.OnDtmsConnectionFinished += m_oBusinessObject_OnDtmsConnectionFinished;
                    _m_oBusinessObject.OnLoadConfiguration += m_oBusinessObject_OnLoadConfiguration;
                    _m_oBusinessObject.OnAddProjectStarted += m_oBusinessObject_OnAddProjectStarted;
                    _m_oBusinessObject.OnAddProjectFinished += m_oBusinessObject_OnAddProjectFinished;
                    _m_oBusinessObject.OnScanStarted += m_oBusinessObject_OnScanStarted;
                    _m_oBusinessObject.OnScanFinished += m_oBusinessObject_OnScanFinished;
                    _m_oBusinessObject.OnComDtmsConnectionFinished += m_oBusinessObject_OnComDtmsConnectionFinished;
                    _m_oBusinessObject.OnCommDtmUpdated += m_oBusinessObject_OnCommDtmUpdated;
                    _m_oBusinessObject.OnCommDtmAdded += m_oBusinessObject_OnCommDtmAdded;
                    _m_oBusinessObject.OnChannelDeleted += m_oBusinessObject_OnChannelDeleted;
                    _m_oBusinessObject.OnDeviceDeleted += m_oBusinessObject_OnDeviceDeleted;
                    _m_oBusinessObject.OnCommDtmDeleted += m_oBusinessObject_OnCommDtmDeleted;
                    _m_oBusinessObject.OnDeviceUpdated += m_oBusinessObject_OnDeviceUpdated;
                    _m_oBusinessObject.OnOnlineScanFinished += m_oBusinessObject_OnOnlineScanFinished;
                    _m_oBusinessObject.OnChannelUpdated += m_oBusinessObject_OnChannelUpdated;
                    _m_oBusinessObject.OnProgress += m_oBusinessObject_OnProgress;
                    _m_oBusinessObject.OnFdtScanFinished += m_oBusinessObject_OnFdtScanFinished;
                }
            }
        }

        #endregion

        #region Constructors/Deconstructors

        /// <summary>
        /// The base constructor runs first, then InitializeComponent creates and arranges the
        /// designer controls.
        /// </summary>
        public ctrlMainHartScan()
            : base()
        {

            //This call is required by the Windows Form Designer.
            InitializeComponent();

            // This runs after InitializeComponent, so any code triggered during control creation
            // that reads m_Control would find it still null.
            m_Control = this;
        }

        #endregion
    }
}
