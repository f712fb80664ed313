using System.Windows.Forms;
using System.Xml;
using AsynchronizerLibrary;
using WelraTo;

namespace PWHARTScan
{
    /// <summary>
    /// The step the view's scan is in; NotScaning between scans.
    /// </summary>
    public enum ScanSteps { NotScaning, FdtScan, OnlineScan, TimeOut, Apply }

    /// <summary>
    /// The scan. It reads the project's communication drivers (its root nodes) and their channels,
    /// asks each channel's driver which devices answer on its bus, matches them with the catalogue
    /// and adds the new ones under their channel. Each step is reported through the events, on the
    /// thread of the view that started it; the drivers are asked on Asynchronizer's thread.
    /// </summary>
    public class clsBO
    {
        /// <summary>
        /// The driver action (Escape) that asks a channel for its devices. The answer is an array of
        /// rows, a device each, as clsDevice reads it; Nothing when the driver knows none.
        /// </summary>
        public const string CSCAN_ACTION = "PACTWARE_SCAN";

        /// <summary>
        /// Seconds counted down after a scan before its devices are applied by themselves.
        /// </summary>
        private const int CTIMEOUT = 5;

        public event Action OnScanStarted, OnComDtmsConnectionFinished, OnFdtScanFinished, OnOnlineScanFinished, OnScanFinished, OnScanCancel;
        public event Action OnManualScanStarted, OnManualApplyStarted, OnApplyStarted, OnDtmsConnectionFinished, OnDtmsUploadFinished;
        public event Action OnTimeOutFinished, OnTimeOutHide, OnLoadConfiguration, OnLanguageChanged, OnAddinFinalizing;
        public event Action<int> OnTimeOutStarted, OnTimeOutProgress;
        public event Action<int, string> OnProgress;
        public event Action<string> OnError, OnProjectSaved, OnCommDtmDeleted, OnChannelDeleted;
        public event Action<IPACTwareProjectNode> OnCommDtmAdded, OnCommDtmUpdated, OnChannelUpdated;
        public event Action<clsDevice> OnDeviceUpdated, OnDeviceDeleted, OnAddProjectStarted;
        public event Action<clsDevice, bool> OnAddProjectFinished;

        private readonly IPACTwareKernel m_Kernel;
        private readonly clsAddin m_Addin;
        private readonly Timer m_TimeOut = new Timer { Interval = 1000 };
        private int m_TimeLeft;
        private List<string> m_CommDtms = new List<string>();
        private List<string> m_Channels = new List<string>();
        private HashSet<string> m_Found;

        /// <summary>
        /// The view's asynchronizer, which asks the channels.
        /// </summary>
        public ctrlAsynchronizer Asynchronizer;

        /// <summary>
        /// The devices of the last scan.
        /// </summary>
        public readonly List<clsDevice> Devices = new List<clsDevice>();

        /// <summary>
        /// The Settings, by the names of the view's check boxes (AutoScan, ConnectBefore, ...), and
        /// the file the project is saved as after Apply.
        /// </summary>
        public readonly Dictionary<string, bool> Settings = new Dictionary<string, bool>();
        public string ProjectName = "";

        public clsBO(IPACTwareKernel kernel, clsAddin addin)
        {
            m_Kernel = kernel;
            m_Addin = addin;
            m_TimeOut.Tick += TimeOut_Tick;
        }

        public bool Setting(string name)
        {
            return Settings.TryGetValue(name, out bool value) && value;
        }

