using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using MUGPDAIFImportUI;
using Symbol.BSCR;
using Symbol.BSCR.Internal;

namespace GarleTix
{
	/// <summary>
	/// The Symbol fingerprint capture dialog that clsGarleTix shows: powers the sensor sled
	/// (clsSymbolPower), opens the BSCR sensor (FingerPrintManager), lets the user pick the finger
	/// (clsMUGPDAFingerSelect), grabs the print, checks it against the FPConfig.cfg quality settings
	/// and saves it as BMP, converted and optionally compressed; then returns the bytes or enrolls them.
	/// </summary>
	public class frmFingerImport : Form
	{
		public string							m_sCommURL="";
		public string							m_sSQLServer="";
		public string							m_sDSN="";
		public string							m_sDBUserName="";
		public string							m_sDBPassword="";
		public string							m_sUserName="";
		public string							m_sPassword="";
		public string							m_sSite="";
		public string							m_sSI_ID="";
		public string							m_sTop_D_ID="";
		public string							m_sParent_D_ID="";
		public string							m_sD_ID="";
		public string							m_sTop_R_ID="";
		public string							m_sParent_R_ID="";
		public string							m_sR_ID="";
		public string							m_sF_ID="";
		public string							m_sFI_ID="";
		public bool								m_bReturnImageByteArrayToCaller=false;
		public byte[]							m_oImageByteArray;
		public clsIFImportUI.MUGPDAImageType	m_eImageType=clsIFImportUI.MUGPDAImageType.GIF;
		public bool								m_bCompress=true;
		public bool								m_bLocal=false;
		public bool								m_bKeepAlive=false;
		public string							m_sFinger="";
		public bool								m_bLimitFingers=false;
		public string[]							m_sLimitedFingers=null;
		public int								m_iNumLimitedFingers=0;

		private string m_sPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
		private string m_sFileName;
		private const string m_sFPConfigFileName = "FPConfig.cfg";

		private clsSymbolPower m_oSymbolPower = new clsSymbolPower();
		private FingerPrintManager m_oFPManager = new FingerPrintManager();
		private MUGPDADisplayStatus.clsMUGPDADisplayStatus m_oStatus = new MUGPDADisplayStatus.clsMUGPDADisplayStatus();
		private Bitmap m_oCurrentBitmap;
		private string m_sSelectedFinger = "";
		private bool m_bPowered;
		private bool m_bImageCaptured;
		private bool m_bOK;
		private bool m_bPrintsSaved;
		private string m_sLastError = "";

		private Timer Timer1 = new Timer();
		private Button btnAction = new Button();
		private Button btnCancel = new Button();
		private Button btnOK = new Button();
		private Button btnFinger = new Button();
		private Label lblFinger = new Label();
		private PictureBox picFinger = new PictureBox();

		public frmFingerImport()
		{
			m_sFileName = Path.Combine(m_sPath, "GarleTixFinger");
			Text = "Symbol Finger Import";
			ClientSize = new Size(240, 268);
			ControlBox = false;
			btnAction.SetBounds(8, 8, 64, 24);
			btnAction.Text = "Capture";
			btnCancel.SetBounds(8, 40, 64, 24);
			btnCancel.Text = "Cancel";
			btnOK.SetBounds(8, 72, 64, 24);
			btnOK.Text = "OK";
			btnFinger.SetBounds(8, 236, 64, 24);
			btnFinger.Text = "Finger";
			lblFinger.SetBounds(80, 240, 152, 20);
			picFinger.SetBounds(80, 8, 152, 224);
			picFinger.SizeMode = PictureBoxSizeMode.Zoom;
			picFinger.BorderStyle = BorderStyle.FixedSingle;
			Controls.AddRange(new Control[] { btnAction, btnCancel, btnOK, btnFinger, lblFinger, picFinger });
			Timer1.Tick += new EventHandler(Timer1_Tick);
			btnAction.Click += new EventHandler(btnAction_Click);
			btnCancel.Click += new EventHandler(btnCancel_Click);
			btnOK.Click += new EventHandler(btnOK_Click);
			btnFinger.Click += new EventHandler(btnFinger_Click);
		}

