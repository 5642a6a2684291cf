using System.Windows.Forms.Integration;

namespace ToolAdministrator
{
    /// <summary>
    /// Hosts the WPF round button of one tool slot; ID is the slot number (1 to 15).
    /// </summary>
    public class wpf_ElementHost : ElementHost
    {
        public int ID { get; set; }
    }
}
