// Stand-in for Microsoft.WindowsCE.Forms' InputPanel (the soft input panel): there is no panel here, it keeps its state.
using System;
using System.Drawing;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel
    {
        private bool enabled;

        public event EventHandler EnabledChanged;

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                if (enabled == value) return;
                enabled = value;
                EnabledChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>Where the panel would sit when shown: the bottom 80 pixels of a 240 x 320 screen.</summary>
        public Rectangle Bounds
        {
            get { return new Rectangle(0, 240, 240, 80); }
        }
    }
}