        /// <summary>
        /// Starts a scan unless one runs: the communication drivers (connected first when
        /// ConnectBefore) and their channels at once, the channels' devices on Asynchronizer's
        /// thread, then the match; with AddFound a countdown to Apply follows.
        /// </summary>
        public void Scan(bool manual)
        {
            try
            {
                TraceIn();
                if (!Asynchronizer.IsBusy)
                {
                    HideTimeOut();
                    if (manual) OnManualScanStarted?.Invoke();
                    OnScanStarted?.Invoke();
                    IPACTwareProject project = m_Kernel.Project();
                    var commDtms = new List<IPACTwareProjectNode>();
                    for (int i = 1; i <= project.Collection.Count; i++)
                    {
                        if (project.Collection.Item(i).Parents.Count == 0) commDtms.Add(project.Collection.Item(i));
                    }
                    if (Setting("ConnectBefore"))
                    {
                        commDtms.ForEach(comm => project.ConnectNode(comm.id, false));
                        OnComDtmsConnectionFinished?.Invoke();
                    }
                    var channels = new List<IPACTwareProjectNode>();
                    foreach (IPACTwareProjectNode comm in commDtms)
                    {
                        if (m_CommDtms.Contains(comm.id)) OnCommDtmUpdated?.Invoke(comm); else OnCommDtmAdded?.Invoke(comm);
                        for (int i = 1; i <= comm.Childs.Count; i++)
                        {
                            channels.Add(comm.Childs.Item(i));
                            OnChannelUpdated?.Invoke(comm.Childs.Item(i));
                        }
                    }
                    List<string> commIds = commDtms.ConvertAll(node => node.id);
                    List<string> channelIds = channels.ConvertAll(node => node.id);
                    m_Channels.FindAll(id => !channelIds.Contains(id)).ForEach(id => OnChannelDeleted?.Invoke(id));
                    m_CommDtms.FindAll(id => !commIds.Contains(id)).ForEach(id => OnCommDtmDeleted?.Invoke(id));
                    m_CommDtms = commIds;
                    m_Channels = channelIds;
                    OnFdtScanFinished?.Invoke();
                    m_Found = new HashSet<string>();
                    ctrlAsynchronizer asynchronizer = Asynchronizer;
                    asynchronizer.Run(() => AskChannels(asynchronizer, channels), ScanEnded);
                }
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
        }

        /// <summary>
        /// On the asynchronizer's thread: each channel's driver is asked for its devices; the
        /// answers go to DeviceFound on the view's thread.
        /// </summary>
        private void AskChannels(ctrlAsynchronizer asynchronizer, List<IPACTwareProjectNode> channels)
        {
            for (int i = 0; i < channels.Count && !asynchronizer.CancellationPending; i++)
            {
                IPACTwareProjectNode channel = channels[i];
                int percent = 100 * i / channels.Count;
                asynchronizer.Report(() => OnProgress?.Invoke(percent, channel.Caption));
                try
                {
                    PACTwareConfigDTM dtm = (PACTwareConfigDTM)channel.ObjectPointer;
                    object[] rows = (object[])dtm.Escape(dtm, CSCAN_ACTION, null) ?? new object[0];
                    asynchronizer.Report(() => Array.ForEach(rows, row => DeviceFound(channel, (object[])row)));
                }
                catch (Exception ex)
                {
                    asynchronizer.Report(() => Error(channel.Caption + ": " + ex.Message));
                }
            }
        }

        /// <summary>
        /// A device is the project's child of its channel whose driver has its address.
        /// </summary>
        private void DeviceFound(IPACTwareProjectNode channel, object[] row)
        {
            var device = new clsDevice(channel, row);
            for (int i = 1; i <= channel.Childs.Count; i++)
            {
                PACTwareParameter address = ((PACTwareConfigDTM)channel.Childs.Item(i).ObjectPointer).Parameter.Item("Address");
                if (address != null && Convert.ToString(address.value) == device.Address) device.ProjectNode = channel.Childs.Item(i);
            }
            int index = Devices.FindIndex(known => known.Key == device.Key);
            if (index < 0) Devices.Add(device); else Devices[index] = device;
            m_Found.Add(device.Key);
            OnDeviceUpdated?.Invoke(device);
        }

        /// <summary>
        /// A cancelled scan ends here. Else the devices that no longer answer go, and the others are
        /// matched.
        /// </summary>
        private void ScanEnded()
        {
            try
            {
                TraceIn();
                if (Asynchronizer.CancellationPending)
                {
                    OnScanCancel?.Invoke();
                }
                else
                {
                    foreach (clsDevice gone in Devices.FindAll(device => !m_Found.Contains(device.Key)))
                    {
                        Devices.Remove(gone);
                        OnDeviceDeleted?.Invoke(gone);
                    }
                    OnOnlineScanFinished?.Invoke();
                    Match();
                    OnScanFinished?.Invoke();
                    if (Setting("AddFound"))
                    {
                        m_TimeLeft = CTIMEOUT;
                        m_TimeOut.Start();
                        OnTimeOutStarted?.Invoke(m_TimeLeft);
                    }
                }
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
        }

        /// <summary>
        /// OnTimeOutFinished asks the view for the automatic apply.
        /// </summary>
        private void TimeOut_Tick(object sender, EventArgs e)
        {
            if (--m_TimeLeft > 0)
            {
                OnTimeOutProgress?.Invoke(m_TimeLeft);
            }
            else
            {
                m_TimeOut.Stop();
                OnTimeOutFinished?.Invoke();
            }
        }

        private void HideTimeOut()
        {
            if (m_TimeOut.Enabled)
            {
                m_TimeOut.Stop();
                OnTimeOutHide?.Invoke();
            }
        }

        /// <summary>
        /// Stop: a running scan ends unmatched, a countdown to Apply is called off.
        /// </summary>
        public void Cancel()
        {
            HideTimeOut();
            Asynchronizer?.Cancel();
        }

        /// <summary>
        /// Gives each device the catalogue entries that may go under its channel: those of its
        /// vendor and device type (a best match, chosen at once), else those of its vendor alone
        /// (for the user to choose), else none (not found).
        /// </summary>
        public void Match()
        {
            try
            {
                TraceIn();
                IPACTwareCatalogueNodeCollection catalogue = m_Kernel.Catalogue();
                foreach (clsDevice device in Devices)
                {
                    var vendor = new List<IPACTwareCatalogueNode>();
                    for (int i = 1; i <= catalogue.Count; i++)
                    {
                        IPACTwareCatalogueNode entry = catalogue.Item(i);
                        if (string.Equals(entry.Vendor, device.ManufacturerId, StringComparison.OrdinalIgnoreCase) && ((IPACTwareProjectNodeTopology)device.Channel).AddChildValid(entry)) vendor.Add(entry);
                    }
                    device.Candidates = vendor.FindAll(entry => string.Equals(entry.DeviceTypeid, device.DeviceType, StringComparison.OrdinalIgnoreCase));
                    device.BestMatch = device.Candidates.Count > 0;
                    if (!device.BestMatch) device.Candidates = vendor;
                    device.Chosen = device.BestMatch ? device.Candidates[0] : null;
                    OnDeviceUpdated?.Invoke(device);
                }
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
        }

        /// <summary>
        /// Adds each device with a chosen driver that the project does not hold under its channel,
        /// through the kernel; then, as the Settings say, connects and uploads the new nodes and
        /// saves the project as ProjectName.
        /// </summary>
        public void Apply(bool manual)
        {
            try
            {
                TraceIn();
                HideTimeOut();
                if (manual) OnManualApplyStarted?.Invoke();
                OnApplyStarted?.Invoke();
                IPACTwareProject project = m_Kernel.Project();
                var added = new List<IPACTwareProjectNode>();
                foreach (clsDevice device in Devices.FindAll(device => device.ProjectNode == null && device.Chosen != null))
                {
                    OnAddProjectStarted?.Invoke(device);
                    int count = device.Channel.Childs.Count;
                    if (project.AddProjectNode(device.Channel.id, "", device.Chosen.id, "") && device.Channel.Childs.Count > count)
                    {
                        device.ProjectNode = device.Channel.Childs.Item(device.Channel.Childs.Count);
                        added.Add(device.ProjectNode);
                    }
                    OnAddProjectFinished?.Invoke(device, device.ProjectNode != null);
                }
                if (Setting("ConnectAfter"))
                {
                    added.ForEach(node => project.ConnectNode(node.id, false));
                    OnDtmsConnectionFinished?.Invoke();
                }
                if (Setting("Upload"))
                {
                    added.ForEach(node => project.UploadNode(node.id, false));
                    OnDtmsUploadFinished?.Invoke();
                }
                if (Setting("SaveAs") && ProjectName != "" && ((IPACTwareAction)m_Kernel).SaveProject(ProjectName))
                {
                    OnProjectSaved?.Invoke(ProjectName);
                }
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
        }

        /// <summary>
        /// Takes the Settings from an XML text whose root element names them as attributes, e.g.
        /// &lt;HartScan AutoScan="true" SaveAs="1" ProjectName="anlage.PW3"/&gt;.
        /// </summary>
        public void LoadConfiguration(string xml)
        {
            try
            {
                TraceIn();
                var doc = new XmlDocument();
                doc.LoadXml(xml);
                foreach (XmlAttribute attr in doc.DocumentElement.Attributes)
                {
                    if (attr.Name == "ProjectName") ProjectName = attr.Value; else Settings[attr.Name] = XmlConvert.ToBoolean(attr.Value);
                }
                OnLoadConfiguration?.Invoke();
                TraceOut();
            }
            catch (Exception ex)
            {
                Error(ex.Message);
            }
        }

        /// <summary>
        /// An error goes to the kernel's error list, then to the view.
        /// </summary>
        private void Error(string text)
        {
            ((IPACTwareErrorHandler)m_Kernel).Add(m_Addin, text);
            OnError?.Invoke(text);
        }

        public void LanguageChanged()
        {
            OnLanguageChanged?.Invoke();
        }

        /// <summary>
        /// The add-in unloads: a running scan stops, and the view is told.
        /// </summary>
        public void AddinFinalizing()
        {
            Cancel();
            OnAddinFinalizing?.Invoke();
        }
    }
}
