/*
 * Adapts a finger-image import form to the clsIFImportUI interface so a caller can drive it
 * without touching the form. The caller fills the explicitly implemented properties, each of which
 * only reads or writes a private field, then calls Display, which copies every field onto the
 * form, shows it, and on success may copy the captured image back. DeInit releases the camera
 * through the form and drops the form, so it must be the last call made on an instance.
 */
using MUGPDAIFImportUI;

namespace GarleTix
{
	/// <summary>
	/// The Symbol clsIFImportUI method implementation
	/// </summary>
	public class clsGarleTix : clsIFImportUI
	{
		/// <summary>
		/// Connection, database and record identifiers are held here only to be handed to the form
		/// in Display; nothing else in this class reads them.
		/// </summary>
		private   string							m_sCommURL="";
		private   string						    m_sSQLServer="";
		private   string						    m_sDSN="";
		private   string						    m_sDBUserName="";
		private   string							m_sDBPassword="";
		private   string							m_sSite="";
		private   string							m_sSI_ID="";
		private   string							m_sUserName="";
		private   string							m_sPassword="";
		private   string							m_sTop_D_ID="";
		private   string							m_sParent_D_ID="";
		private   string							m_sD_ID="";
		private   string							m_sTop_R_ID="";
		private   string							m_sParent_R_ID="";
		private   string							m_sR_ID="";
		private   string							m_sF_ID="";
		private   string							m_sFI_ID="";
		/// <summary>
		/// Starts as GIF; a successful Display with the return flag set overwrites it with the type
		/// the form reports, so it then matches the returned image.
		/// </summary>
		private   clsIFImportUI.MUGPDAImageType			m_eImageType=clsIFImportUI.MUGPDAImageType.GIF;
		private   string							m_sFinger="";
		/// <summary>
		/// When false, Display leaves m_oImageByteArray, m_eImageType and m_sFinger untouched even
		/// if the capture succeeds.
		/// </summary>
		private   bool								m_bReturnImageByteArrayToCaller=false;
		/// <summary>
		/// Null until a caller sets it or a successful Display with m_bReturnImageByteArrayToCaller
		/// copies the form's array in.
		/// </summary>
		private   byte[]						    m_oImageByteArray;
		private   bool							    m_bCompress=true;
		private	  bool							    m_bLocal=false; 
		private	  bool							    m_bKeepAlive=false; 

        // Limit Fingers
        private   bool                              m_bLimitFingers=false;
        /// <summary>
        /// Arrays are reference types, so Display hands the form this same instance; changes made
        /// through either side are visible to both.
        /// </summary>
        private   string[]                          m_sLimitedFingers=null;
        /// <summary>
        /// Kept apart from the array's length and passed through as given; the code here does not
        /// compare the two.
        /// </summary>
        private   int                               m_iNumLimitedFingers=0;

		/// <summary>
		/// One form is built per instance and reused by every Display call until DeInit sets it to
		/// null.
		/// </summary>
		private frmFingerImport						m_oFingerImportForm= new frmFingerImport();

		/// <summary>
		/// Support CommURL.
		/// </summary>
		string clsIFImportUI.CommURL
		{
			get 
			{
				return(m_sCommURL);
			}
			set 
			{
				m_sCommURL=value;
			}
		}

		/// <summary>
		/// Support Compress.
		/// </summary>
		bool clsIFImportUI.Compress
		{
			get
			{
				return(m_bCompress);
			}
			set
			{
				m_bCompress=value;
			}
		}

		/// <summary>
		/// Support DBPassword.
		/// </summary>
		string clsIFImportUI.DBPassword
		{
			get
			{
				return(m_sDBPassword);
			}
			set
			{
				m_sDBPassword=value;
			}
		}

		/// <summary>
		/// Support DBUserName.
		/// </summary>
		string clsIFImportUI.DBUserName
		{
			get
			{
				return(m_sDBUserName);
			}
			set
			{
				m_sDBUserName=value;
			}
		}

		/// <summary>
		/// Support DSN.
		/// </summary>
		string clsIFImportUI.DSN
		{
			get
			{
				return(m_sDSN);
			}
			set
			{
				m_sDSN=value;
			}
		}

		/// <summary>
		/// Support D_ID.
		/// </summary>
		string clsIFImportUI.D_ID
		{
			get
			{
				return(m_sD_ID);
			}
			set
			{
				m_sD_ID=value;
			}
		}


