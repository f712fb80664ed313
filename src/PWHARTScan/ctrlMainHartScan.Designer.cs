using System.Drawing;
using System.Windows.Forms;

namespace PWHARTScan
{
    public partial class ctrlMainHartScan
    {
        /// <summary>
        /// The controls the view shows or its handlers use, in a plain layout: header, the tabs,
        /// the waiting panel, the footer with its buttons and the progress. The images are blank
        /// placeholders; the German texts are the defaults the language helper starts from.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            _ctrlScanAsync = new AsynchronizerLibrary.ctrlAsynchronizer { SynchronizingObject = this };
            components.Add(_ctrlScanAsync);
            _imgTree = new ImageList(components);
            _imgList = new ImageList(components);
            for (int i = 0; i <= CMATCH_BEST_DEVREVLEV; i++)
            {
                if (i <= CTREE_DTM) _imgTree.Images.Add(new Bitmap(16, 16));
                _imgList.Images.Add(new Bitmap(16, 16));
            }
            _dlgOpenXml = new OpenFileDialog { Filter = "XML-Dateien (*.xml)|*.xml|Alle Dateien (*.*)|*.*" };
            _dlgSaveFile = new SaveFileDialog { Filter = "Projektdateien (*.PW3)|*.PW3", DefaultExt = "PW3" };

            // Header
            _picIcon = new PictureBox { Name = "_picIcon", Location = new Point(CHEADER_PIC_MARGIN, CHEADER_PIC_MARGIN), Size = new Size(32, 32) };
            _lblTitle = new Label { Name = "_lblTitle", Location = new Point(48, 8), AutoSize = true, Font = new Font(Font.FontFamily, 12, FontStyle.Bold), Text = "HART-Scan" };
            _lblHeader = new Label { Name = "_lblHeader", Location = new Point(48, 36), Size = new Size(700, 36), Text = "Sucht an den Kanälen der Kommunikationstreiber im Projekt die Feldgeräte, ordnet ihnen Gerätetreiber aus dem Gerätekatalog zu und übernimmt sie in das Projekt." };
            _pnlHeader = new Panel { Name = "_pnlHeader", Dock = DockStyle.Top, Height = CHEADER_HEIGHT, BackColor = Color.White };
            _pnlHeader.Controls.AddRange(new Control[] { _picIcon, _lblTitle, _lblHeader });

