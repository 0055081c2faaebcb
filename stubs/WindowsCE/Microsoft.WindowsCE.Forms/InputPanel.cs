// Stand-in for Microsoft.WindowsCE.Forms.InputPanel of the .NET Compact Framework: the soft
// keyboard of a Windows CE device. A desktop has a real keyboard, so the panel is never shown.
using System;
using System.ComponentModel;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel : Component
    {
        private bool _enabled;

        public InputPanel()
        {
        }

        public InputPanel(IContainer container)
        {
            if (container != null) container.Add(this);
        }

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                if (_enabled == value) return;
                _enabled = value;
                if (EnabledChanged != null) EnabledChanged(this, EventArgs.Empty);
            }
        }

        public event EventHandler EnabledChanged;
    }
}