		/// <summary>
		/// Shows the dialog modally. In return mode true only after the bytes were produced; in
		/// enroll mode true if at least one print was enrolled.
		/// </summary>
		public bool Display()
		{
			// Initialisation runs on the first timer tick, once the dialog is on screen.
			Timer1.Interval = 10;
			Timer1.Enabled = true;
			ShowDialog();
			return m_bOK;
		}

		private void Timer1_Tick(object sender, EventArgs e)
		{
			Timer1.Enabled = false;

			// After a failed start only Cancel is enabled.
			if (DisplayInit() != 0)
			{
				MessageBox.Show(m_sLastError, Text);
				btnCancel.Enabled = true;
			}
		}

		private int DisplayInit()
		{
			int iRet;
			try
			{
				m_oStatus.DisplayStatus(Text, "Initializing");

				m_bOK = false;
				m_bPrintsSaved = false;
				m_bImageCaptured = false;
				picFinger.Image = null;
				DisableButtons();

				// Right Index is the default finger.
				m_sSelectedFinger = (m_sFinger == "" || m_sFinger == null) ? "RI" : m_sFinger;
				lblFinger.Text = "Finger: " + m_sSelectedFinger;

				// The sled stays powered between Display calls with KeepAlive. It gets one more
				// attempt after DoPowerOff; a second failure ends initialisation.
				iRet = m_bPowered ? 0 : m_oSymbolPower.DoPowerOn();
				if (iRet != 0)
				{
					m_oSymbolPower.DoPowerOff();
					iRet = m_oSymbolPower.DoPowerOn();
					if (iRet != 0)
					{
						m_oStatus.HideStatus();
						m_sLastError = "Fingerprint Sensor Initialization failed - \n\n" + m_oSymbolPower.LastError();
						return 1;
					}
				}
				m_bPowered = true;

				try
				{
					m_oFPManager.OpenFingerprintReader();
				}
				catch (FingerPrintManagerException ex)
				{
					m_oStatus.HideStatus();
					m_sLastError = ex.Message + "\n\n" + (int)ex.ReturnCode + " - " + FingerPrint.GetReturnCodeErrorMsg(ex.ReturnCode);
					return 1;
				}

				EnableButtons();
				m_oStatus.HideStatus();
				return 0;
			}
			catch (Exception ex)
			{
				m_oStatus.HideStatus();
				m_sLastError = "frmFingerImport.DisplayInit: " + ex.Message;
				return 1;
			}
		}

		private void DisableButtons()
		{
			btnAction.Enabled = false;
			btnOK.Enabled = false;
			btnCancel.Enabled = false;
			btnFinger.Enabled = false;
		}

		private void EnableButtons()
		{
			// OK is enabled only once a print has been captured.
			btnAction.Enabled = true;
			btnFinger.Enabled = true;
			btnOK.Text = "OK";
			btnCancel.Enabled = true;
		}

		/// <summary>
		/// Closes the sensor and powers the sled down. Called on close unless KeepAlive is set, and
		/// by clsGarleTix.DeInit.
		/// </summary>
		public int DeInitCamera()
		{
			try
			{
				m_oFPManager.CloseFingerprintReader();
				m_bPowered = false;
				if (m_oSymbolPower.DoPowerOff() != 0)
				{
					m_sLastError = m_oSymbolPower.LastError();
					return 1;
				}
				return 0;
			}
			catch (Exception ex)
			{
				m_sLastError = "frmFingerImport.DeInitCamera: Error while deinitializing the sensor - please reboot if the problem persists.\n\n" + ex.Message;
				return 1;
			}
		}

		private int CloseCamera()
		{
			if (m_bKeepAlive)
				return 0;
			return DeInitCamera();
		}

		private void btnFinger_Click(object sender, EventArgs e)
		{
			MUGPDAFingerSelect.clsMUGPDAFingerSelect oFingerSelect = new MUGPDAFingerSelect.clsMUGPDAFingerSelect();
			oFingerSelect.Finger = m_sSelectedFinger;
			oFingerSelect.LimitFingers = m_bLimitFingers;
			oFingerSelect.LimitedFingers = m_sLimitedFingers;
			oFingerSelect.NumLimitedFingers = m_iNumLimitedFingers;
			if (oFingerSelect.Display())
			{
				m_sSelectedFinger = oFingerSelect.Finger;
				lblFinger.Text = "Finger: " + m_sSelectedFinger;
			}
		}

