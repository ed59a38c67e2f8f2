/*
 * Shows a modal list of finger codes and reports the one picked. Display fills the list from the
 * paired code and name tables, preselects Finger, then blocks in ShowDialog. The OK and Cancel
 * handlers set the result flag and close the form. m_oCodes maps each list position back to its
 * code.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace MUGPDAFingerSelect
{
    /// <summary>
    /// Lists the ten finger codes (or only the limited ones) with the current Finger preselected;
    /// OK returns the finger chosen, Cancel keeps Finger as it was.
    /// </summary>
    public class frmFingerSelect : Form
    {
        /// <summary>
        /// FingerCodes and FingerNames are paired by index, so both must keep the same order and
        /// length.
        /// </summary>
        private static readonly string[] FingerCodes = { "RT", "RI", "RM", "RR", "RL", "LT", "LI", "LM", "LR", "LL" };
        private static readonly string[] FingerNames = { "Right Thumb", "Right Index", "Right Middle", "Right Ring", "Right Little",
                                                         "Left Thumb", "Left Index", "Left Middle", "Left Ring", "Left Little" };

        public string Finger = "";
        public bool LimitFingers = false;
        public string[] LimitedFingers = null;
        public int NumLimitedFingers = 0;

        internal ListBox lstFingers = new ListBox();
        internal Button btnOK = new Button();
        internal Button btnCancel = new Button();
        /// <summary>
        /// Holds only the codes actually listed, in list order, so its index equals
        /// lstFingers.SelectedIndex even when limiting skips codes.
        /// </summary>
        private List<string> m_oCodes = new List<string>();
        private bool m_bOK = false;

        public frmFingerSelect()
        {
            Text = "Select Finger";
            ClientSize = new System.Drawing.Size(240, 268);
            ControlBox = false;
            lstFingers.SetBounds(8, 8, 224, 212);
            btnOK.SetBounds(8, 236, 72, 24);
            btnOK.Text = "OK";
            btnCancel.SetBounds(160, 236, 72, 24);
            btnCancel.Text = "Cancel";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            Controls.Add(lstFingers);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
        }

        /// <summary>
        /// Shows the chooser modally; true when OK was pressed with a finger selected.
        /// </summary>
        public bool Display()
        {
            for (int i = 0; i < FingerCodes.Length; i++)
            {
                // Each limited entry is trimmed and upper-cased before comparing, so " ri" matches
                // "RI". Only the first NumLimitedFingers entries are searched, and a count above
                // the array length makes FindIndex throw ArgumentOutOfRangeException.
                if (LimitFingers && Array.FindIndex(LimitedFingers, 0, NumLimitedFingers, s => s.Trim().ToUpper() == FingerCodes[i]) < 0)
                    continue;
                m_oCodes.Add(FingerCodes[i]);
                lstFingers.Items.Add(FingerCodes[i] + " - " + FingerNames[i]);
            }
            // IndexOf gives -1 when Finger is not listed, for example "RI" excluded by limiting.
            // That leaves no row selected, so OK then asks for a choice.
            lstFingers.SelectedIndex = m_oCodes.IndexOf(Finger);

            ShowDialog();
            return m_bOK;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (lstFingers.SelectedIndex < 0)
            {
                MessageBox.Show("Select the finger being printed.", Text);
                return;
            }
            Finger = m_oCodes[lstFingers.SelectedIndex];
            m_bOK = true;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            m_bOK = false;
            Close();
        }
    }
}
