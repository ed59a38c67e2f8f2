// Stand-in for Microsoft.WindowsCE.Forms.InputPanel of the .NET Compact Framework: the soft input
// panel (on-screen keyboard) of a Windows CE handheld. As on the device there is one panel for the
// whole system, so Enabled is shared by every InputPanel object. The panel lies across the bottom
// of the primary screen and takes a quarter of its height (80 of 320 pixels on a CE QVGA screen).
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel : Component
    {
        private static bool s_bEnabled;

        /// <summary>True while the input panel is shown.</summary>
        public bool Enabled
        {
            get { return s_bEnabled; }
            set { s_bEnabled = value; }
        }

        /// <summary>Where the input panel lies on the screen (shown or not).</summary>
        public Rectangle Bounds
        {
            get
            {
                Rectangle oScreen = Screen.PrimaryScreen.Bounds;
                int iHeight = oScreen.Height / 4;
                return new Rectangle(oScreen.Left, oScreen.Bottom - iHeight, oScreen.Width, iHeight);
            }
        }
    }
}
