using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions ;

namespace Symbol.BSCR 
{
    /// <summary>
    /// Managed bindings and constants for the fingerprint sensor library in tci.dll, plus a few
    /// helpers that fill in default arguments.
    /// </summary>
    public class FingerPrint
    {
        public const int MAX_BAD_PIX            = 50;
        public const int MAX_NUM_READERS        = 5;
        public const int MAX_DEVICE_STR_LEN     = 50;
        public const int SESSION_CFG_V1         = 1;


        /// <summary>
        /// Every native call returns one of these codes. Zero is success and every failure is
        /// negative, so the underlying int can be compared with 0.
        /// </summary>
        public enum FingerPrintReturnCode
        {
            STERR_OK                      = 0,
            STERR_NOTAUTHORIZED           = -1,
            STERR_ERROR                   = -2,
            STERR_NODEVICE                = -3,
            STERR_DEVICEINUSE             = -4,
            STERR_BADPARAMETER            = -5,
            STERR_NOT_SUPPORTED           = -6,
            STERR_BAD_STATE               = -11,
            STERR_NO_LATENT_INFO          = -12,
            STERR_BUFFER_TOO_SMALL        = -20,
            STERR_FIRMWAREREV             = -21,
            STERR_SENSOR_VERSION          = -22,
            STERR_BAD_DEVICE              = -23,
            STERR_NO_FINGER               = -25,
            STERR_BAD_QUALITY_FINGER      = -26,
            STERR_FAINT_FINGER            = -27,
            STERR_LATENT_FINGERPR         = -28,
            STERR_SENSOR_COMMUNICATION    = -29,
            STERR_INVALID_LICENSE         = -38,
            STERR_SENSOR_IS_DIRTY         = -39,
            STERR_SENSOR_NOT_CALIBRATED   = -81,
            STERR_BAD_GRADIENT_DATA       = -82,
            STERR_BEZEL_NOT_CONNECTED     = -83,
            STERR_GENERAL_ERROR           = -100
        }


        // TouchChip Sensor Version:  Value stored in SensorDescr.SensorVersion.
        public enum SENSOR_VERSION : byte
        {
            TCS1A                        = 0x04,
            TCS2A                        = 0x05,
            TCS1C                        = 0x06,
            TCS2C                        = 0x07,
        };


     
        /// <summary>
        /// STQueryDevice fills this value in by reference.
        /// </summary>
        public enum TOUCHCHIP_LEVEL : uint
        { 
            LEVEL1                        = 0x1,
            LEVEL2                        = 0x2,
            LEVEL3                        = 0x3,
            LEVEL4                        = 0x4,
            LEVEL5                        = 0x5    
        }

        // Sensor Maximum Windows Size
        public struct MAX_WINDOW_SIZE
        {
            // X and Y Maximum Window Size in Capture Mode
            public enum XMAX : int
            {              // 0x0100=256
                /// <summary>
                /// Each TCS1x model has the same limits as its TCS1A counterpart, and each TCS2x
                /// model matches TCS2A. The manager relies on this when it maps TCS1C and TCS2C to
                /// the A values.
                /// </summary>
                TCS1A      =  0x100,
                TCS2A      =   208,
                TCS1C      =  0x100,
                TCS2C      =   208
            }
            public enum YMAX : int
            {
                TCS1A      =   360,      //  0x0168=360
                TCS2A      =   288,      //  0x0120=288
                TCS1C      =   360,      //  0x0168=360
                TCS2C      =   288       //  0x0120=288
            }
        }
        

        /// <summary>
        /// These values are passed to STSetChipState.
        /// </summary>
        public enum CHIPSTATUS
        {
	        SLEEP_MODE      =  0x01,
	        IMAGING_MODE    =  0x02
        };
        
