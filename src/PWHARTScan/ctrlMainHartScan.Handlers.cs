/*
 * A HART scan view: Initialise stores the host's event sink, its window and the add-in, builds the
 * language helper, and gives the add-in's business object the view's _ctrlScanAsync as its
 * Asynchronizer. The buttons call Scan, Cancel, Match and Apply on that object. Its events fill
 * the tree, the device list, the driver details, the progress bar and the log. SetScanState keeps
 * the buttons in step with the phases: FdtScan at scan start, OnlineScan once the project is read,
 * TimeOut during the countdown, Apply while applying, and NotScaning at the end or on cancel.
 * m_CurrentDevice ties the tree or list selection to the candidate box, and
 * m_bIgnoreSelectedDtmChanges keeps a refill of that box from counting as the user's choice.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PWHARTScan
{
    /// <summary>
    /// The view's work: it opens on its add-in's scan (clsBO), passes the buttons and the Settings
    /// to it, and shows what its events carry in the tree, the lists and the log.
    /// </summary>
    public partial class ctrlMainHartScan
    {
        /// <summary>
        /// Created in Initialise from the add-in's MainLanguage, so GetString and SetLanguage
        /// cannot run before Initialise.
        /// </summary>
        private clsControlLanguageHelper m_Language;

        /// <summary>
        /// Each box is named _chk and the name of its setting in clsBO.Settings.
        /// </summary>
        private CheckBox[] SettingBoxes => new[] { _chkAutoScan, _chkConnectBefore, _chkAddFound, _chkConnectAfter, _chkUpload, _chkMinimize, _chkCloseWindow, _chkSaveAs };

        /// <summary>
        /// Both strings go by ref to the helper, but only this method's own copies are passed, so
        /// callers can hand in literals and keep them as they are.
        /// </summary>
        private string GetString(string name, string defvalue)
        {
            return m_Language.GetString(ref name, ref defvalue);
        }

        #region IPACTwareControl

        /// <summary>
        /// Returns true only when every step below succeeds; any exception is shown and leaves the
        /// result false.
        /// </summary>
        public override bool IPACTwareControl_Initialise(IPACTwareControlEvents eventsink, IPACTwareDescriptor srcobj, PACTwareEnumUserinterfaceType typ, string typinfo)
        {
            bool blnRet = false;
            try
            {
                TraceIn();
                m_PWEvent = eventsink;
                // The event sink also has to be the host window; if it is not, the cast throws and
                // the catch makes Initialise return false.
                m_PWWindow = (IPACTwareWindow)eventsink;
                m_Source = (clsAddin)srcobj;
                m_Language = new clsControlLanguageHelper(m_Source.MainLanguage, this);
                // The business object is the add-in's own, so scan results and settings outlive
                // this view.
                m_oBusinessObject = m_Source.BusinessObject;
                m_oBusinessObject.Asynchronizer = _ctrlScanAsync;
                // The language helper exists from the line above, and ShowSettings needs
                // m_oBusinessObject, so these calls must follow the assignments above them.
                SetLanguage();
                ShowSettings();
                _txtAboutText.Text = m_Source.IPACTwareInfomation_Name + "\r\nVersion " + m_Source.version + "\r\n" + m_Source.Company;
                blnRet = true;
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
            return blnRet;
        }

        /// <summary>
        /// A running scan or countdown stops with the view; the scan keeps its results.
        /// </summary>
        public override bool IPACTwareControl_Unload()
        {
            try
            {
                TraceIn();
                // m_bWindowClosing makes the teardown run once; a second call skips it and still
                // returns true.
                if (!m_bWindowClosing)
                {
                    m_bWindowClosing = true;
                    m_oBusinessObject.Cancel();
                    m_oBusinessObject = null;
                    // The host hears of the unload only after the business object has been
                    // cancelled and dropped; the references after this are then cleared.
                    m_PWEvent.OnUnload();
                    m_PWEvent = null;
                    m_PWWindow = null;
                    m_Source = null;
                }
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
            // Unload reports true even when the teardown threw.
            return true;
        }

        #endregion

        private void SetLanguage()
        {
            m_Language.Update();
            m_PWWindow.Caption = GetString("Caption", "HART-Scan");
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // _chkAutoScan was filled from the Settings in Initialise; the automatic start passes
            // false, and the Start button passes true.
            if (_chkAutoScan.Checked) m_oBusinessObject.Scan(false);
        }

        private void ShowSettings()
        {
            foreach (CheckBox chk in SettingBoxes)
            {
                // Substring(4) strips the "_chk" prefix, so "_chkAutoScan" reads the setting
                // "AutoScan".
                chk.Checked = m_oBusinessObject.Setting(chk.Name.Substring(4));
            }
            _txtProjectName.Text = m_oBusinessObject.ProjectName;
        }

        /// <summary>
        /// The buttons follow the step: Start, Apply and Match between scans and during the
        /// countdown, Stop while a scan or the countdown runs.
        /// </summary>
        private void SetScanState(ScanSteps state)
        {
            m_enumScanState = state;
            // Worked cases: TimeOut enables Start, Apply, Match and also Stop; Apply disables all
            // four; FdtScan and OnlineScan enable Stop only and show the waiting panel.
            _btnStart.Enabled = _btnApply.Enabled = _btnMatch.Enabled = state == ScanSteps.NotScaning || state == ScanSteps.TimeOut;
            _btnStop.Enabled = state != ScanSteps.NotScaning && state != ScanSteps.Apply;
            _pnlWaiting.Visible = state == ScanSteps.FdtScan || state == ScanSteps.OnlineScan;
        }

        private void Log(string text, bool error = false)
        {
            // Putting the selection at the end first makes the colour set next apply to the
            // appended line only: red for errors, the control's ForeColor otherwise.
            _rtfLog.SelectionStart = _rtfLog.TextLength;
            _rtfLog.SelectionColor = error ? Color.Red : _rtfLog.ForeColor;
            _rtfLog.AppendText(DateTime.Now.ToString("HH:mm:ss") + "  " + text + "\n");
        }

        /// <summary>
        /// After the apply the view closes or minimizes as the Settings say.
        /// </summary>
        private void Apply(bool manual)
        {
            m_oBusinessObject.Apply(manual);
            // CloseWindow is checked before Minimize, so with both set the window unloads.
            SetScanState(ScanSteps.NotScaning);
            if (m_oBusinessObject.Setting("CloseWindow")) m_PWWindow.Unload();
            else if (m_oBusinessObject.Setting("Minimize")) Minimize();
        }

        private void Minimize()
        {
            FindForm().WindowState = FormWindowState.Minimized;
        }

        #region Topology

        /// <summary>
        /// The tree node keyed key among nodes, added when missing.
        /// </summary>
        private void ShowNode(TreeNodeCollection nodes, string key, string text, int image, object tag)
        {
            // Looks only among the given collection's direct children, so a repeated add or update
            // event reuses the node instead of adding a duplicate.
            TreeNode node = nodes.ContainsKey(key) ? nodes[key] : nodes.Add(key, text);
            node.Text = text;
            node.ImageIndex = node.SelectedImageIndex = image;
            node.Tag = tag;
            // Root nodes have no parent; child nodes open their parent so the new or changed node
            // is visible.
            node.Parent?.Expand();
        }

        private void RemoveNode(string key)
        {
            // Searches every level, so each node with this key is removed, together with its child
            // nodes.
            foreach (TreeNode node in _trTopology.Nodes.Find(key, true))
            {
                node.Remove();
            }
        }

        private static int MatchImage(clsDevice device)
        {
            // A device with no candidate list yet is not matched and gets -1, meaning no image; an
            // empty list shows not-found; otherwise BestMatch picks between best and bad.
            if (device.Candidates == null) return -1;
            if (device.Candidates.Count == 0) return CMATCH_NOTFOUND;
            return device.BestMatch ? CMATCH_BEST : CMATCH_BAD;
        }

        /// <summary>
        /// The tag, and once matched the chosen driver or why there is none.
        /// </summary>
        private string DeviceText(clsDevice device)
        {
            if (device.Candidates == null) return device.Tag;
            if (device.Chosen != null) return device.Tag + " - " + device.Chosen.Name;
            // A device tagged "T1" with an empty candidate list reads "T1 - " plus the not-found
            // text; with candidates but none chosen, it reads "T1 - " plus the choose text.
            return device.Tag + " - " + (device.Candidates.Count == 0 ? GetString("NotFound", "kein Treiber gefunden") : GetString("Choose", "Treiber wählen"));
        }

        /// <summary>
        /// The device under its channel in the tree, its answer in a row of _lstInfo.
        /// </summary>
        private void ShowDevice(clsDevice device)
        {
            // The channel is looked up at any depth; if it is not in the tree, the device is still
            // listed in _lstInfo but gets no tree node.
            TreeNode[] channel = _trTopology.Nodes.Find(device.Channel.id, true);
            // The icon switches to the project image once the device has a ProjectNode.
            if (channel.Length > 0) ShowNode(channel[0].Nodes, device.Key, DeviceText(device), device.ProjectNode == null ? CTREE_DTM : CTREE_PROJECT, device);
            int index = _lstInfo.Items.IndexOfKey(device.Key);
            // A new row is built from the Info array and named by device.Key, which is what
            // IndexOfKey here and RemoveByKey on deletion look up.
            ListViewItem item = index < 0 ? _lstInfo.Items.Add(new ListViewItem(device.Info) { Name = device.Key }) : _lstInfo.Items[index];
            // An existing row needs these columns rewritten; Info must hold an entry for each
            // index up to LST_INFO_DEV_REV_LEV.
            for (int i = LST_INFO_TAG; i <= LST_INFO_DEV_REV_LEV; i++)
            {
                item.SubItems[i].Text = device.Info[i];
            }
            item.Tag = device;
            item.ImageIndex = MatchImage(device);
            // Refreshes the driver box and details when the updated device is the one shown.
            if (device.Key == m_CurrentDevice?.Key) SelectDevice(device);
        }

        /// <summary>
        /// The selected device's candidate drivers in _cbxDTMs, the chosen one in _lstDTMInfo.
        /// </summary>
        private void SelectDevice(clsDevice device)
        {
            m_CurrentDevice = device;
            // Clearing and refilling the box raises SelectedIndexChanged; while the flag is set
            // that handler ignores it, so it neither overwrites Chosen nor calls back into
            // ShowDevice.
            m_bIgnoreSelectedDtmChanges = true;
            _cbxDTMs.Items.Clear();
            if (device?.Candidates != null)
            {
                device.Candidates.ForEach(entry => _cbxDTMs.Items.Add(entry.Name));
                // IndexOf returns -1 when nothing is chosen, which leaves the box without a
                // selection.
                _cbxDTMs.SelectedIndex = device.Candidates.IndexOf(device.Chosen);
            }
            m_bIgnoreSelectedDtmChanges = false;
            // One slot per _lstDTMInfo row; rows without a value, and every row when no driver is
            // chosen or no device is selected, show an empty string.
            var values = new string[LST_DTM_INFO_DEVREVLEV + 1];
            IPACTwareCatalogueNode chosen = device?.Chosen;
            if (chosen != null)
            {
                values[LST_DTM_INFO_MAN_ID] = chosen.Vendor;
                values[LST_DTM_INFO_DEV_TYPE] = chosen.DeviceTypeid;
                values[LST_DTM_INFO_NAME] = chosen.Name;
                values[LST_DTM_INFO_VENDOR] = chosen.Vendor;
                values[LST_DTM_INFO_DESCR] = chosen.Description;
            }
            for (int i = 0; i < values.Length; i++)
            {
                _lstDTMInfo.Items[i].SubItems[1].Text = values[i] ?? "";
            }
        }

        #endregion

        #region Control events

        private void _btnStart_Click(object sender, EventArgs e)
        {
            m_oBusinessObject.Scan(true);
        }

        private void _btnStop_Click(object sender, EventArgs e)
        {
            m_oBusinessObject.Cancel();
        }

        private void _btnApply_Click(object sender, EventArgs e)
        {
            Apply(true);
        }

        private void _btnMatch_Click(object sender, EventArgs e)
        {
            m_oBusinessObject.Match();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            m_PWWindow.Unload();
        }

        private void _btnHelp_Click(object sender, EventArgs e)
        {
            Help.ShowHelp(this, m_Source.MainLanguage.Helpfile);
        }

        private void _btnMinMax_Click(object sender, EventArgs e)
        {
            Minimize();
        }

        private void _btnClearLog_Click(object sender, EventArgs e)
        {
            _rtfLog.Clear();
        }

        private void _btnClearXml_Click(object sender, EventArgs e)
        {
            _rtfXml.Clear();
        }

        private void _btnLoadXml_Click(object sender, EventArgs e)
        {
            if (_dlgOpenXml.ShowDialog() == DialogResult.OK)
            {
                // The file's text is shown first and then the same text goes to the business
                // object as its configuration.
                _rtfXml.Text = System.IO.File.ReadAllText(_dlgOpenXml.FileName);
                m_oBusinessObject.LoadConfiguration(_rtfXml.Text);
            }
        }

        private void _btnSavePath_Click(object sender, EventArgs e)
        {
            _dlgSaveFile.FileName = _txtProjectName.Text;
            // The dialog opens on the current name; only OK changes the box, and TextChanged then
            // passes the new name on.
            if (_dlgSaveFile.ShowDialog() == DialogResult.OK) _txtProjectName.Text = _dlgSaveFile.FileName;
        }

        private void _txtProjectName_TextChanged(object sender, EventArgs e)
        {
            // Before Initialise and after Unload there is no business object, so the change stays
            // in the box only.
            if (m_oBusinessObject != null) m_oBusinessObject.ProjectName = _txtProjectName.Text;
        }

        private void Setting_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox chk = (CheckBox)sender;
            // Uses the same prefix rule as ShowSettings, writing the box's state back to the
            // setting of that name.
            if (m_oBusinessObject != null) m_oBusinessObject.Settings[chk.Name.Substring(4)] = chk.Checked;
        }

        private void _trTopology_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Driver and channel nodes carry project nodes as tags, so selecting one gives null
            // and empties the driver box and details.
            SelectDevice(e.Node.Tag as clsDevice);
        }

        private void _lstInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The event also fires when the selection becomes empty; that case keeps the current
            // device.
            if (_lstInfo.SelectedItems.Count > 0) SelectDevice((clsDevice)_lstInfo.SelectedItems[0].Tag);
        }

        /// <summary>
        /// The user's choice among the candidates is the driver Apply adds the device with.
        /// </summary>
        private void _cbxDTMs_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skips refills made by SelectDevice, the lack of a current device, and a box without
            // a selection.
            if (!m_bIgnoreSelectedDtmChanges && m_CurrentDevice != null && _cbxDTMs.SelectedIndex >= 0)
            {
                // The box was filled in Candidates order, so the selected index picks the same
                // entry in the list.
                m_CurrentDevice.Chosen = m_CurrentDevice.Candidates[_cbxDTMs.SelectedIndex];
                // ShowDevice updates the text and image and, since this is the current device,
                // refills the box; the ignore flag keeps that refill from coming back here.
                ShowDevice(m_CurrentDevice);
            }
        }

        #endregion

        #region Business object events

        private void m_oBusinessObject_OnManualScanStarted()
        {
            Log(GetString("ManualScanStarted", "Suche von Hand gestartet"));
        }

        private void m_oBusinessObject_OnScanStarted()
        {
            // The error count starts at zero for each scan, rises in OnError and is reported when
            // the scan finishes.
            m_iNumErrors = 0;
            _pbProgress.Value = 0;
            SetScanState(ScanSteps.FdtScan);
            Log(GetString("ScanStarted", "Suche gestartet"));
        }

        private void m_oBusinessObject_OnComDtmsConnectionFinished()
        {
            Log(GetString("ComDtmsConnected", "Kommunikationstreiber verbunden"));
        }

        private void m_oBusinessObject_OnCommDtmAdded(IPACTwareProjectNode node)
        {
            ShowNode(_trTopology.Nodes, node.id, node.Caption, CTREE_DRIVER, node);
            Log(GetString("CommDtmAdded", "Kommunikationstreiber") + " " + node.Caption);
        }

        private void m_oBusinessObject_OnCommDtmUpdated(IPACTwareProjectNode node)
        {
            ShowNode(_trTopology.Nodes, node.id, node.Caption, CTREE_DRIVER, node);
        }

        private void m_oBusinessObject_OnCommDtmDeleted(string id)
        {
            RemoveNode(id);
            Log(GetString("CommDtmDeleted", "Ein Kommunikationstreiber ist nicht mehr im Projekt"));
        }

        private void m_oBusinessObject_OnChannelUpdated(IPACTwareProjectNode channel)
        {
            // Communication drivers are root nodes, so only the top level is searched for the
            // channel's parent; a channel whose parent is not shown is left out.
            TreeNode[] comm = _trTopology.Nodes.Find(channel.Parents.Item(1).id, false);
            if (comm.Length > 0) ShowNode(comm[0].Nodes, channel.id, channel.Caption, CTREE_CHANNEL, channel);
        }

        private void m_oBusinessObject_OnChannelDeleted(string id)
        {
            RemoveNode(id);
        }

        private void m_oBusinessObject_OnFdtScanFinished()
        {
            SetScanState(ScanSteps.OnlineScan);
            Log(GetString("FdtScanFinished", "Projekt gelesen, die Kanäle werden abgefragt"));
        }

        private void m_oBusinessObject_OnProgress(int percent, string text)
        {
            // The bar throws when percent lies outside its Minimum to Maximum range.
            _pbProgress.Value = percent;
            _lblProgressMessage.Text = text;
            Log(GetString("Progress", "Abfrage:") + " " + text);
        }

        private void m_oBusinessObject_OnDeviceUpdated(clsDevice device)
        {
            ShowDevice(device);
            Log(GetString("Device", "Adresse") + " " + device.Address + ": " + DeviceText(device));
        }

        private void m_oBusinessObject_OnDeviceDeleted(clsDevice device)
        {
            RemoveNode(device.Key);
            // The device goes from both the tree and the list, matched by its key.
            _lstInfo.Items.RemoveByKey(device.Key);
            Log(GetString("DeviceDeleted", "Keine Antwort mehr von") + " " + device.Tag);
        }

        private void m_oBusinessObject_OnOnlineScanFinished()
        {
            Log(GetString("OnlineScanFinished", "Kanäle abgefragt"));
        }

        private void m_oBusinessObject_OnScanFinished()
        {
            SetScanState(ScanSteps.NotScaning);
            _pbProgress.Value = 100;
            _lblProgressMessage.Text = "";
            // With 5 devices and 2 errors the default text reads "Suche beendet: 5 Geräte, 2
            // Fehler".
            Log(string.Format(GetString("ScanFinished", "Suche beendet: {0} Geräte, {1} Fehler"), m_oBusinessObject.Devices.Count, m_iNumErrors));
        }

        private void m_oBusinessObject_OnScanCancel()
        {
            SetScanState(ScanSteps.NotScaning);
            _lblProgressMessage.Text = "";
            Log(GetString("ScanCancel", "Suche abgebrochen"));
        }

        private void m_oBusinessObject_OnError(string text)
        {
            m_iNumErrors++;
            Log(GetString("Error", "Fehler:") + " " + text, true);
        }

        private void m_oBusinessObject_OnTimeOutStarted(int seconds)
        {
            SetScanState(ScanSteps.TimeOut);
            // The first count is shown by the same code that shows each later tick.
            m_oBusinessObject_OnTimeOutProgress(seconds);
        }

        private void m_oBusinessObject_OnTimeOutProgress(int seconds)
        {
            _lblProgressMessage.Text = string.Format(GetString("TimeOut", "Übernahme in {0} s"), seconds);
        }

        private void m_oBusinessObject_OnTimeOutHide()
        {
            // The countdown ends without an apply, so the buttons return to their idle state.
            SetScanState(ScanSteps.NotScaning);
            _lblProgressMessage.Text = "";
            Log(GetString("TimeOutHide", "Automatische Übernahme abgebrochen"));
        }

        private void m_oBusinessObject_OnTimeOutFinished()
        {
            _lblProgressMessage.Text = "";
            // Counts as an automatic apply, and the window then closes or minimizes as the
            // Settings say.
            Apply(false);
        }

        private void m_oBusinessObject_OnManualApplyStarted()
        {
            Log(GetString("ManualApplyStarted", "Übernahme von Hand gestartet"));
        }

        private void m_oBusinessObject_OnApplyStarted()
        {
            SetScanState(ScanSteps.Apply);
            Log(GetString("ApplyStarted", "Übernahme gestartet"));
        }

        private void m_oBusinessObject_OnAddProjectStarted(clsDevice device)
        {
            // Expects the device to have a chosen driver, since its Name is read here.
            Log(string.Format(GetString("AddProjectStarted", "{0} wird mit {1} unter {2} eingefügt"), device.Tag, device.Chosen.Name, device.Channel.Caption));
        }

        private void m_oBusinessObject_OnAddProjectFinished(clsDevice device, bool success)
        {
            // Redraws the device so the tree shows the project icon once it has a ProjectNode.
            ShowDevice(device);
            if (success) Log(string.Format(GetString("AddProjectFinished", "{0} eingefügt"), device.Tag));
            else Log(string.Format(GetString("AddProjectFailed", "{0} konnte nicht eingefügt werden"), device.Tag), true);
        }

        private void m_oBusinessObject_OnDtmsConnectionFinished()
        {
            Log(GetString("DtmsConnected", "Übernommene Geräte verbunden"));
        }

        private void m_oBusinessObject_OnDtmsUploadFinished()
        {
            Log(GetString("DtmsUploaded", "Parameter der übernommenen Geräte geladen"));
        }

        private void m_oBusinessObject_OnProjectSaved(string name)
        {
            Log(GetString("ProjectSaved", "Projekt gespeichert:") + " " + name);
        }

        private void m_oBusinessObject_OnLoadConfiguration()
        {
            // The loaded XML can change the Settings and the project name, so the boxes are read
            // again.
            ShowSettings();
            Log(GetString("LoadConfiguration", "Einstellungen aus XML übernommen"));
        }

        private void m_oBusinessObject_OnLanguageChanged()
        {
            // Re-reads all texts and the caption in the new language.
            SetLanguage();
        }

        private void m_oBusinessObject_OnAddinFinalizing()
        {
            // The add-in is going away, so its view closes through the host window.
            m_PWWindow.Unload();
        }

        #endregion
    }
}