            // Topology: the tree, below it the found devices beside the chosen driver
            _trTopology = new TreeView { Name = "_trTopology", Dock = DockStyle.Fill, ImageList = _imgTree, HideSelection = false };
            _trTopology.AfterSelect += _trTopology_AfterSelect;
            _lstInfo = new ListView { Name = "_lstInfo", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, MultiSelect = false, SmallImageList = _imgList };
            _chScanInfo = new ColumnHeader { Text = "Tag", Width = 100 };
            _ColumnHeader3 = new ColumnHeader { Text = "Adresse", Width = 60 };
            _ColumnHeader5 = new ColumnHeader { Text = "Gerätetyp", Width = 100 };
            _ColumnHeader6 = new ColumnHeader { Text = "Hersteller", Width = 100 };
            _ColumnHeader7 = new ColumnHeader { Text = "Hardware-Rev.", Width = 90 };
            _ColumnHeader8 = new ColumnHeader { Text = "Software-Rev.", Width = 90 };
            _chComments = new ColumnHeader { Text = "Kommando-Rev.", Width = 90 };
            _chOnlineScanData = new ColumnHeader { Text = "Geräte-Rev.", Width = 80 };
            _lstInfo.Columns.AddRange(new[] { _chScanInfo, _ColumnHeader3, _ColumnHeader5, _ColumnHeader6, _ColumnHeader7, _ColumnHeader8, _chComments, _chOnlineScanData });
            _lstInfo.SelectedIndexChanged += _lstInfo_SelectedIndexChanged;
            _cbxDTMs = new ComboBox { Name = "_cbxDTMs", Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
            _cbxDTMs.SelectedIndexChanged += _cbxDTMs_SelectedIndexChanged;
            _lstDTMInfo = new ListView { Name = "_lstDTMInfo", Dock = DockStyle.Fill, View = View.Details, HeaderStyle = ColumnHeaderStyle.Nonclickable };
            _Properties = new ColumnHeader { Text = "Treiber", Width = 85 };
            _chDTMInfo = new ColumnHeader { Text = "", Width = 105 };
            _lstDTMInfo.Columns.AddRange(new[] { _Properties, _chDTMInfo });
            foreach (string strProperty in new[] { "Hersteller", "Gerätetyp", "Untertyp", "Name", "Anbieter", "Beschreibung", "Version", "Geräte-Rev." })
            {
                _lstDTMInfo.Items.Add(strProperty).SubItems.Add("");
            }
            _pnlDTMInfo = new Panel { Name = "_pnlDTMInfo", Dock = DockStyle.Right, Width = CDTMINFO_WIDTH };
            _pnlDTMInfo.Controls.AddRange(new Control[] { _lstDTMInfo, _cbxDTMs });
            _pnlInfo = new Panel { Name = "_pnlInfo", Dock = DockStyle.Bottom, Height = CMAIN_PNL_INFO_HEIGHT };
            _pnlInfo.Controls.AddRange(new Control[] { _lstInfo, _pnlDTMInfo });
            _Splitter1 = new Splitter { Name = "_Splitter1", Dock = DockStyle.Bottom, Height = CMAIN_VERT_SEPARATOR };
            _pnlTopology = new Panel { Name = "_pnlTopology", Dock = DockStyle.Fill };
            _pnlTopology.Controls.AddRange(new Control[] { _trTopology, _Splitter1, _pnlInfo });
            _tabTopology = new TabPage { Name = "_tabTopology", Text = "Topologie" };
            _tabTopology.Controls.Add(_pnlTopology);

            // Settings
            _chkAutoScan = new CheckBox { Name = "_chkAutoScan", Text = "Suche beim Öffnen starten" };
            _chkConnectBefore = new CheckBox { Name = "_chkConnectBefore", Text = "Kommunikationstreiber vor der Suche verbinden" };
            _chkAddFound = new CheckBox { Name = "_chkAddFound", Text = "Gefundene Geräte nach der Suche übernehmen" };
            _chkConnectAfter = new CheckBox { Name = "_chkConnectAfter", Text = "Übernommene Geräte verbinden" };
            _chkUpload = new CheckBox { Name = "_chkUpload", Text = "Parameter der übernommenen Geräte laden" };
            _chkMinimize = new CheckBox { Name = "_chkMinimize", Text = "Fenster nach der Übernahme minimieren" };
            _chkCloseWindow = new CheckBox { Name = "_chkCloseWindow", Text = "Fenster nach der Übernahme schließen" };
            _chkSaveAs = new CheckBox { Name = "_chkSaveAs", Text = "Projekt nach der Übernahme speichern unter:", Location = new Point(8, 20), Width = CSETTINGS_GRP_WIDTH - 16 };
            _txtProjectName = new TextBox { Name = "_txtProjectName", Location = new Point(8, 48), Width = CSETTINGS_GRP_WIDTH - 56 };
            _txtProjectName.TextChanged += _txtProjectName_TextChanged;
            _btnSavePath = new Button { Name = "_btnSavePath", Text = "...", Location = new Point(CSETTINGS_GRP_WIDTH - 44, 46), Size = new Size(36, 25) };
            _btnSavePath.Click += _btnSavePath_Click;
            _pnlSettings = new Panel { Name = "_pnlSettings", Dock = DockStyle.Fill, AutoScroll = true };
            int y = CFOOTER_BTN_TOP;
            foreach (CheckBox chk in new[] { _chkAutoScan, _chkConnectBefore, _chkAddFound, _chkConnectAfter, _chkUpload, _chkMinimize, _chkCloseWindow })
            {
                chk.SetBounds(CLEFT_MARGIN + 4, y, CSETTINGS_GRP_WIDTH, 24);
                y += 26;
            }
            foreach (CheckBox chk in SettingBoxes)
            {
                chk.CheckedChanged += Setting_CheckedChanged;
            }
            _grpProject = new GroupBox { Name = "_grpProject", Text = "Projekt", Location = new Point(CLEFT_MARGIN + 4, y + 8), Size = new Size(CSETTINGS_GRP_WIDTH, 84) };
            _grpProject.Controls.AddRange(new Control[] { _chkSaveAs, _txtProjectName, _btnSavePath });
            _pnlSettings.Controls.AddRange(new Control[] { _chkAutoScan, _chkConnectBefore, _chkAddFound, _chkConnectAfter, _chkUpload, _chkMinimize, _chkCloseWindow, _grpProject });
            _tabSettings = new TabPage { Name = "_tabSettings", Text = "Einstellungen" };
            _tabSettings.Controls.Add(_pnlSettings);

            // Advanced: the settings as XML
            _rtfXml = new RichTextBox { Name = "_rtfXml", Dock = DockStyle.Fill };
            _btnLoadXml = new Button { Name = "_btnLoadXml", Text = "XML &laden...", Location = new Point(CLEFT_MARGIN, 6), Size = new Size(100, 25) };
            _btnLoadXml.Click += _btnLoadXml_Click;
            _btnClearXml = new Button { Name = "_btnClearXml", Text = "L&eeren", Location = new Point(CLEFT_MARGIN + 110, 6), Size = new Size(100, 25) };
            _btnClearXml.Click += _btnClearXml_Click;
            _pnlAdvancedSettings = new Panel { Name = "_pnlAdvancedSettings", Dock = DockStyle.Bottom, Height = CFOOTER_HEIGHT };
            _pnlAdvancedSettings.Controls.AddRange(new Control[] { _btnLoadXml, _btnClearXml });
            _grpAdvanced = new GroupBox { Name = "_grpAdvanced", Text = "Einstellungen als XML", Dock = DockStyle.Fill };
            _grpAdvanced.Controls.Add(_rtfXml);
            _tabAdvanced = new TabPage { Name = "_tabAdvanced", Text = "Erweitert" };
            _tabAdvanced.Controls.AddRange(new Control[] { _grpAdvanced, _pnlAdvancedSettings });

            // Log
            _rtfLog = new RichTextBox { Name = "_rtfLog", Dock = DockStyle.Fill, ReadOnly = true };
            _btnClearLog = new Button { Name = "_btnClearLog", Text = "Protokoll &löschen", Location = new Point(CLEFT_MARGIN, 6), Size = new Size(130, 25) };
            _btnClearLog.Click += _btnClearLog_Click;
            _pnlLog = new Panel { Name = "_pnlLog", Dock = DockStyle.Bottom, Height = CFOOTER_HEIGHT };
            _pnlLog.Controls.Add(_btnClearLog);
            _tabLog = new TabPage { Name = "_tabLog", Text = "Protokoll" };
            _tabLog.Controls.AddRange(new Control[] { _rtfLog, _pnlLog });

            // About
            _txtAboutText = new TextBox { Name = "_txtAboutText", Dock = DockStyle.Fill, Multiline = true, ReadOnly = true };
            _tabAbout = new TabPage { Name = "_tabAbout", Text = "Info" };
            _tabAbout.Controls.Add(_txtAboutText);

            _tbMain = new TabControl { Name = "_tbMain", Dock = DockStyle.Fill };
            _tbMain.TabPages.AddRange(new[] { _tabTopology, _tabSettings, _tabAdvanced, _tabLog, _tabAbout });

            // Waiting panel, shown while the channels are asked
            _lblWaitingText = new Label { Name = "_lblWaitingText", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, Text = "Bitte warten: die Kanäle werden abgefragt ..." };
            _pnlWaiting = new Panel { Name = "_pnlWaiting", Dock = DockStyle.Top, Height = 24, Visible = false, BackColor = SystemColors.Info };
            _pnlWaiting.Controls.Add(_lblWaitingText);

            // Footer
            _btnStart = new Button { Name = "_btnStart", Text = "&Start" };
            _btnStart.Click += _btnStart_Click;
            _btnStop = new Button { Name = "_btnStop", Text = "S&topp", Enabled = false };
            _btnStop.Click += _btnStop_Click;
            _btnApply = new Button { Name = "_btnApply", Text = "Ü&bernehmen" };
            _btnApply.Click += _btnApply_Click;
            _btnMatch = new Button { Name = "_btnMatch", Text = "&Zuordnen" };
            _btnMatch.Click += _btnMatch_Click;
            _btnCancel = new Button { Name = "_btnCancel", Text = "Abbrechen" };
            _btnCancel.Click += _btnCancel_Click;
            _btnHelp = new Button { Name = "_btnHelp", Text = "&Hilfe" };
            _btnHelp.Click += _btnHelp_Click;
            _btnMinMax = new Button { Name = "_btnMinMax", Text = "&Minimieren" };
            _btnMinMax.Click += _btnMinMax_Click;
            _pnlFooter = new Panel { Name = "_pnlFooter", Dock = DockStyle.Bottom, Height = CFOOTER_HEIGHT };
            int x = CLEFT_MARGIN;
            foreach (Button btn in new[] { _btnStart, _btnStop, _btnApply, _btnMatch, _btnCancel, _btnHelp, _btnMinMax })
            {
                btn.SetBounds(x, CFOOTER_BTN_TOP, 85, 25);
                x += 85 + CFOOTER_BTN_SEPARATOR;
                _pnlFooter.Controls.Add(btn);
            }
            _pbProgress = new ProgressBar { Name = "_pbProgress", Location = new Point(x, CFOOTER_BTN_TOP + 2), Size = new Size(120, 20) };
            _lblProgressMessage = new Label { Name = "_lblProgressMessage", Location = new Point(x + 130, CFOOTER_BTN_TOP + 4), AutoSize = true, Tag = "NOLANG" };
            _pnlFooter.Controls.AddRange(new Control[] { _pbProgress, _lblProgressMessage });

            Name = "ctrlMainHartScan";
            Size = new Size(800, CHEADER_HEIGHT + CMAIN_HEIGHT + CFOOTER_HEIGHT);
            Controls.AddRange(new Control[] { _tbMain, _pnlWaiting, _pnlHeader, _pnlFooter });
        }
    }
}
