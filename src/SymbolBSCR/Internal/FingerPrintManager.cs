using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace Symbol.BSCR.Internal
{
    /// <summary>
    /// Steps the sensor through initialize, authenticate, open and set-window, tracks the state and
    /// raises events as the state changes. It also converts grabbed images into 8-bit grayscale
    /// bitmaps.
    /// </summary>
    internal class FingerPrintManager
    {
        [DllImport("coredll.dll")]
        private static extern IntPtr CreateDIBSection(IntPtr hdc, [In] ref BITMAPINFO pbmi, uint iUsage, out IntPtr ppvBits, IntPtr hSection, uint dwOffset);
        [DllImport("coredll.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        #region Constants
        const int DefaultInitializationTimeout = 3000;

        const int defaultXOrigin = 0;
        const int defaultYOrigin = 0;
        const int defaultDeltaX = 1;
        const int defaultDeltaY = 1;

        public const int BI_RGB = 0;
        public const int DIB_RGB_COLORS = 0;
        #endregion
        #region Event callbacks
        public event EventHandler<FingerPrintStateChangedEventArgs>     StateChanged;
        public event EventHandler<BSCRStatusUpdatedEventArgs>           StatusUpdated;
        #endregion Event callbacks
        #region Event callers
        private void RaiseStateChanged()
        {
            if (null != StateChanged)
                StateChanged(this, new FingerPrintStateChangedEventArgs(CurrentFingerprintState));
        }

        private void RaiseStatusUpdated(params string[] message)
        {
            if (null != StatusUpdated)
                StatusUpdated(this, new BSCRStatusUpdatedEventArgs(string.Concat(message)));
        }
        #endregion
        #region Object globals
        private FingerPrintState    _currentFingerprintState;
        private int                 _initializeTimeoutMilliseconds;
        private int                 ReaderXmax, ReaderYmax;
        private FingerPrint.SensorDescr _sensorInfo;
               /// <summary>
               /// Setting SensorInfo also updates ReaderXmax and ReaderYmax from the sensor
               /// version. If the version is not in the switch, both keep their previous values,
               /// which start at 0.
               /// </summary>
               public FingerPrint.SensorDescr SensorInfo { get { return _sensorInfo; } private set { _sensorInfo = value; 
            // Setup Max windows sizes.
            switch (_sensorInfo.SensorVersion)
            {
                case FingerPrint.SENSOR_VERSION.TCS1A:
                    ReaderXmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.XMAX.TCS1A);
                    ReaderYmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.YMAX.TCS1A);
                    break;
                case FingerPrint.SENSOR_VERSION.TCS2A:
                    ReaderXmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.XMAX.TCS2A);
                    ReaderYmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.YMAX.TCS2A);
                    break;
                case FingerPrint.SENSOR_VERSION.TCS1C:
                    ReaderXmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.XMAX.TCS1A);
                    ReaderYmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.YMAX.TCS1A);
                    break;
                case FingerPrint.SENSOR_VERSION.TCS2C:
                    ReaderXmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.XMAX.TCS2A);
                    ReaderYmax = System.Convert.ToInt32(FingerPrint.MAX_WINDOW_SIZE.YMAX.TCS2A);
                    break;
            }
            } 
        }				            
        #endregion
        #region Properties
        public FingerPrintState CurrentFingerprintState
        {
            get { return _currentFingerprintState; }
            private set
            {
                _currentFingerprintState = value;
                RaiseStateChanged();
            }
        }

        public int InitializeTimeoutMilliseconds
        {
            get { return _initializeTimeoutMilliseconds; }
            set
            {
                // A value of 0 means "use the default", which is 3000 ms. Other values, including
                // negative ones, are stored as given.
                if (value == 0)
                    value = DefaultInitializationTimeout;

                _initializeTimeoutMilliseconds = value;
            }
        }
        #endregion
        #region Object methods
        public FingerPrintManager()
        {
            // Initialize the fingerprint ready state to closed.
            _currentFingerprintState = FingerPrintState.Closed;

            // Set the default initialization timeout.
            InitializeTimeoutMilliseconds = DefaultInitializationTimeout;
        }

        /// <summary>
        /// The &gt;= checks in these methods rely on the FingerPrintState values being ordered by
        /// how far setup has progressed.
        /// </summary>
        public void InitializeFingerprintReader()
        {
            // Don't bother setting the state; it's already there.
            if (CurrentFingerprintState >= FingerPrintState.Initialized) return;

            // The Initializing process can take some time, so we set the state accordingly.
            CurrentFingerprintState = FingerPrintState.Initializing;

            // Start a timer for the Initialization process, as Initializing can take a few seconds to complete.
            DateTime initializeStart = DateTime.Now, checkTime;

            // Keep attempting to set to initialized until success. If the operation
            // fails, wait some time and try again until the timeout is reached.
            FingerPrint.FingerPrintReturnCode result;
            // Retries STInitialize back to back with no delay until it succeeds or the timeout
            // runs out. The call is always made at least once, even with a very short timeout.
            do
            {
                result = FingerPrint.STInitialize(System.IntPtr.Zero, System.IntPtr.Zero);
                checkTime = DateTime.Now;
            } while (result != FingerPrint.FingerPrintReturnCode.STERR_OK && checkTime < initializeStart.AddMilliseconds(InitializeTimeoutMilliseconds));

            // If the process timed out, raise an exception with the last error code from the operation.
            if (result != FingerPrint.FingerPrintReturnCode.STERR_OK)
                throw new FingerPrintManagerException("Fingerprint reader was not initialized after " + (InitializeTimeoutMilliseconds / 1000) + " seconds.", result);

            // We made it this far so we are initialized.
            CurrentFingerprintState = FingerPrintState.Initialized;
        }

        /// <summary>
        /// Leaves the reader Authenticated or throws FingerPrintManagerException. If the reader is
        /// not yet initialized, it initializes first, and that step can throw as well.
        /// </summary>
        public void AuthenticateFingerprintReader()
        {
            // Don't bother setting the state; it's already there.
            if (CurrentFingerprintState >= FingerPrintState.Authenticated) return;

            // Fix the initialization, if needed.
            if (CurrentFingerprintState != FingerPrintState.Initialized) 
            {
                InitializeFingerprintReader();
            }

            FingerPrint.FingerPrintReturnCode result = FingerPrint.STAuthentify();
            if (result != FingerPrint.FingerPrintReturnCode.STERR_OK)
                throw new FingerPrintManagerException("Fingerprint reader could not be authenticated.", result);

            // We made it this far so we are authenticated.
            CurrentFingerprintState = FingerPrintState.Authenticated;
        }

        /// <summary>
        /// Returns true when the reader ends up Ready or is already Opened or further along.
        /// Returns false only when another open is in progress. Any failing step throws
        /// FingerPrintManagerException.
        /// </summary>
        public bool OpenFingerprintReader()
        {
            // Don't bother setting the state; it's already there.
            if (CurrentFingerprintState >= FingerPrintState.Opened) return true;

            // We're already in the process of opening.
            if (CurrentFingerprintState == FingerPrintState.Opening)
            {
                RaiseStatusUpdated("OpenFingerPrint already being requested.");
                return false;
            }

            // Fix the initialization, if needed.
            if (CurrentFingerprintState != FingerPrintState.Initialized) 
            {
                InitializeFingerprintReader();
            }

            // Fix the authentication, if needed.
            if (CurrentFingerprintState != FingerPrintState.Authenticated) 
            {
                AuthenticateFingerprintReader();
            }

            // Attempt to open the connection to the fingerprint reader.
            FingerPrint.FingerPrintReturnCode result;
            // The Opening state is set before STOpen so that a second call made during the open
            // gets false instead of opening again.
            CurrentFingerprintState = FingerPrintState.Opening;
            FingerPrint.SensorDescr sensor_dscr = new FingerPrint.SensorDescr();
            result = FingerPrint.STOpen(ref sensor_dscr);

            // SensorInfo is assigned before the result is checked, so the window limits are
            // updated even when STOpen fails.
            SensorInfo = sensor_dscr;
            if (result != FingerPrint.FingerPrintReturnCode.STERR_OK)
            {
                CurrentFingerprintState = FingerPrintState.Authenticated;
                throw new FingerPrintManagerException("Fingerprint reader could not be opened.", result);
            }

            // Opened is raised as a separate state before the window is configured. Ready comes
            // only after STSetWindow succeeds.
            CurrentFingerprintState = FingerPrintState.Opened;
            
            // Defaults the Window settings to the sensor maximums.
            result = FingerPrint.STSetWindow(defaultXOrigin, defaultYOrigin, SensorInfo.ImageWidth, SensorInfo.ImageHeight, defaultDeltaX, defaultDeltaY);
            if (result != FingerPrint.FingerPrintReturnCode.STERR_OK)
            {
                // Undo the open, so the next call opens and sets the window again.
                FingerPrint.STClose();
                CurrentFingerprintState = FingerPrintState.Authenticated;
                throw new FingerPrintManagerException("Fingerprint reader SetWindow() failed.", result);
            }

            //we're ready for a grab fingerprint. TCI Sensor is open and ready for use.
            CurrentFingerprintState = FingerPrintState.Ready;
                     
            return true;
        }

        /// <summary>
        /// The return codes of STClose and STTerminate are ignored, so the state always ends up
        /// Closed. Any other state runs both calls.
        /// </summary>
        public void CloseFingerprintReader()
        {
            // The chip is already closed; do nothing.
            if (CurrentFingerprintState == FingerPrintState.Closed)
                return;

            // Close out of the sensor and terminate the connection.
            FingerPrint.STClose();
            FingerPrint.STTerminate();

            CurrentFingerprintState = FingerPrintState.Closed;
        }

        /// <summary>
        /// Returns null when the reader is not Ready, when the grab fails, or when a latent print
        /// is detected. Otherwise it returns ImageWidth * ImageHeight raw 8-bit pixels.
        /// </summary>
        public byte[] GrabFingerprintByteArray()
        {
            // Don't attempt to grab fingerprint if we ain't ready to grab one.
            if (CurrentFingerprintState != FingerPrintState.Ready)
                return null;

            // Size of the image data to grab.
            uint imageSize = Convert.ToUInt32(SensorInfo.ImageWidth * SensorInfo.ImageHeight);
            // One byte per pixel, so a 256 x 360 sensor needs a 92160-byte buffer.
            byte[] image = new byte[imageSize];
            
            FingerPrint.FingerPrintReturnCode result = FingerPrint.STGrabBestSett(image, imageSize);
            if (result != FingerPrint.FingerPrintReturnCode.STERR_OK)
            {
                image = null;
            }
            else if ((image[0] == 'P') && (image[image.Length - 1] == 'P'))
            {
                // First and last byte indicate a latent finger.
                image = null;
            }
            return image;
        }

        /// <summary>
        /// Returns null under the same conditions as GrabFingerprintByteArray. A non-null result is
        /// built from the HBITMAP that CreateFingerBitmap creates, which is deleted once copied.
        /// </summary>
        public Bitmap GrabFingerprintBitmap()
        {
            byte[] imageStream = GrabFingerprintByteArray();

            if (imageStream != null)
            {
                IntPtr h = CreateFingerBitmap(SensorInfo.ImageWidth, SensorInfo.ImageHeight, imageStream);
                Bitmap bitmap = System.Drawing.Image.FromHbitmap(h);
                DeleteObject(h);
                return bitmap;
            }

            return null;
        }

        /// <summary>
        /// Packs b into bits 0-7, r into bits 8-15 and g into bits 16-23. The palette always passes
        /// equal components, so i = 128 gives 0x808080 and the order does not matter.
        /// </summary>
        static uint MAKERGB(int r, int g, int b)
        {
            return (uint)((((byte)(b) | ((ushort)((byte)(r)) << 8)) | (((uint)(byte)(g)) << 16)));
        }

        /// <summary>
        /// Builds an 8-bit palettized DIB section and copies the pixels into it. pImage must hold
        /// at least ImageWidth * ImageHeight bytes, or Array.Copy throws.
        /// </summary>
        IntPtr CreateFingerBitmap(int ImageWidth, int ImageHeight, byte[] pImage)
        {
            try
            {
                byte[] Image = new byte[ImageWidth * ImageHeight];

                Array.Copy(pImage, 0, Image, 0, ImageWidth * ImageHeight);
                BITMAPINFO bitmapInfo = new BITMAPINFO();

                // 40 is the size of the header fields in BITMAPINFO, from biSize through
                // biClrImportant, without the palette.
                bitmapInfo.biSize = 40;               /* header size */
                bitmapInfo.biWidth = ImageWidth;
                // A negative height makes a top-down DIB, so the first row of the buffer is drawn
                // at the top of the image.
                bitmapInfo.biHeight = -ImageHeight;   /* flip the image */
                bitmapInfo.biPlanes = 1;
                bitmapInfo.biBitCount = 8;            /* there are 8 bits per pixel */
                bitmapInfo.biCompression = BI_RGB;
                // The palette has 256 entries, one for each possible 8-bit pixel value. This must
                // match SizeConst on cols.
                bitmapInfo.cols = new uint[256];

                IntPtr dstData;
                for (int i = 0; i < 256; i++)
                {
                    // Setup the color palette for grayscale.
                    bitmapInfo.cols[i] = MAKERGB(i, i, i);
                }

                IntPtr hBitmap = CreateDIBSection(IntPtr.Zero, ref bitmapInfo, DIB_RGB_COLORS, out dstData, IntPtr.Zero, 0);
                // This copies one byte per pixel with no row padding. The layout matches only when
                // ImageWidth is a multiple of 4, as DIB rows are padded to 4 bytes, which is true
                // for widths 256 and 208.
                Marshal.Copy(Image, 0, dstData, Image.Length);

                return hBitmap;
            }
            catch (Exception e)
            {
                // The new exception carries the original as its inner exception, so the original
                // stack trace is kept.
                throw new Exception(e.Message, e);
            }
        }

        /// <summary>
        /// Sequential layout follows the native header order, with the 256-entry palette stored
        /// inline right after the header.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct BITMAPINFO
        {

            public uint biSize;
            public int biWidth;
            public int biHeight;
            public short biPlanes;
            public short biBitCount;
            public uint biCompression;
            public uint biSizeImage;
            public int biXPelsPerMeter;
            public int biYPelsPerMeter;
            public uint biClrUsed;
            public uint biClrImportant;

            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
            public uint[] cols;
        }
        #endregion
    }
}
