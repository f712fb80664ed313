namespace PWHARTScan
{
    /// <summary>
    /// Add-in of the HART scan, built like the device catalogue's: its View-menu entry opens
    /// ctrlMainHartScan, the About entry ctrlAbout. It holds the scan (clsBO), which keeps its
    /// settings and results while the view is closed, and tells it when the add-in unloads.
    /// </summary>
    public class clsAddin : clsPWBase, IPACTwareAddinKernel, IPACTwareControlInformation
    {
        private string m_MenuViewHartScanStr;
        private string m_NameStr;

        internal clsLanguage MainLanguage { get; private set; }
        internal clsBO BusinessObject { get; private set; }

        /// <summary>
        /// The class name is the section of the language lookups.
        /// </summary>
        private void SetLanguage()
        {
            string strSection = nameof(clsAddin), strKey = "MenuViewHartScan", strDefault = "&HART-Scan";
            m_MenuViewHartScanStr = MainLanguage.GetString(strSection, ref strKey, ref strDefault);
            strKey = strSection;
            strDefault = "HART-Scan";
            m_NameStr = MainLanguage.GetString(strSection, ref strKey, ref strDefault);
        }

        public override string IPACTwareInfomation_Name => m_NameStr;

        /// <summary>
        /// The view is ctrlMainHartScan, the about box ctrlAbout; anything else gives "".
        /// </summary>
        public string GetUserInterfaceProgId(PACTwareEnumUserinterfaceType typ, string typinfo)
        {
            switch (typ)
            {
                case PACTwareEnumUserinterfaceType.PUITView:
                    return nameof(ctrlMainHartScan);
                case PACTwareEnumUserinterfaceType.PUITAbout:
                    return "ctrlAbout";
            }
            return "";
        }

        public IPACTwareMenu GetMenu(PACTwareEnumMenuTyp typ, IPACTwareProjectNode node)
        {
            clsMenu pomenu = null;
            if (typ == PACTwareEnumMenuTyp.PMTViewMenu)
            {
                pomenu = new clsMenu();
                pomenu.Add(new clsMenuItem(m_MenuViewHartScanStr, false, true, null, null, PACTwareEnumUserinterfaceType.PUITView, ""));
            }
            return pomenu;
        }

        public bool Initialise(IPACTwareUIKernel kernel)
        {
            bool blnRet = false;
            try
            {
                TraceIn();
                MainLanguage = new clsLanguage(new clsPACTware(), "PWHARTLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031);
                Language = kernel.Language;
                BusinessObject = new clsBO(kernel.PACTwareKernel(), this);
                blnRet = true;
                TraceOut();
            }
            catch (Exception ex)
            {
                ShowExeption(ex);
            }
            return blnRet;
        }

        public bool Unload()
        {
            BusinessObject.AddinFinalizing();
            return true;
        }

        public int Language
        {
            get => MainLanguage.SelectedLCID;
            set
            {
                MainLanguage.SetLanguageLcid(value, false);
                SetLanguage();
                BusinessObject?.LanguageChanged();
            }
        }

        /// <summary>
        /// The add-in has no commands of its own.
        /// </summary>
        public string StartApplication(PACTwareEnumUserinterfaceType typ, string typinfo) => "";

        public bool TerminateApplication(string refid) => false;

        public PACTwareEnumAddinTyp Typ => PACTwareEnumAddinTyp.TYP_NORMAL;

        public void OnInitialisedFinished()
        {
        }

        public void OnShowDeviceMenu(string seqid, IPACTwareMenuItem item)
        {
        }

        public void OnShowModalWindow(string seqid, IPACTwareWindow wnd)
        {
        }

        public void OnShowProgressWindow(string seqid, IPACTwareWindow wnd)
        {
        }

        public void OnShowWindow(string seqid, IPACTwareWindow wnd)
        {
        }
    }
}