		private void btnAction_Click(object sender, EventArgs e)
		{
			if (!btnAction.Enabled) return;

			m_oStatus.DisplayStatus(Text, "Place finger on the sensor");
			Bitmap oBitmap = null;
			try
			{
				oBitmap = m_oFPManager.GrabFingerprintBitmap();
			}
			catch (Exception ex)
			{
				m_sLastError = "frmFingerImport.btnAction_Click: " + ex.Message;
			}
			m_oStatus.HideStatus();

			if (oBitmap == null)
			{
				if (m_sLastError == "") m_sLastError = "No fingerprint was captured - please try again.";
				MessageBox.Show(m_sLastError, Text);
				m_sLastError = "";
				return;
			}

			m_oCurrentBitmap = oBitmap;
			picFinger.Image = oBitmap;
			m_bImageCaptured = true;
			btnOK.Enabled = true;
			// "Save" in enroll mode makes OK save rather than close.
			btnOK.Text = m_bReturnImageByteArrayToCaller ? "OK" : "Save";
		}

		/// <summary>
		/// Applies the FPConfig.cfg quality settings (written by the calling program) to the BMP;
		/// without the file, or with the check off, every print passes. -1 means not set.
		/// </summary>
		private int CheckQuality(string sBmpFileName)
		{
			string sConfigFile = Path.Combine(m_sPath, m_sFPConfigFileName);
			if (!File.Exists(sConfigFile)) return 0;

			MUGPDAClass.clsConfigData oConfig = new MUGPDAClass.clsConfigData();
			if (oConfig.LoadDataFromFileLl(sConfigFile) != 0)
			{
				m_sLastError = "Error reading " + m_sFPConfigFileName + ": " + oConfig.GetConfigLastError();
				return 1;
			}
			if (oConfig.GetValue("FP Quality Check").Trim().ToUpper() != "TRUE") return 0;

			int iThreshold, iMinutiaePoints;
			if (!int.TryParse(oConfig.GetValue("FP Quality Threshold").Trim(), out iThreshold)) iThreshold = -1;
			if (!int.TryParse(oConfig.GetValue("FP Quality Minutiae Points").Trim(), out iMinutiaePoints)) iMinutiaePoints = -1;

			int iQuality = 0, iMinutiae = 0, iCores = 0, iDeltas = 0;
			MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck oQC = new MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck();
			if (oQC.QualityCheckFC2(sBmpFileName, ref iQuality, ref iMinutiae, ref iCores, ref iDeltas) != 0)
			{
				m_sLastError = oQC.LastError();
				return 1;
			}
			if ((iThreshold != -1 && iQuality < iThreshold) || (iMinutiaePoints != -1 && iMinutiae < iMinutiaePoints))
			{
				m_sLastError = "The fingerprint quality is too low (quality " + iQuality + ", minutiae " + iMinutiae + ") - please capture it again.";
				return 1;
			}
			return 0;
		}