		/// <summary>
		/// Support display of form. 
		/// </summary>
		bool clsIFImportUI.Display()
		{
			bool bSuccess=false;

			// All settings are pushed on every call, so property changes made between calls take
			// effect on the next display.
			m_oFingerImportForm.m_sCommURL=m_sCommURL;
			m_oFingerImportForm.m_sSQLServer=m_sSQLServer;
			m_oFingerImportForm.m_sDSN=m_sDSN;
			m_oFingerImportForm.m_sDBUserName=m_sDBUserName;
			m_oFingerImportForm.m_sDBPassword=m_sDBPassword;
			m_oFingerImportForm.m_sUserName=m_sUserName;
			m_oFingerImportForm.m_sPassword=m_sPassword;
			m_oFingerImportForm.m_sSite=m_sSite;
			m_oFingerImportForm.m_sSI_ID=m_sSI_ID;
			m_oFingerImportForm.m_sTop_D_ID=m_sTop_D_ID;
			m_oFingerImportForm.m_sParent_D_ID=m_sParent_D_ID;
			m_oFingerImportForm.m_sD_ID=m_sD_ID;
			m_oFingerImportForm.m_sTop_R_ID=m_sTop_R_ID;
			m_oFingerImportForm.m_sParent_R_ID=m_sParent_R_ID;
			m_oFingerImportForm.m_sR_ID=m_sR_ID;
			m_oFingerImportForm.m_sF_ID=m_sF_ID;
			m_oFingerImportForm.m_sFI_ID=m_sFI_ID;
			m_oFingerImportForm.m_bReturnImageByteArrayToCaller=m_bReturnImageByteArrayToCaller;
			m_oFingerImportForm.m_eImageType=m_eImageType;
			m_oFingerImportForm.m_bCompress=m_bCompress;
			m_oFingerImportForm.m_bLocal=m_bLocal;
			m_oFingerImportForm.m_bKeepAlive=m_bKeepAlive;
			m_oFingerImportForm.m_sFinger=m_sFinger;

			m_oFingerImportForm.m_bLimitFingers=m_bLimitFingers;
			m_oFingerImportForm.m_sLimitedFingers=m_sLimitedFingers;
			m_oFingerImportForm.m_iNumLimitedFingers=m_iNumLimitedFingers;

			// The form's own result decides success; this method adds no checks of its own.
			bSuccess=m_oFingerImportForm.Display();

			if (m_bReturnImageByteArrayToCaller)
			{
				// Both conditions must hold: with return requested but a failed capture, the
				// previously stored image, type and finger stay as they were.
				if (bSuccess)
				{
					m_oImageByteArray=m_oFingerImportForm.m_oImageByteArray;
					m_eImageType=m_oFingerImportForm.m_eImageType;

					// The form's finger value replaces the one passed in, so Finger matches the
					// image bytes now held.
					m_sFinger=m_oFingerImportForm.m_sFinger;
				}
			}

			return(bSuccess);
		}

		/// <summary>
		/// Support de-initialization steps - cleaning up camera components.
		/// </summary>
		int clsIFImportUI.DeInit()
		{
			// The camera is released before the reference is dropped; once the field is null, a
			// later Display or DeInit would throw NullReferenceException.
			m_oFingerImportForm.DeInitCamera();
			m_oFingerImportForm=null;
			// Always returns 0; an exception from DeInitCamera propagates to the caller instead of
			// becoming a nonzero code.
			return(0);
		}

		/// <summary>
		/// Support FI_ID.
		/// </summary>
		string clsIFImportUI.FI_ID
		{
			get
			{
				return(m_sFI_ID);
			}
			set
			{
				m_sFI_ID=value;
			}
		}

		/// <summary>
		/// Support F_ID.
		/// </summary>
		string clsIFImportUI.F_ID
		{
			get
			{
				return(m_sF_ID);
			}
			set
			{
				m_sF_ID=value;
			}
		}

		/// <summary>
		/// Support Finger.
		/// </summary>
		string clsIFImportUI.Finger
		{
			get 
			{
				return(m_sFinger);
			}
			set 
			{
				m_sFinger=value;
			}
		}

		/// <summary>
		/// Support ImageByteArray.
		/// </summary>
		byte[] clsIFImportUI.ImageByteArray
		{
			get
			{
				// Returns the stored reference, not a copy, so the caller and this object share
				// the same array.
				return(m_oImageByteArray);
			}
			set
			{
				m_oImageByteArray=value;
			}
		}

