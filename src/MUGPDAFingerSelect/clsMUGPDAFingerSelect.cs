/*
 * Holds the settings for a finger selection dialog and runs it through frmFingerSelect. A caller
 * sets the current finger and any limits through the properties, then calls Display, which copies
 * them into a new form. The chosen finger is read back only when the form reports success.
 */
using System.IO;
using System.Reflection;


namespace MUGPDAFingerSelect
{
    public class clsMUGPDAFingerSelect
    {
        private string m_sPath;
        private string m_sFinger;
        private bool m_bLimitFingers;
        /// <summary>
        /// Stays null until a caller assigns it and is handed to the form unchanged, even when
        /// LimitFingers is false.
        /// </summary>
        private string[] m_sLimitedFingers;
        /// <summary>
        /// Kept apart from the array, and this class never checks it against LimitedFingers.Length.
        /// </summary>
        private int m_iNumLimitedFingers;

        public clsMUGPDAFingerSelect()
        {
            m_sPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase) + "\\";
            m_sFinger = "";
            m_bLimitFingers = false;
            m_iNumLimitedFingers = 0;
        }

        public string Finger
        {
            get
            {
                return m_sFinger;
            }
            set
            {
                m_sFinger = value;
            }
        }

        public bool LimitFingers
        {
            get
            {
                return m_bLimitFingers;
            }
            set
            {
                m_bLimitFingers = value;
            }
        }

        public string[] LimitedFingers
        {
            get
            {
                return m_sLimitedFingers;
            }
            set
            {
                m_sLimitedFingers = value;
            }
        }

        public int NumLimitedFingers
        {
            get
            {
                return m_iNumLimitedFingers;
            }
            set
            {
                m_iNumLimitedFingers = value;
            }
        }

        public bool Display()
        {
            bool bOK = false;

            // A new form is made on each call, so nothing carries over from an earlier display
            // except what is copied in below.
            frmFingerSelect frmFingers = new frmFingerSelect();

            frmFingers.Finger = m_sFinger;
            frmFingers.LimitFingers = m_bLimitFingers;
            frmFingers.LimitedFingers = m_sLimitedFingers;
            frmFingers.NumLimitedFingers = m_iNumLimitedFingers;

            bOK = frmFingers.Display();
            // When the form returns false, m_sFinger keeps its earlier value, and the same false
            // goes back to the caller.
            if(bOK == true)
                m_sFinger = frmFingers.Finger;

            return bOK;
        }


    }
}
