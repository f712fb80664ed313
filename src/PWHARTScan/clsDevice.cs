namespace PWHARTScan
{
    /// <summary>
    /// A device found on a channel: its answer to the scan, in the order of the view's LST_INFO_*
    /// columns (tag, address, device type, manufacturer id, hardware, software and command revision,
    /// device revision level), the project node it already is, and the catalogue entries that fit it.
    /// </summary>
    public class clsDevice
    {
        public readonly IPACTwareProjectNode Channel;
        public readonly string[] Info;

        /// <summary>
        /// The device's node under its channel; null while the project does not hold it.
        /// </summary>
        public IPACTwareProjectNode ProjectNode;

        /// <summary>
        /// Null until matched. They share the device's vendor and device type when BestMatch,
        /// else only its vendor; none when no driver was found.
        /// </summary>
        public List<IPACTwareCatalogueNode> Candidates;
        public bool BestMatch;

        /// <summary>
        /// The entry Apply adds the device with: a best match at once, another candidate when the
        /// user chooses it.
        /// </summary>
        public IPACTwareCatalogueNode Chosen;

        public clsDevice(IPACTwareProjectNode channel, object[] row)
        {
            Channel = channel;
            Info = Array.ConvertAll(row, value => Convert.ToString(value));
        }

        public string Tag => Info[0];
        public string Address => Info[1];
        public string DeviceType => Info[2];
        public string ManufacturerId => Info[3];

        /// <summary>
        /// Names the device among all found: its channel and its address there.
        /// </summary>
        public string Key => Channel.id + ":" + Address;
    }
}