        /// 
        /// \enum LATENT_MODE_SELECT
        /// \brief Selection of latent detection mode.
        /// This option is intended only to be passed to STCheckLatentEx()
        /// 
        public enum LATENT_MODE_SELECT
        {
            LATENT_CHECK_ONLY = 1,
            LATENT_UPDATE_ONLY = 2,
        }

       
        /// 
        ///  @struct BadPix
        ///
        /// \brief Pixel defects structure
        /// 
        public struct BadPix
        {
            public ushort NumBadPixels;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = MAX_BAD_PIX)]
            public pixel[] BadPixLst;
        };

        /// <summary>
        /// Holds one pixel coordinate inside the sensor window.
        /// </summary>
        public struct pixel
        {
            public ushort xcor;
            public ushort ycor;
        }

        ///
        ///  @struct GainOffsetStruct
        ///
        ///  @brief Gain and Offset parameters
        ///
        
        public struct GainOffsetStruct
        {
	        public double gain_ro;                   /// Gain used to compensate for row fixed noise  
	        public double offset_ro;                 /// Row Offset Compensation 
	        public double gain_pix;                  /// Gain used to compensate for pixel fixed noise 	
	        public double offset_pix;                /// Pixel Offset Compensation 		
        };
       
        /// 
        /// @struct SensorDescr
        /// @brief Sensor specs
        /// 
        public struct SensorDescr
        {
    	    public SENSOR_VERSION SensorVersion;           /// TouchChip Sensor Version
    	    public ushort ImageWidth;                      /// Fingerprint image width dimension
    	    public ushort ImageHeight;                     /// Fingerprint image height dimension
        };

        ///
        ///  @struct ReaderListEntry
        ///
        /// \brief Reader List Entry
        /// 
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
        public struct ReaderListEntry 
        {                                  
            /// <summary>
            /// This is the reader number that STSelectReader takes.
            /// </summary>
            public int BUSID;                           /// Bus ID --> Reader Number.
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = MAX_DEVICE_STR_LEN)]
            public char[] ManufactureString;            /// String with the manufacturer of the sensor controller
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = MAX_DEVICE_STR_LEN)]
            public char[] DeviceString;                 /// String with the name of the sensor controller
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = MAX_DEVICE_STR_LEN)]
            public char[] FriendlyNameString;           /// String with the name entered into the registry
        }

        /// 
        ///  @struct ReaderListStruct
        ///
        ///  @brief Detected Reader List Structure with attached READER entries
        /// 
        public struct ReaderListStruct
        {
            /// <summary>
            /// Only the first totalReadersFound entries of reader_entry are meaningful.
            /// </summary>
            public int totalReadersFound;               /// Current number of recognized readers found
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = MAX_NUM_READERS)]
            public ReaderListEntry[] reader_entry;                /// READERS details.
        }

        ///
        ///  @struct RepairDataStruct
        /// 
        ///  @brief Sensor Repair Data
        ///  
        public struct RepairDataStruct
        {
            // One entry per row or column of the largest sensor window (TCS1A).
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)MAX_WINDOW_SIZE.YMAX.TCS1A)]
            public int[] BadRow;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)MAX_WINDOW_SIZE.XMAX.TCS1A)]
            public int[] BadCol;
            public BadPix BadPixels;
            public GainOffsetStruct GainOffset;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)MAX_WINDOW_SIZE.YMAX.TCS1A)]
            public int[] Gradient;                              // EIM Gradient data.  
        };

        
        ///
        ///  \struct SessionCfgStruct_V1
        ///  \brief Session configuration, version 1.
        ///
        public struct SessionCfgStruct_V1
        {
            public uint FaintFinger_MinContrast;
            public uint FaintFinger_BkgDiffTolerance;
            public bool FaintFinger_ApplyDigitalGain;
            public uint LatentMatch_MaxXTranslation;
            public uint LatentMatch_MaxYTranslation;
            public uint LatentMatch_MaxRotation;
        };
        
        ///
        ///  @enum OEM_FIELD_SELECT
        ///
        ///  \brief Specifies OEM Specific area of NVM, or user defined application area of NVM.
        ///

        public enum OEM_FIELD_SELECT : int
        {
            OEM_FLAG_APPFIELD = 0x01,
            OEM_FLAG_OEMFIELD = 0x02
        }


        /// <summary>
        /// This function retrieves the list readers enabled for this platform.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STListReaders")]
        public static extern FingerPrintReturnCode 
            STListReaders(ref ReaderListStruct p_RLS);
        


       
        /// <summary>
        /// This function is used in order to select the device to run the software on.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STSelectReader")]
        public static extern FingerPrintReturnCode
			STSelectReader(int readernum);



        /// <summary>
        /// The manager passes IntPtr.Zero for both arguments and keeps retrying this call until it
        /// returns STERR_OK or the timeout runs out.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STInitialize")]                                                         
        public static extern FingerPrintReturnCode
			STInitialize(IntPtr FingerPresent, 
                         IntPtr FingerLeft);


        /// <summary>
        ///  Open the sensor.
        ///
        ///  This function should be called right after the STInitialize function.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STOpen")]
        public static extern FingerPrintReturnCode
			STOpen(ref SensorDescr SensorInfo);


	    /// <summary>
	    /// Closes the sensor.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STClose")]
        public static extern FingerPrintReturnCode
			STClose();


        /// <summary>
        /// This function releases the resources used by the driver.  Call when not using the sensor.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STTerminate")]
        public static extern FingerPrintReturnCode
			STTerminate();



		/// <summary>
        /// This function defines the window of the sensor that will be captured.
        /// </summary>
        /// <param name="X0"></param>
        /// <param name="Y0"></param>
        /// <param name="X"></param>
        /// <param name="Y"></param>
        /// <param name="DeltaX"></param>
        /// <param name="DeltaY"></param>
        /// <returns></returns>
        [DllImport("tci.dll",
		   EntryPoint = "STSetWindow")]
        public static extern FingerPrintReturnCode
            STSetWindow(int X0, int Y0, int X, int Y, int DeltaX, int DeltaY);



        /// <summary>
        /// Byte arrays need to be allocated prior to calling this function.
        /// </summary>
        /// <param name="ImgBuf">Image preallocated to byte size.</param>
        /// <param name="BufSize">ImgBuf length.</param>
        /// <returns></returns>
        [DllImport("tci.dll",
             EntryPoint = "STGrab")]
        public static extern FingerPrintReturnCode
            STGrab(byte[] ImgBuf, uint BufSize);


        /// <summary>
        /// ImgBuf must already be allocated with at least BufSize bytes. The manager passes
        /// ImageWidth * ImageHeight bytes, for example 256 * 360 = 92160.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STGrabBestSett")]
        public static extern FingerPrintReturnCode
            STGrabBestSett(byte[] ImgBuf, uint BufSize);

        /// <summary>
        /// SelSet chooses one of the sensor's grabbing settings. STGetTotalSettings reports how
        /// many settings exist.
        /// </summary>
        [DllImport("tci.dll",
		           EntryPoint = "STGrabSelSett")]
        public static extern FingerPrintReturnCode
            STGrabSelSett(byte[] ImgBuf, uint BufSize, int SelSet);


        [DllImport("tci.dll",
			   EntryPoint = "STGrabMosaic")]
        public static extern FingerPrintReturnCode
            STGrabMosaic(byte[] ImgBuf, uint BufSize);

        [DllImport("tci.dll",
			   EntryPoint = "STImageQuality")]
        public static extern FingerPrintReturnCode
           STImageQuality(byte[] ImgBuf, uint BufSize);


        [DllImport("tci.dll",
			   EntryPoint = "STGrabNFD")]
        public static extern FingerPrintReturnCode
            STGrabNFD(byte[] ImgBuf, uint BufSize);

        [DllImport("tci.dll",
			   EntryPoint = "STGrabBestSettNFD")]
        public static extern FingerPrintReturnCode
            STGrabBestSettNFD(byte[] ImgBuf, uint BufSize);

        /// <summary>
        /// The caller allocates outBuffer. The output dimensions come back through the ref
        /// parameters.
        /// </summary>
        [DllImport("tci.dll",
            EntryPoint = "STImage508DPITo500DPI")]
        public static extern FingerPrintReturnCode
            STImage508DPITo500DPI(byte[] inBuffer, int inWidth, int inHeight, byte[] outBuffer, ref int outWidth, ref int outHeight);

        
        /// \brief Specify a grabbing setting for the sensor.
        ///
        /// \param[in] SelSet setting.
        [DllImport("tci.dll",
			   EntryPoint = "STInitSensorPar")]
        public static extern FingerPrintReturnCode
            STInitSensorPar(int SelSet);

        
        /// Retrieves the best available grabbing setting.
        [DllImport("tci.dll",
		           EntryPoint = "STGetBestSett")]
        public static extern FingerPrintReturnCode 
            STGetBestSett();


        /// <summary>
        /// Checks the image for a latent finger.
        /// </summary>
        /// <param name="ImgBuf"></param>
        /// <param name="BufSize"></param>
        /// <returns></returns>
        [DllImport("tci.dll",
			       EntryPoint = "STCheckLatent")]
        public static extern FingerPrintReturnCode
            STCheckLatent(byte[] ImgBuf, uint BufSize);


        /// <summary>
        /// Checks the image for a latent finger using the given latent detection mode.
        /// </summary>
        /// <param name="ImgBuf"></param>
        /// <param name="BufSize"></param>
        /// <param name="mode"></param>
        /// <returns></returns>
        [DllImport("tci.dll",
			   EntryPoint = "STCheckLatentEx")]
        public static extern FingerPrintReturnCode
            STCheckLatentEx(byte[] ImgBuf, uint BufSize, LATENT_MODE_SELECT mode);                        
        

        /// <summary>
        /// This call is provided to unlock the chip software and make the device work.
        /// </summary>
        /// <param name="AlgoId"></param>
        /// <param name="PassPhrase"></param>
        /// <returns></returns>
        [DllImport("tci.dll",
			   EntryPoint = "STAuthentify")]
        public static extern FingerPrintReturnCode
		    STAuthentify(byte[] AlgoId, string PassPhrase);


        /// <summary>
        /// The parameterless STAuthentify sends this value to the sensor as ASCII bytes.
        /// </summary>
        private const string PRITATRO_ALGOID = "ALGO_ID_PLACEHOLDER";

        /// <summary>
        /// Unlocks the chip software with the default algorithm id and a passphrase of 16 zeros.
        /// </summary>
        /// <returns></returns>
        public static FingerPrintReturnCode
            STAuthentify()
        { 
            // The passphrase is sixteen '0' characters, sent as a managed string.
            string new_SN = new string('0',16);           
           return STAuthentify(GetBytes(PRITATRO_ALGOID),new_SN);
        }

        /// <summary>
        /// \brief  This function retrieves the SessionCfg structure.
        ///         
        /// \param[in,out] pSessionCfg - Pointer to the SessionCfgStruct_V1 structure
        /// \param[in] SessionCfgSize: - Size in bytes of SessionCfgStruct_V1
        /// </summary>
        public static FingerPrintReturnCode
            STGetSessionCfg(ref SessionCfgStruct_V1 pSessionCfg, uint SessionCfgSize)
        {
            // Only the version 1 structure is exposed here.
            return STGetSessionCfg(SESSION_CFG_V1, ref pSessionCfg, SessionCfgSize);
        }


        /// <summary>
        /// \brief  This function stores the SessionCfg structure.
        ///         
        /// \param[in,out] pSessionCfg - Pointer to the SessionCfgStruct_V1 structure
        /// \param[in] SessionCfgSize: - Size in bytes of SessionCfgStruct_V1
        /// </summary>
        public static FingerPrintReturnCode
            STSetSessionCfg(ref SessionCfgStruct_V1 pSessionCfg, uint SessionCfgSize)
        {
            // SESSION_CFG_V1 selects the version 1 layout, matching STGetSessionCfg.
            return STSetSessionCfg(SESSION_CFG_V1, ref pSessionCfg, SessionCfgSize);
        }


        /// <summary>
        /// These private overloads take an explicit structure version. Callers use the public
        /// wrappers above.
        /// </summary>
        [DllImport("tci.dll",
             EntryPoint = "STGetSessionCfg")]
        private static extern FingerPrintReturnCode
            STGetSessionCfg(int SessionCfgVersion, ref SessionCfgStruct_V1 pSessionCfg, uint SessionCfgSize);

        [DllImport("tci.dll",
             EntryPoint = "STSetSessionCfg")]
        private static extern FingerPrintReturnCode
            STSetSessionCfg(int SessionCfgVersion, ref SessionCfgStruct_V1 pSessionCfg, uint SessionCfgSize);

        [DllImport("tci.dll",
             EntryPoint = "STReadAppReg")]
        private static extern FingerPrintReturnCode
            STReadAppReg(ref int Data);

        [DllImport("tci.dll",
                 EntryPoint = "STWriteAppReg")]
        private static extern FingerPrintReturnCode
                STWriteAppReg(int Data);

        /// <summary>
        /// NVMAddr plus NumBytes should stay within the size reported by STNVMSize, and Buffer must
        /// hold at least NumBytes bytes.
        /// </summary>
        [DllImport("tci.dll",
                 EntryPoint = "STNVMRead")]
        public static extern FingerPrintReturnCode
            STNVMRead(int NVMAddr, int NumBytes, byte[] Buffer);

        [DllImport("tci.dll",
                 EntryPoint = "STNVMWrite")]
        public static extern FingerPrintReturnCode
            STNVMWrite(int NVMAddr, int NumBytes, byte[] Buffer);

        [DllImport("tci.dll",
                 EntryPoint = "STNVMSize")]
        public static extern FingerPrintReturnCode
            STNVMSize(ref int NumBytes);
        


        [DllImport("tci.dll",
                 EntryPoint = "STSensorTest")]
        public static extern FingerPrintReturnCode
           STSensorTest(ref RepairDataStruct repair_data);


        [DllImport("tci.dll",
                 EntryPoint = "STReadOEMField")]
        public static extern FingerPrintReturnCode
            STReadOEMField(byte[] buffer, OEM_FIELD_SELECT flags);

        [DllImport("tci.dll",
                 EntryPoint = "STWriteOEMField")]
        public static extern FingerPrintReturnCode
            STWriteOEMField(byte[] buffer, OEM_FIELD_SELECT flags);  

       
        [DllImport("tci.dll",
			   EntryPoint = "STGetTCIRevision")]
        public static extern FingerPrintReturnCode
		   STGetTCIRevision([Out] char[] i_pTCIRev, StringBuilder i_szDesc, int DescBufSize);

        

        [DllImport("tci.dll",
			   EntryPoint = "STResetDevice")]
        public static extern FingerPrintReturnCode
		   STResetDevice();


        
        [DllImport("tci.dll",
			   EntryPoint = "STGetCurrentSetting")]
                     public static extern FingerPrintReturnCode
		   STGetCurrentSetting();


        
        [DllImport("tci.dll",
			   EntryPoint = "STQueryDevice")]
                 public static extern FingerPrintReturnCode
		   STQueryDevice(ref TOUCHCHIP_LEVEL TCLevel);


        [DllImport("tci.dll",
			   EntryPoint = "STGetTotalSettings")]
                 public static extern FingerPrintReturnCode
		   STGetTotalSettings();

        
        [DllImport("tci.dll",
			   EntryPoint = "STGetEntropy")]
        public static extern FingerPrintReturnCode
		   STGetEntropy(byte[] apEntropy, ref int apnSize);


        /// <summary>
        /// Returns the chip state.
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STGetChipState")]
                 public static extern FingerPrintReturnCode
		   STGetChipState();


        /// <summary>
        /// Controls the chip state (sleep or imaging mode).
        /// </summary>
        [DllImport("tci.dll",
			   EntryPoint = "STSetChipState")]
        public static extern FingerPrintReturnCode
		   STSetChipState(CHIPSTATUS state);


        /// <summary>
        /// Returns a readable message for a return code, or an empty string for unknown codes.
        /// </summary>
        public static string GetReturnCodeErrorMsg(FingerPrintReturnCode returnCode)
        {
            // Every member of FingerPrintReturnCode has a message. Any other integer cast to the
            // enum falls through to the empty string, so callers can tell a code is unknown by
            // checking for "".
            switch (returnCode)
            {
                case FingerPrintReturnCode.STERR_OK:
                    return "OK status.";
                case FingerPrintReturnCode.STERR_NOTAUTHORIZED:
                    return "Sensor has not been authentified.";
                case FingerPrintReturnCode.STERR_ERROR:
                    return "Standard error.";
                case FingerPrintReturnCode.STERR_NODEVICE:
                    return "Sensor has not been initialized.";
                case FingerPrintReturnCode.STERR_DEVICEINUSE:
                    return "Another device is currently in use.";
                case FingerPrintReturnCode.STERR_BADPARAMETER:
                    return "Bad input parameter.";
                case FingerPrintReturnCode.STERR_NOT_SUPPORTED:
                    return "Action is not supported.";
                case FingerPrintReturnCode.STERR_BAD_STATE:
                    return "Chip in bad state.  @ref chipstates.";
                case FingerPrintReturnCode.STERR_NO_LATENT_INFO:
                    return "No latent was info found.";
                case FingerPrintReturnCode.STERR_BUFFER_TOO_SMALL:
                    return "Buffer is too small.";
                case FingerPrintReturnCode.STERR_FIRMWAREREV:
                    return "Non Volatile Memory format not valid (not supported by firmware).";
                case FingerPrintReturnCode.STERR_SENSOR_VERSION:
                    return "Version number read from the sensor is not valid.";
                case FingerPrintReturnCode.STERR_BAD_DEVICE:
                    return "No device has been defined/open.";
                case FingerPrintReturnCode.STERR_NO_FINGER:
                    return "No finger detected on sensor.";
                case FingerPrintReturnCode.STERR_BAD_QUALITY_FINGER:
                    return "Bad quality finger detected on sensor.";
                case FingerPrintReturnCode.STERR_FAINT_FINGER:
                    return "Fafinger detected on sensor.";
                case FingerPrintReturnCode.STERR_LATENT_FINGERPR:
                    return "Latent finger detected on sensor.";
                case FingerPrintReturnCode.STERR_SENSOR_COMMUNICATION:
                    return "Error communicating with sensor.";
                case FingerPrintReturnCode.STERR_INVALID_LICENSE:
                    return "Invalid license.";
                case FingerPrintReturnCode.STERR_SENSOR_IS_DIRTY:
                    return "Sensor is dirty.";
                case FingerPrintReturnCode.STERR_SENSOR_NOT_CALIBRATED:
                    return "Sensor needs to be calibrated.";
                case FingerPrintReturnCode.STERR_BAD_GRADIENT_DATA:
                    return "Bad EIM gradient data detected (either missing or corrupt).";
                case FingerPrintReturnCode.STERR_BEZEL_NOT_CONNECTED:
                    return "Bezel not connected.";
                case FingerPrintReturnCode.STERR_GENERAL_ERROR:
                    return "General error";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Converts with ASCII, so any character outside 0-127 becomes '?'.
        /// </summary>
        private static byte[] GetBytes(string str)
        {
            ASCIIEncoding encode = new ASCIIEncoding();
            return encode.GetBytes(str);
        }

    }
}