		/// <summary>
		/// Pipeline: write the BMP, check its quality, convert it to the requested type, optionally
		/// compress it, read the result, then keep the bytes for the caller or enroll them.
		/// </summary>
		private int SaveFingerprint()
		{
			try
			{
				MUGPDAImageConvert.clsMUGPDAImageConvert oIC = new MUGPDAImageConvert.clsMUGPDAImageConvert();
				string sBmp = m_sFileName + "." + oIC.GetImageTypeFileExtension(clsIFImportUI.MUGPDAImageType.BMP);
				string sExt = oIC.GetImageTypeFileExtension(m_eImageType);
				string sOut = m_sFileName + "." + sExt;

				if (m_sSelectedFinger == "")
				{
					m_sLastError = "Select the finger being printed.";
					return 1;
				}

				m_oStatus.DisplayStatus(Text, "Saving Image");
				if (File.Exists(sBmp)) File.Delete(sBmp);
				m_oCurrentBitmap.Save(sBmp, ImageFormat.Bmp);
				if (!File.Exists(sBmp))
				{
					m_oStatus.HideStatus();
					m_sLastError = "Bmp writing failed.  Bmp file does not exist.";
					return 1;
				}

				m_oStatus.DisplayStatus(Text, "Checking Quality");
				if (CheckQuality(sBmp) != 0)
				{
					m_oStatus.HideStatus();
					return 1;
				}

				m_oStatus.DisplayStatus(Text, "Processing Image");
				if (sOut != sBmp && File.Exists(sOut)) File.Delete(sOut);
				double dBitrate = 0.0;
				if (oIC.ConvertImage(m_sFileName, clsIFImportUI.MUGPDAImageType.BMP, m_eImageType, 0, 0, 0, 0, ref dBitrate) != 0)
				{
					m_oStatus.HideStatus();
					m_sLastError = oIC.LastError();
					return 1;
				}
				if (!File.Exists(sOut))
				{
					m_oStatus.HideStatus();
					m_sLastError = sExt + " conversion failed.  " + sExt + " file does not exist.";
					return 1;
				}

				if (m_bCompress)
				{
					m_oStatus.DisplayStatus(Text, "Compressing Image");
					MUGPDAHuffman.clsMUGPDAHuffman oCompressor = new MUGPDAHuffman.clsMUGPDAHuffman();
					if (oCompressor.EncodeFile(sOut, sOut + ".cmp") != 0)
					{
						m_oStatus.HideStatus();
						m_sLastError = oCompressor.LastError();
						return 1;
					}
					if (!File.Exists(sOut + ".cmp"))
					{
						m_oStatus.HideStatus();
						m_sLastError = "Image Compression failed.  Compressed file does not exist.";
						return 1;
					}
					sOut = sOut + ".cmp";
				}

				byte[] oFingerBytes = File.ReadAllBytes(sOut);

				// Return the bytes to the caller, or enroll the print in the database.
				if (m_bReturnImageByteArrayToCaller)
				{
					m_oImageByteArray = oFingerBytes;
					m_sFinger = m_sSelectedFinger;
				}
				else
				{
					m_oStatus.DisplayStatus(Text, "Sending Print to Database");
					MUGPDACommXML.clsMUGPDACommXML oComm = new MUGPDACommXML.clsMUGPDACommXML();
					oComm.CommURL = m_sCommURL;
					oComm.SQLServer = m_sSQLServer;
					oComm.DSN = m_sDSN;
					oComm.DBUserName = m_sDBUserName;
					oComm.DBPassword = m_sDBPassword;
					if (oComm.EnrollFingerprint(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, m_sD_ID,
							m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, m_sSelectedFinger, sExt, oFingerBytes) != 0)
					{
						m_oStatus.HideStatus();
						m_sLastError = oComm.LastError();
						return 1;
					}
					m_bPrintsSaved = true;
				}

				m_oStatus.HideStatus();
				return 0;
			}
			catch (Exception ex)
			{
				m_oStatus.HideStatus();
				m_sLastError = "frmFingerImport.SaveFingerprint: " + ex.Message;
				return 1;
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			if (!btnCancel.Enabled) return;

			if (CloseCamera() != 0)
				MessageBox.Show(m_sLastError, Text);

			// In enroll mode each Save has already enrolled its print.
			m_bOK = m_bReturnImageByteArrayToCaller ? false : m_bPrintsSaved;
			Close();
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			if (!btnOK.Enabled) return;

			// Enroll mode: "OK" means nothing is pending, so the dialog closes.
			if (!m_bReturnImageByteArrayToCaller && btnOK.Text == "OK")
			{
				if (CloseCamera() != 0)
					MessageBox.Show(m_sLastError, Text);
				m_bOK = m_bPrintsSaved;
				Close();
				return;
			}

			if (SaveFingerprint() != 0)
			{
				MessageBox.Show(m_sLastError, Text);
				return;
			}

			if (m_bReturnImageByteArrayToCaller)
			{
				if (CloseCamera() != 0)
					MessageBox.Show(m_sLastError, Text);
				m_bOK = true;
				Close();
				return;
			}

			btnOK.Text = "OK";
		}
	}
}
