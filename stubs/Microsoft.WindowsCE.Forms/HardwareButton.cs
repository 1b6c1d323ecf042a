// Stand-in for Microsoft.WindowsCE.Forms' HardwareButton: binds a device key to a control; there are no device keys here.
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
    public class HardwareButton
    {
        public Control AssociatedControl { get; set; }
        public HardwareKeys HardwareKey { get; set; }
    }
}