		/// <summary>
		/// Support ImageType.
		/// </summary>
		clsIFImportUI.MUGPDAImageType clsIFImportUI.ImageType
		{
			get
			{
				return(m_eImageType);
			}
			set
			{
				m_eImageType=value;
			}
		}

		/// <summary>
		/// Support Local.
		/// </summary>
		bool clsIFImportUI.Local
		{
			get
			{
				return(m_bLocal);
			}
			set
			{
				m_bLocal=value;
			}
		}

		/// <summary>
		/// Support KeepAlive.
		/// </summary>
		bool clsIFImportUI.KeepAlive
		{
			get
			{
				return(m_bKeepAlive);
			}
			set
			{
				m_bKeepAlive=value;
			}
		}

		/// <summary>
		/// Support Parent_D_ID.
		/// </summary>
		string clsIFImportUI.Parent_D_ID
		{
			get 
			{
				return(m_sParent_D_ID);
			}
			set 
			{
				m_sParent_D_ID=value;
			}
		}

		/// <summary>
		/// Support Parent_R_ID.
		/// </summary>
		string clsIFImportUI.Parent_R_ID
		{
			get 
			{
				return(m_sParent_R_ID);
			}
			set 
			{
				m_sParent_R_ID=value;
			}
		}

		/// <summary>
		/// Support Password.
		/// </summary>
		string clsIFImportUI.Password
		{
			get 
			{
				return(m_sPassword);
			}
			set 
			{
				m_sPassword=value;
			}
		}

		/// <summary>
		/// Support R_ID.
		/// </summary>
		string clsIFImportUI.R_ID
		{
			get 
			{
				return(m_sR_ID);
			}
			set 
			{
				m_sR_ID=value;
			}
		}

		/// <summary>
		/// Supports return of image byte array.
		/// </summary>
		bool clsIFImportUI.ReturnImageByteArrayToCaller
		{
			get
			{
				return(m_bReturnImageByteArrayToCaller);
			}
			set
			{
				m_bReturnImageByteArrayToCaller=value;
			}
		}

		/// <summary>
		/// Support SI_ID.
		/// </summary>
		string clsIFImportUI.SI_ID
		{
			get 
			{
				return(m_sSI_ID);
			}
			set 
			{
				m_sSI_ID=value;
			}
		}

		/// <summary>
		/// Support SQLServer.
		/// </summary>
		string clsIFImportUI.SQLServer
		{
			get 
			{
				return(m_sSQLServer);
			}
			set 
			{
				m_sSQLServer=value;
			}
		}

		/// <summary>
		/// Support Site.
		/// </summary>
		string clsIFImportUI.Site
		{
			get 
			{
				return(m_sSite);
			}
			set 
			{
				m_sSite=value;
			}
		}

		/// <summary>
		/// Support Top_D_ID.
		/// </summary>
		string clsIFImportUI.Top_D_ID
		{
			get 
			{
				return(m_sTop_D_ID);
			}
			set 
			{
				m_sTop_D_ID=value;
			}
		}

		/// <summary>
		/// Support Top_R_ID.
		/// </summary>
		string clsIFImportUI.Top_R_ID
		{
			get 
			{
				return(m_sTop_R_ID);
			}
			set 
			{
				m_sTop_R_ID=value;
			}
		}

		/// <summary>
		/// Support UserName.
		/// </summary>
		string clsIFImportUI.UserName
		{
			get 
			{
				return(m_sUserName);
			}
			set 
			{
				m_sUserName=value;
			}
		}


        // Limit Fingers
        bool clsIFImportUI.LimitFingers
        {
            get 
            {
                return(m_bLimitFingers);
            }
            set 
            {
                m_bLimitFingers=value;
            }
        }
        /// <summary>
        /// Like every member here, this is an explicit interface implementation, reachable only
        /// through a clsIFImportUI reference and not through clsGarleTix itself.
        /// </summary>
        string[] clsIFImportUI.LimitedFingers
        {
            get 
            {
                return(m_sLimitedFingers);
            }
            set 
            {
                m_sLimitedFingers=value;
            }
        }
        int clsIFImportUI.NumLimitedFingers
        {
            get 
            {
                return(m_iNumLimitedFingers); 
            }
            set 
            {
                m_iNumLimitedFingers=value;
            }
        }

    }
}
