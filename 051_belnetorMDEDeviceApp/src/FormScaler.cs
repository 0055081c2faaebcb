/*
 * Resizes and rescales WinForms forms through one shared instance that holds the scale factor
 * currently applied. The relative ScaleForm overload scales a form by the step from the stored
 * factor to a new one, then stores the new factor. The other overload applies the stored factor as
 * an absolute multiple to a form built at its design size. Both scale fonts through a recursive
 * walk, and ResizeForm with a depth argument widens containers so their children fit.
 */
using System.Windows.Forms;
using System.Drawing;

namespace belnetor.MDE.Device.App
{
    internal class FormScaler
    {

        /// <summary>
        /// The instance is created on first access and reused afterwards, so every form reads and
        /// updates the same scale factor.
        /// </summary>
        public static FormScaler Instance
        {
            get
            {
                if (_instance == null) { _instance = new FormScaler(); }
                return _instance;
            }
        }

        /// <summary>
        /// Holds the factor of the last relative scaling; setting it directly changes the baseline
        /// that later ScaleForm calls divide by or multiply with.
        /// </summary>
        public SizeF Scale
        {
            get { return _scaleFactor; }
            set { _scaleFactor = value; }
        }

        public const int RightPadding = 10;
        private static FormScaler _instance;
        /// <summary>
        /// Starts at 1 by 1, meaning forms are at their designed size until a relative ScaleForm
        /// call stores another factor.
        /// </summary>
        private SizeF _scaleFactor = new SizeF(1f, 1f);

        #region Konstruktoren

        private FormScaler()
        {
        }

        #endregion

        #region Private Member Funktionen

        private void ScaleFonts(Control.ControlCollection controls, Font parentFont, float scaleFactor)
        {
            if (controls != null)
            {
                foreach (Control subControl in controls)
                {
                    // A child font is multiplied only when its size differs from the parent font's
                    // size; a child whose size equals the parent's is left as it is.
                    if (parentFont.Size != subControl.Font.Size)
                    {
                        subControl.Font = new Font(subControl.Font.Name, subControl.Font.Size * scaleFactor, subControl.Font.Style);
                    }

                    // Recursion goes only into Panel, TabControl and TabPage containers; children
                    // of other controls keep their fonts.
                    if (subControl is Panel || subControl is TabControl || subControl is TabPage)
                    {
                        this.ScaleFonts(subControl.Controls, subControl.Font, scaleFactor);
                    }
                }
            }
        }

        /// <summary>
        /// Walks children up to maxDeepLevel levels below control and widens control whenever a
        /// child's right edge passes its client width, adding tailing as extra margin.
        /// </summary>
        private void Resize(Control control, int tailing, int maxDeepLevel)
        {
            if (control.Controls != null)
            {
                Rectangle cRect = control.ClientRectangle;

                foreach (Control subControl in control.Controls)
                {
                    // Children are resized before being measured, so a parent sees each child's
                    // already widened size.
                    if(maxDeepLevel > 0)
                    {
                        this.Resize(subControl, tailing, maxDeepLevel - 1);
                    }
                    // Client width 200, child at X 150 with width 80: diff 30, control grows by 30
                    // plus tailing, and the local width becomes 230 for comparing later children.
                    if(subControl.Location.X + subControl.Size.Width > cRect.Width)
                    {
                        int diff = subControl.Location.X + subControl.Size.Width - cRect.Width;
                        control.Width = control.Width + diff + tailing;
                        cRect.Width = subControl.Location.X + subControl.Size.Width;
                    }
                }
            }
        }

        #endregion

        #region öffentliche Member Funktionen

        public void ResizeForm(Form form, int xPadding, int maxDeepLevel)
        {
            this.Resize(form, xPadding, maxDeepLevel);
        }

        public void ResizeForm(Form form, int xPadding)
        {
            // wird nicht verwendet, da es auf  CE Blödsinn macht
            // Device
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                return;
            }
        }


        public void ScaleForm(Form form, SizeF newFactor)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Uses the ratio of the new factor to the stored one, so going from 1.5 to 2.0
                // scales by about 1.33 instead of 2.0; all of this runs only on Win32NT.
                form.Scale(new SizeF(((float)newFactor.Width) / ((float)_scaleFactor.Width), ((float)newFactor.Height) / ((float)_scaleFactor.Height)));
                // The font uses only the height ratio, so non-uniform factors change font size by
                // the vertical ratio alone.
                form.Font = new Font(form.Font.Name, form.Font.Size * (((float)newFactor.Height) / ((float)_scaleFactor.Height)), form.Font.Style);


                // set Fonts
                this.ScaleFonts(form.Controls, form.Font, ((float)newFactor.Height) / ((float)_scaleFactor.Height));

                _scaleFactor = newFactor;
            }
        }

        public void ScaleForm(Form form)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // The stored factor is applied as an absolute multiple, which matches a new form
                // that is still at its design size.
                form.Scale(new SizeF(((float)_scaleFactor.Width), ((float)_scaleFactor.Height)));
                form.Font = new Font(form.Font.Name, form.Font.Size * ((float)_scaleFactor.Height), form.Font.Style);


                // set Fonts
                this.ScaleFonts(form.Controls, form.Font, ((float)_scaleFactor.Height));
            }
        }

        #endregion

    }
}
