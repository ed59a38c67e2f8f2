/*
 * Wraps a native fingerprint library through P/Invoke, with static methods that pass device,
 * capture, matching, file and message requests to native entry points and cast their int results
 * to ReturnValues. Native results come back as pointers, which Image, Template and DeviceInfo
 * wrap; they read fields at fixed byte offsets and, on Dispose or finalization, free the memory
 * with the matching native or heap free. The capture, enroll and verify methods need a callback.
 * Each one builds a CallbackHandler first, whose thread waits on a native event, hands each status
 * record to the user delegate as a CallbackInfo and writes the delegate's answer back. Once the
 * native call returns, the method calls Terminate, which joins that thread. The two event handles
 * live in static fields that each new handler overwrites.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Threading;
using System.Drawing;
using System.IO;
using Jalmedor.Portability;

namespace Jalmedor.SDKInterop
{
	public sealed class EasyBiometry
	{
	#region Enumerators
		/// <summary>
		/// Native codes: 0 is OK and each listed failure is negative; the wrappers cast the
		/// returned int straight to this type, so a code not listed here still comes through as its
		/// bare number.
		/// </summary>
		public enum ReturnValues : int
		{
			OK = 0,
			ERROR = -1,
			BAD_PARAMETERS = -2,
			NO_DEVICE = -3,
			DEVICE_IN_USE = -4,
			BAD_DEVICE = -5,
			SENSOR_IS_DIRTY = -6,
			CANCELLED = -7,
			BAD_CONSOLIDATE = -8,
			BIO_NOT_MATCH = -9,
			WRONG_BIO_TYPE = -10,
			WRONG_BIO_FORMAT = -11,
			FUNCTION_NOT_SUPPORTED = -12,
			INVALID_TEMPLATE = -13,
			INVALID_IMAGE = -14,
			NO_FINGER = -15,
			LATENT_FINGER = -16,
			INVALID_LICENSE = -17,
			UNSUPPORTED_FILEFORMAT = -18,
			BAD_QUALITY = -19,
			CANCELLED_BY_SUSPEND = -20,
			PLUGIN_NOT_FOUND = -21,
			NO_PLUGINS_KEY = -22,
		}
		/// <summary>
		/// Stored as one byte in template headers and widened to uint for the capture and enroll
		/// entry points; 1 to 5 are right-hand fingers, 6 to 10 left-hand, 0 unknown.
		/// </summary>
		public enum FingerIDs : byte
		{
			UNKNOWN = 0,
			RIGHT_THUMB = 1,
			RIGHT_INDEX = 2,
			RIGHT_MIDDLE = 3,
			RIGHT_RING = 4,
			RIGHT_LITTLE = 5,
			LEFT_THUMB = 6,
			LEFT_INDEX = 7,
			LEFT_MIDDLE = 8,
			LEFT_RING = 9,
			LEFT_LITTLE = 10
		}
		/// <summary>
		/// Bit flags read from a DeviceInfo, so a device can report both bits at once (value 3).
		/// </summary>
		[Flags()]
		public enum Capabilities : uint
		{
			BIOMETRY = 0x00000001,
			IMAGE = 0x00000002
		}
		public enum DeviceTypes : uint
		{
			UNKNOWN = 0x00000000,
			FINGERPRINT = 0x00000001
		}
		/// <summary>
		/// Template.FromData stores this as a single byte, so only the low eight bits survive; all
		/// listed values fit.
		/// </summary>
		public enum BioFormats : uint
		{
			UNKNOWN = 0x00000000,
			SAGEM = 0x00000001,
			VERIDICOM = 0x00000002,
			IDENTIX = 0x00000003,
			_123ID = 0x00000004,
			SAGEM_FULL = 0x00000005,
			IDENTIX_BIO_5 = 0x00000006,
			IDENTIX_ISO = 0x00000007
		}
		public enum TemplateFormats : byte
		{
			JALMEDOR = 1,
			RAW = 2
		}
		public enum ImageFormats : int
		{
			JALMEDOR	= 1,
			RAW		= 2,
			BMP		= 3,
			PGM		= 4
		}
		public enum PixelFormat : byte
		{
			GRAY8 = 1,
		}
		/// <summary>
		/// Order matters: CallbackHandler.ThreadProc forwards only statuses below MOVE_UP_RIGHT to
		/// the user callback, so inserting or renumbering members changes which statuses reach it.
		/// </summary>
		public enum CallbackStatus : uint
		{
			CHECK_CANCEL = 0x00000000,
			MOVE_UP = 0x00000001,
			MOVE_DOWN = 0x00000002,
			MOVE_LEFT = 0x00000003,
			MOVE_RIGHT = 0x00000004,
			TURN_LEFT = 0x00000005,
			TURN_RIGHT = 0x00000006,
			PRESS_HARDER = 0x00000007,
			PLACE_FINGER = 0x00000008,
			REPLACE_FINGER = 0x00000009,
			REMOVE_FINGER = 0x0000000A,
			SCANNING_FINGER = 0x0000000B,
			ANALYSING_FINGER = 0x0000000C,
			MOVE_UP_RIGHT = 0x0000000D,
			MOVE_UP_LEFT = 0x0000000E,
			MOVE_DOWN_RIGHT = 0x0000000F,
			MOVE_DOWN_LEFT = 0x00000010,
			STATUS_DONE = 0x00000011
		}
	#endregion
	
	#region Constants
		/// <summary>
		/// Library name shared by CallbackHandler's event and callback-record imports.
		/// </summary>
		private const string EB_DLL_PATH = "EbCallbacks.dll";
	
		/// <summary>
		/// Written into the first four bytes of the DeviceInfo buffer before EB_GetDeviceInfos
		/// fills it.
		/// </summary>
		public const int DEVICEINFO_VERSION = 0x01;
		
		public const int DEVICEINFO_NAME_LEN = 63;
		
		public const int MAX_TEMPLATE_SIZE = 3600;
		public const int MAX_IMAGE_SIZE	= 100000;

		public const byte IMAGE_VERSION	= 0x01;
		/// <summary>
		/// Written as the version byte by Template.FromData.
		/// </summary>
		public const int TEMPLATE_VERSION = 0x01;

		public const int CALLBACKINFO_VERSION = 0x0002;
	#endregion
	
	#region DLL Entry Points
		#region Device
		/// <summary>
		/// Device entry points return counts or indexes as plain ints; only the EB_SelectDevice and
		/// EB_GetDeviceInfos results are cast to ReturnValues by the wrappers.
		/// </summary>
		[DllImport("EasyBiometry.dll",EntryPoint="EB_GetNumDevices")]
		private static extern
		int EB_GetNumDevices();
	
		[DllImport("EasyBiometry.dll",EntryPoint="EB_GetSelectedDevice")]
		private static extern 
		int EB_GetSelectedDevice();
	
		[DllImport("EasyBiometry.dll",EntryPoint="EB_SelectDevice")]
		private static extern 
		int EB_SelectDevice(int i_DeviceNumber);
	
		[DllImport("EasyBiometry.dll",EntryPoint="EB_GetDeviceInfos")]
		private static extern 
		int EB_GetDeviceInfos(IntPtr io_DeviceInfoPtr, int i_DeviceNumber);
		#endregion

		#region Biometry
		/// <summary>
		/// The EBC_ entry points take no delegate; progress reaches managed code only through the
		/// events and callback record that CallbackHandler services, so each wrapper starts a
		/// handler before calling them.
		/// </summary>
		[DllImport("EBCallbacks.dll", EntryPoint="EBC_CaptureTemplate")]
		private static extern
		int EBC_CaptureTemplate(ref IntPtr o_Template, uint i_ID, uint i_UserData);

		[DllImport("EBCallbacks.dll" ,EntryPoint="EBC_EnrollTemplate")]
		private static extern
		int EBC_EnrollTemplate(ref IntPtr o_Template, uint i_ID, uint i_UserData);

		[DllImport("EBCallbacks.dll",EntryPoint="EBC_VerifyTemplate")]
		private static extern
		int EBC_VerifyTemplate(IntPtr i_Template, uint i_UserData);

		[DllImport("EBCallbacks.dll", EntryPoint="EBC_EnrollImage")]
		private static extern
		int EBC_EnrollImage(ref IntPtr o_Image, uint i_ID, uint i_UserData);

		/// <summary>
		/// Takes the two native template pointers held in Template.m_TemplatePtr.
		/// </summary>
		[DllImport("EasyBiometry.dll",EntryPoint="EB_VerifyMatchTemplate")]
		private static extern
		int EB_VerifyMatchTemplate(IntPtr i_Template1, IntPtr i_Template2);

		[DllImport("EasyBiometry.dll",EntryPoint="EB_FreeTemplate")]
		private static extern
		int EB_FreeTemplate(IntPtr i_Template);
		#endregion

		#region Image
		[DllImport("EasyBiometry.dll",EntryPoint="EB_CaptureImage")]
		private static extern
		int EB_CaptureImage(ref IntPtr o_Image);

		[DllImport("EasyBiometry.dll",EntryPoint="EB_FreeImage")]
		private static extern
		int EB_FreeImage(IntPtr i_Image);
		#endregion

		#region Files
		/// <summary>
		/// Filenames are passed as raw pointers built by AnsiStringPtr, so each wrapper allocates
		/// and frees the unmanaged copy around the call.
		/// </summary>
		[DllImport("EasyBiometry.dll",EntryPoint="EB_LoadTemplate")]
		private static extern
		int EB_LoadTemplate(IntPtr i_Filename, ref IntPtr o_Template);

		[DllImport("EasyBiometry.dll",EntryPoint="EB_SaveTemplate")]
		private static extern
		int EB_SaveTemplate(IntPtr i_Filename, IntPtr i_Template, int i_Format);

		[DllImport("EasyBiometry.dll",EntryPoint="EB_LoadImage")]
		private static extern
		int EB_LoadImage(IntPtr i_Filename, ref IntPtr o_Image);

		[DllImport("EasyBiometry.dll",EntryPoint="EB_SaveImage")]
		private static extern
		int EB_SaveImage(IntPtr i_Filename, IntPtr i_Image, int i_Format);
		#endregion

		#region Utilities
		/// <summary>
		/// The message functions write into a caller-supplied buffer; the wrappers pass a LangId of
		/// 0 and a size one less than the allocation.
		/// </summary>
		[DllImport("EasyBiometry.dll", EntryPoint="EB_GetErrorMessageW")]
		private static extern
		int EB_GetErrorMessageW(int Error, uint LangId, IntPtr Buffer, uint BufferSize);

		[DllImport("EasyBiometry.dll", EntryPoint="EB_GetStatusMessageW")]
		private static extern
		int EB_GetStatusMessageW(uint Status, uint LangId, IntPtr Buffer, uint BufferSize);

		[DllImport("EasyBiometry.dll", EntryPoint="EB_GetBioIdentifierNameW")]
		private static extern
		int EB_GetBioIdentifierNameW(uint BioType, uint BioID, uint LangId, IntPtr Buffer, uint BufferSize);
		#endregion
	#endregion
	
	#region Wrapped DLL Calls
		public static
		int GetNumDevices()
		{
			return EB_GetNumDevices();
		}

		public static
		int GetSelectedDevice()
		{
			return EB_GetSelectedDevice();
		}
		
		public static
		ReturnValues SelectDevice(int i_DeviceNumber)
		{
			return (ReturnValues)EB_SelectDevice(i_DeviceNumber);
		}
		
		public static
		ReturnValues GetDeviceInfos(out DeviceInfo o_Info, int i_DeviceNumber)
		{
			o_Info = null;
			// 144 bytes covers the layout DeviceInfo reads: a 4-byte version, a 128-byte name,
			// then capabilities, type and format at 4 bytes each (4 + 128 + 4 + 4 + 4 = 144).
			IntPtr Ptr = MemoryManager.AllocHeap(144);
			Marshal.WriteInt32(Ptr,0,DEVICEINFO_VERSION);
			ReturnValues Return = (ReturnValues)EB_GetDeviceInfos(Ptr,i_DeviceNumber);
			// On success the buffer's ownership passes to DeviceInfo, which frees it on Dispose;
			// on failure it is freed here and o_Info stays null.
			if(Return == ReturnValues.OK)
			{
				o_Info = new DeviceInfo(Ptr);
			}
			else
			{
				MemoryManager.FreeHeap(Ptr);
			}
			return Return;
		}

		/// <summary>
		/// o_Template is created even when the native call fails; its pointer stays IntPtr.Zero
		/// unless the native side set it, and Dispose skips a zero pointer.
		/// </summary>
		public static
		ReturnValues CaptureTemplate(out Template o_Template, FingerIDs i_ID, EasyBiometryCallback i_Callback, uint i_UserData)
		{
			o_Template = null;
			if(i_Callback == null)
				return ReturnValues.BAD_PARAMETERS;
			
			// The handler is created before the native call so its thread is already waiting on
			// the begin event when the native side raises status.
			CallbackHandler Handler = new CallbackHandler();
			Handler.m_Callback = i_Callback;
			ReturnValues Return;

			IntPtr Ptr = IntPtr.Zero;
			Return = (ReturnValues)EBC_CaptureTemplate(ref Ptr, (uint)i_ID, i_UserData);
			o_Template = new Template(Ptr);

			// Terminate joins the handler thread, which calls FreeCallbacks on exit, so the native
			// callback state is released before the result is returned.
			Handler.Terminate();
			return Return;
		}

		/// <summary>
		/// Same flow as CaptureTemplate but through EBC_EnrollTemplate; a null callback returns
		/// BAD_PARAMETERS before any handler is started or native call made.
		/// </summary>
		public static
		ReturnValues EnrollTemplate(out Template o_Template, FingerIDs i_ID, EasyBiometryCallback i_Callback, uint i_UserData)
		{
			o_Template = null;
			if(i_Callback == null)
				return ReturnValues.BAD_PARAMETERS;
			
			CallbackHandler Handler = new CallbackHandler();
			Handler.m_Callback = i_Callback;
			ReturnValues Return;

			IntPtr Ptr = IntPtr.Zero;
			Return = (ReturnValues)EBC_EnrollTemplate(ref Ptr, (uint)i_ID, i_UserData);
			o_Template = new Template(Ptr);

			Handler.Terminate();
			return Return;
		}

		/// <summary>
		/// Passes the existing template's native pointer and creates no output object, so the
		/// result code alone reports the outcome.
		/// </summary>
		public static
		ReturnValues VerifyTemplate(Template i_Template, EasyBiometryCallback i_Callback, uint i_UserData)
		{
			if(i_Template == null || i_Callback == null)
				return ReturnValues.BAD_PARAMETERS;
			
			CallbackHandler Handler = new CallbackHandler();
			Handler.m_Callback = i_Callback;
			ReturnValues Return;
			
			Return = (ReturnValues)EBC_VerifyTemplate(i_Template.m_TemplatePtr, i_UserData);
		
			Handler.Terminate();
		
			return Return;
		}

		/// <summary>
		/// Same flow as CaptureTemplate, wrapping the result in an Image, which frees it with
		/// EB_FreeImage on Dispose.
		/// </summary>
		public static
		ReturnValues EnrollImage(out Image o_Image, FingerIDs i_ID, EasyBiometryCallback i_Callback, uint i_UserData)
		{
			o_Image = null;
			if(i_Callback == null)
				return ReturnValues.BAD_PARAMETERS;
			
			CallbackHandler Handler = new CallbackHandler();
			Handler.m_Callback = i_Callback;
			ReturnValues Return;

			IntPtr Ptr = IntPtr.Zero;
			Return = (ReturnValues)EBC_EnrollImage(ref Ptr, (uint)i_ID, i_UserData);
			o_Image = new Image(Ptr);

			Handler.Terminate();
			return Return;
		}

		/// <summary>
		/// No callback or handler is involved; the comparison runs on two templates already in
		/// memory.
		/// </summary>
		public static
		ReturnValues VerifyMatchTemplate(Template i_Template1, Template i_Template2)
		{
			if(i_Template1 == null || i_Template2 == null)
				return ReturnValues.BAD_PARAMETERS;
			return (ReturnValues)EB_VerifyMatchTemplate(i_Template1.m_TemplatePtr, i_Template2.m_TemplatePtr);
		}

		/// <summary>
		/// Runs without a callback handler; o_Image is created even on failure, wrapping whatever
		/// pointer the native call left, which is IntPtr.Zero if untouched.
		/// </summary>
		public static
		ReturnValues CaptureImage(out Image o_Image)
		{
			IntPtr Ptr = IntPtr.Zero;
			ReturnValues Return = (ReturnValues)EB_CaptureImage(ref Ptr);
			o_Image = new Image(Ptr);
			return Return;
		}

		public static
		ReturnValues LoadTemplate(string i_Filename, out Template o_Template)
		{
			o_Template = null;
			if(i_Filename == null)
				return ReturnValues.BAD_PARAMETERS;

			IntPtr Ptr = IntPtr.Zero;
			// The ANSI copy lives only for the call; Free runs after the template is wrapped, and
			// the template pointer itself then belongs to the Template object.
			AnsiStringPtr Filename = new AnsiStringPtr(i_Filename);
			ReturnValues Return = (ReturnValues)EB_LoadTemplate(Filename.Pointer, ref Ptr);
			o_Template = new Template(Ptr);
			Filename.Free();
			return Return;
		}

		public static
		ReturnValues SaveTemplate(string i_Filename, Template i_Template, TemplateFormats i_Format)
		{
			if(i_Filename == null || i_Template == null)
				return ReturnValues.BAD_PARAMETERS;

			AnsiStringPtr Filename = new AnsiStringPtr(i_Filename);
			// TemplateFormats is a byte enum, widened to int for the native format argument.
			ReturnValues Return = (ReturnValues)EB_SaveTemplate(Filename.Pointer, i_Template.m_TemplatePtr, (byte)i_Format);
			Filename.Free();
			return Return;
		}

		public static
		ReturnValues LoadImage(string i_Filename, out Image o_Image)
		{
			o_Image = null;
			if(i_Filename == null)
				return ReturnValues.BAD_PARAMETERS;

			IntPtr Ptr = IntPtr.Zero;
			AnsiStringPtr Filename = new AnsiStringPtr(i_Filename);
			ReturnValues Return = (ReturnValues)EB_LoadImage(Filename.Pointer, ref Ptr);
			o_Image = new Image(Ptr);
			Filename.Free();
			return Return;
		}

		public static
		ReturnValues SaveImage(string i_Filename, Image i_Image, ImageFormats i_Format)
		{
			if(i_Filename == null || i_Image == null)
				return ReturnValues.BAD_PARAMETERS;

			AnsiStringPtr Filename = new AnsiStringPtr(i_Filename);
			ReturnValues Return = (ReturnValues)EB_SaveImage(Filename.Pointer, i_Image.m_ImagePtr, (int)i_Format);
			Filename.Free();
			return Return;
		}

		public static
		ReturnValues GetErrorMessage(ReturnValues i_Error, out string o_Message)
		{
			// o_Message is filled from the buffer whatever the native call returns, so the return
			// value tells whether the text is meaningful.
			o_Message = null;
			UnicodeStringPtr Message = new UnicodeStringPtr(1000);
			ReturnValues Return = (ReturnValues)EB_GetErrorMessageW((int)i_Error, 0, Message.Pointer, 1000-1);
			o_Message = Message.ToString();
			Message.Free();
			return Return;
		}

		public static
		ReturnValues GetStatusMessage(CallbackStatus i_Status, out string o_Message)
		{
			o_Message = null;
			UnicodeStringPtr Message = new UnicodeStringPtr(1000);
			ReturnValues Return = (ReturnValues)EB_GetStatusMessageW((uint)i_Status, 0, Message.Pointer, 1000-1);
			o_Message = Message.ToString();
			Message.Free();
			return Return;
		}

		public static
		ReturnValues GetBioIdentifierName(DeviceTypes i_BioType, FingerIDs i_BioID, out string o_Name)
		{
			o_Name = null;
			UnicodeStringPtr Name = new UnicodeStringPtr(1000);
			// i_BioID goes through a byte cast into the uint parameter, while i_BioType is passed
			// as a full uint.
			ReturnValues Return = (ReturnValues)EB_GetBioIdentifierNameW((uint)i_BioType, (byte)i_BioID, 0, Name.Pointer, 1000-1);
			o_Name = Name.ToString();
			Name.Free();
			return Return;
		}
	#endregion
	
	#region Classes
		/// <summary>
		/// Wraps a native image block with a fixed header: 4-byte total size at 0, version byte at
		/// 4, pixel format byte at 5, 16-bit width, height, horizontal and vertical DPI at 6, 8, 10
		/// and 12, 4-byte data size at 14, pixel data from byte 18.
		/// </summary>
		public sealed class Image : IDisposable
		{
			private const int m_SizeIndex = 0;
			private const int m_VersionIndex = 4;
			private const int m_PixelFormatIndex = 5;
			private const int m_WidthIndex = 6;
			private const int m_HeightIndex = 8;
			private const int m_HorizDPIIndex = 10;
			private const int m_VertDPIIndex = 12;
			private const int m_DataSizeIndex = 14;
			private const int m_ImageDataIndex = 18;

			private bool m_Disposed = false;
			internal IntPtr m_ImagePtr = IntPtr.Zero;
			/// <summary>
			/// True when FromByteArray allocated the block, which selects MemoryManager.FreeHeap
			/// instead of EB_FreeImage at disposal.
			/// </summary>
			private bool m_PtrFromArray = false;
			private byte[] m_ImageData = null;
			
			#region Constructor
			internal Image(IntPtr ImagePtr)
			{
				m_ImagePtr = ImagePtr;
			}
			#endregion

			#region Destructor
			/// <summary>
			/// The finalizer and Dispose both pass the current m_Disposed flag, so whichever runs
			/// second skips the free; finalization is not suppressed, so the finalizer still runs
			/// later but does nothing.
			/// </summary>
			~Image()
			{
				Dispose(m_Disposed);
			}
			#endregion

			#region Disposer
			public void Dispose()
			{
				Dispose(m_Disposed);
			}
			/// <summary>
			/// Frees the block with the allocator that produced it, zeroes the pointer and drops
			/// the cached Data copy; m_Disposed is set in both branches.
			/// </summary>
			private void Dispose(bool AlreadyDisposed)
			{
				if(!AlreadyDisposed)
				{
					m_ImageData = null;
					if(m_ImagePtr != IntPtr.Zero)
					{
						if(!m_PtrFromArray)
						{
							EasyBiometry.EB_FreeImage(m_ImagePtr);
						}
						else
						{
							MemoryManager.FreeHeap(m_ImagePtr);
						}
						m_ImagePtr = IntPtr.Zero;
					}
				}
				m_Disposed = true;
			}
			#endregion

			#region Public Methods
			/// <summary>
			/// Copies the array byte by byte into a new heap block of the same length; the array
			/// must already hold the full header, since the properties read offsets 0 to 17
			/// directly.
			/// </summary>
			public static
			Image FromByteArray(byte[] ImageData)
			{
				IntPtr ImagePtr = MemoryManager.AllocHeap(ImageData.Length);
				for (int i = 0; i < ImageData.Length; i++)
				{
					Marshal.WriteByte(ImagePtr, i, ImageData[i]);
				}
				Image o_Image = new Image(ImagePtr);
				o_Image.m_PtrFromArray = true;
				return o_Image;
			}

			/// <summary>
			/// Copies Size bytes from offset 0, so the header's size field decides the length; a
			/// block made by FromByteArray round-trips when that field equals the original array
			/// length.
			/// </summary>
			public byte[] ToByteArray()
			{
				int ImageSize = (int)Size;
				byte[] o_Image = new byte[ImageSize];
				for (int i = 0; i < ImageSize; i++)
				{
					o_Image[i] = Marshal.ReadByte(m_ImagePtr, i);
				}
				return o_Image;
			}
			#endregion

			#region Properties
			public uint Size
			{
				get
				{
					// Header properties read the native block on every access rather than caching,
					// so they reflect its current contents.
					return (uint)Marshal.ReadInt32(m_ImagePtr, m_SizeIndex);
				}
			}
			public byte Version
			{
				get
				{
					return Marshal.ReadByte(m_ImagePtr, m_VersionIndex);
				}
			}
			public PixelFormat PixelFormat
			{
				get
				{
					return (PixelFormat)Marshal.ReadByte(m_ImagePtr, m_PixelFormatIndex);
				}
			}
			public short Width
			{
				get
				{
					return Marshal.ReadInt16(m_ImagePtr, m_WidthIndex);
				}
			}
			public short Height
			{
				get
				{
					return Marshal.ReadInt16(m_ImagePtr, m_HeightIndex);
				}
			}
			public short HorizDPI
			{
				get
				{
					return Marshal.ReadInt16(m_ImagePtr, m_HorizDPIIndex);
				}
			}
			public short VertDPI
			{
				get
				{
					return Marshal.ReadInt16(m_ImagePtr, m_VertDPIIndex);
				}
			}
			public uint DataSize
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_ImagePtr, m_DataSizeIndex);
				}
			}
			public IntPtr DataPtr
			{
				get
				{
					// Points at offset 18, the first pixel byte, inside the same native block, so
					// it is usable only until the Image is disposed.
					return new IntPtr(m_ImagePtr.ToInt32() + m_ImageDataIndex);
				}
			}
			public byte[] Data
			{
				get
				{
					// Reads DataSize bytes from offset 18 on first access and caches them; if
					// DataSize is 0 the result is null and the read is retried next time. The same
					// array is returned on each access, so a caller's edits show up in later reads
					// but never reach the native block.
					if(m_ImageData == null)
					{
						int ImageDataSize = (int)DataSize;
						if(ImageDataSize > 0)
						{
							m_ImageData = new byte[ImageDataSize];
							for (int i = 0; i < ImageDataSize; i++)
							{
								m_ImageData[i] = Marshal.ReadByte(m_ImagePtr, (m_ImageDataIndex+i));
							}
						}
					}
					return m_ImageData;
				}
			}
			#endregion
		}

		/// <summary>
		/// Uses the same ownership scheme as Image over a 12-byte header: 4-byte total size, then
		/// version, device type, format and finger ID bytes at offsets 4 to 7, a 4-byte data size
		/// at 8, and data from 12.
		/// </summary>
		public sealed class Template
		{
			private const int m_SizeIndex = 0;
			private const int m_VersionIndex = 4;
			private const int m_TypeIndex = 5;
			private const int m_FormatIndex = 6;
			private const int m_IDIndex = 7;
			private const int m_DataSizeIndex = 8;
			private const int m_DataIndex = 12;

			private bool m_Disposed = false;
			internal IntPtr m_TemplatePtr = IntPtr.Zero;
			private bool m_PtrFromArray = false;
			private byte[] m_TemplateData = null;

			#region Constructor
			internal Template(IntPtr TemplatePtr)
			{
				m_TemplatePtr = TemplatePtr;
			}
			#endregion

			#region Destructor
			~Template()
			{
				Dispose(m_Disposed);
			}
			#endregion

			#region Disposer
			public void Dispose()
			{
				Dispose(m_Disposed);
			}
			private void Dispose(bool AlreadyDisposed)
			{
				if(!AlreadyDisposed)
				{
					m_TemplateData = null;
					if(m_TemplatePtr != IntPtr.Zero)
					{
						if(!m_PtrFromArray)
						{
							EasyBiometry.EB_FreeTemplate(m_TemplatePtr);
						}
						else
						{
							MemoryManager.FreeHeap(m_TemplatePtr);
						}
						m_TemplatePtr = IntPtr.Zero;
					}
				}
				m_Disposed = true;
			}
			#endregion

			#region Public Methods
			public static
			Template FromByteArray(byte[] TemplateData)
			{
				IntPtr TemplatePtr = MemoryManager.AllocHeap(TemplateData.Length);
				for (int i = 0; i < TemplateData.Length; i++)
				{
					Marshal.WriteByte(TemplatePtr, i, TemplateData[i]);
				}
				Template o_Template = new Template(TemplatePtr);
				o_Template.m_PtrFromArray = true;
				return o_Template;
			}

			public static
			Template FromData(DeviceTypes i_Type, BioFormats i_Format, FingerIDs i_ID, byte[] i_Data)
			{
				// Builds the header little-endian byte by byte. For example, 100 data bytes give a
				// size of 12 + 100 = 112, written as 0x70 0x00 0x00 0x00. Next come version 1 and
				// the type, format and ID bytes, then 100 as 0x64 0x00 0x00 0x00, then the data
				// itself.
				uint size = (uint)(m_DataIndex + i_Data.Length);
				ArrayList ltemplate = new ArrayList();
				ltemplate.Add((byte)(size));
				ltemplate.Add((byte)(size >> 8));
				ltemplate.Add((byte)(size >> 16));
				ltemplate.Add((byte)(size >> 24));
				ltemplate.Add((byte)TEMPLATE_VERSION);
				ltemplate.Add((byte)i_Type);
				ltemplate.Add((byte)i_Format);
				ltemplate.Add((byte)i_ID);
				ltemplate.Add((byte)i_Data.Length);
				ltemplate.Add((byte)(i_Data.Length >> 8));
				ltemplate.Add((byte)(i_Data.Length >> 16));
				ltemplate.Add((byte)(i_Data.Length >> 24));
				for (int i = 0; i < i_Data.Length; i++)
				{
					ltemplate.Add(i_Data[i]);
				}
				// The ArrayList holds boxed bytes, so ToArray(typeof(byte)) is needed to get a
				// byte[]; FromByteArray copies it into heap memory that the returned Template
				// owns.
				return Template.FromByteArray((byte[])ltemplate.ToArray(typeof(byte)));
			}

			public byte[] ToByteArray()
			{
				int TemplateSize = (int)Size;
				byte[] o_Template = new byte[TemplateSize];
				for (int i = 0; i < TemplateSize; i++)
				{
					o_Template[i] = Marshal.ReadByte(m_TemplatePtr, i);
				}
				return o_Template;
			}
			#endregion

			#region Properties
			public uint Size
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_TemplatePtr, m_SizeIndex);
				}
			}
			public byte Version
			{
				get
				{
					return Marshal.ReadByte(m_TemplatePtr, m_VersionIndex);
				}
			}
			public DeviceTypes Type
			{
				get
				{
					return (DeviceTypes)(Marshal.ReadByte(m_TemplatePtr, m_TypeIndex));
				}
			}
			public BioFormats Format
			{
				get
				{
					return (BioFormats)(Marshal.ReadByte(m_TemplatePtr, m_FormatIndex));
				}
			}
			public FingerIDs ID
			{
				get
				{
					return (FingerIDs)(Marshal.ReadByte(m_TemplatePtr, m_IDIndex));
				}
			}
			public uint DataSize
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_TemplatePtr, m_DataSizeIndex);
				}
			}
			public byte[] Data
			{
				get
				{
					// Caches the same way as Image.Data, starting at offset 12, and returns null
					// when DataSize is 0.
					if(m_TemplateData == null)
					{
						int TemplateDataSize = (int)DataSize;
						if(TemplateDataSize > 0)
						{
							m_TemplateData = new byte[TemplateDataSize];
							for (int i = 0; i < TemplateDataSize; i++)
							{
								m_TemplateData[i] = Marshal.ReadByte(m_TemplatePtr, (m_DataIndex+i));
							}
						}
					}
					return m_TemplateData;
				}
			}
			#endregion
		}

		/// <summary>
		/// Owns the 144-byte heap buffer from GetDeviceInfos and frees it with
		/// MemoryManager.FreeHeap. Offsets derive from each other: name at 4, capabilities at 4 +
		/// 128 = 132, type at 136, format at 140.
		/// </summary>
		public sealed class DeviceInfo : IDisposable
		{
			private const int m_VersionIndex = 0;
			private const int m_NameIndex = m_VersionIndex+4;
			private const int m_CapabilitiesIndex = m_NameIndex+(64*2);
			private const int m_TypeIndex = m_CapabilitiesIndex+4;
			private const int m_FormatIndex = m_TypeIndex+4;

			private bool m_Disposed = false;
			private IntPtr m_DeviceInfoPtr = IntPtr.Zero;
			private string m_Name = null;

			#region Constructor
			internal DeviceInfo(IntPtr DeviceInfoPtr)
			{
				m_DeviceInfoPtr = DeviceInfoPtr;
			}
			#endregion

			#region Destructor
			~DeviceInfo()
			{
				Dispose(m_Disposed);
			}
			#endregion

			#region Disposer
			public void Dispose()
			{
				Dispose(m_Disposed);
			}
			private void Dispose(bool AlreadyDisposed)
			{
				if(!AlreadyDisposed)
				{
					if(m_DeviceInfoPtr != IntPtr.Zero)
					{
						MemoryManager.FreeHeap(m_DeviceInfoPtr);
						m_DeviceInfoPtr = IntPtr.Zero;
					}
				}
				m_Disposed = true;
			}
			#endregion

			#region Properties
			public uint Version
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_DeviceInfoPtr, m_VersionIndex);
				}
			}
			public string Name
			{
				get
				{
					if(m_Name == null)
					{
						// Reads the 128 bytes at offset 4 and decodes them as UTF-16, so the name
						// holds at most 64 characters; Encoding.Unicode keeps the trailing null
						// characters in the resulting string, and the value is cached after the
						// first read.
						byte[] name = new byte[64*2];
						for (int i = 0; i < 64*2; i++)
						{
							name[i] = Marshal.ReadByte(m_DeviceInfoPtr, (m_NameIndex+i));
						}
						m_Name = System.Text.Encoding.Unicode.GetString(name, 0, name.Length);
					}
					return m_Name;
				}
			}
			public Capabilities Capabilities
			{
				get
				{
					// Read as a 4-byte integer and reinterpreted as flags, so unlisted bits are
					// kept as they are.
					return (Capabilities)((uint)Marshal.ReadInt32(m_DeviceInfoPtr, m_CapabilitiesIndex));
				}
			}
			public DeviceTypes Type
			{
				get
				{
					return (DeviceTypes)((uint)Marshal.ReadInt32(m_DeviceInfoPtr, m_TypeIndex));
				}
			}
			public BioFormats Format
			{
				get
				{
					return (BioFormats)((uint)Marshal.ReadInt32(m_DeviceInfoPtr, m_FormatIndex));
				}
			}
			#endregion
		}
		
		#region Callback
		/// <summary>
		/// Invoked on the handler's thread while its lock is held, not on the thread that started
		/// the capture; the int it returns is passed to the native side through
		/// SetCallbackReturnValue.
		/// </summary>
		public delegate int EasyBiometryCallback(CallbackInfo i_Info);
		
		public sealed class CallbackInfo : IDisposable
		{
			/// <summary>
			/// Views the native callback record as seven 4-byte fields: version 0, user data 4,
			/// type 8, finger ID 12, status 16, bitmap info pointer 20, bitmap bits pointer 24.
			/// m_StatusIndex is internal so ThreadProc can read the status before building this
			/// object.
			/// </summary>
			private const int m_VersionIndex = 0;
			private const int m_UserDataIndex = m_VersionIndex+4;
			private const int m_TypeIndex = m_UserDataIndex+4;
			private const int m_IDIndex = m_TypeIndex+4;
			internal const int m_StatusIndex = m_IDIndex+4;
			private const int m_BitmapInfoIndex = m_StatusIndex+4;
			private const int m_BitmapBitsIndex = m_BitmapInfoIndex+4;

			#region Constructor
			internal CallbackInfo(IntPtr CallbackInfoPtr)
			{
				m_CallbackInfoPtr = CallbackInfoPtr;
			}
			#endregion

			#region Destructor
			~CallbackInfo()
			{
				Dispose(m_Disposed);
			}
			#endregion

			#region Disposer
			public void Dispose()
			{
				Dispose(m_Disposed);
			}
			/// <summary>
			/// Only drops the pointer: the record comes from GetCallbackInfo and is not freed here,
			/// and the cached bitmaps are left untouched.
			/// </summary>
			private void Dispose(bool AlreadyDisposed)
			{
				if(!AlreadyDisposed)
				{
					m_CallbackInfoPtr = IntPtr.Zero;
				}
				m_Disposed = true;
			}
			#endregion
			
			#region Properties
			public uint Version
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_CallbackInfoPtr, m_VersionIndex);
				}
			}
			public uint UserData
			{
				get
				{
					return (uint)Marshal.ReadInt32(m_CallbackInfoPtr, m_UserDataIndex);
				}
			}
			public DeviceTypes Type
			{
				get
				{
					return (DeviceTypes)Marshal.ReadInt32(m_CallbackInfoPtr, m_TypeIndex);
				}
			}
			public FingerIDs ID
			{
				get
				{
					return (FingerIDs)Marshal.ReadInt32(m_CallbackInfoPtr, m_IDIndex);
				}
			}
			public CallbackStatus Status
			{
				get
				{
					return (CallbackStatus)((uint)Marshal.ReadInt32(m_CallbackInfoPtr, m_StatusIndex));
				}
			}
			public Bitmap Bitmap
			{
				get
				{
					// Built once from the record's two pointers, which must both be non-zero, with
					// a width of 1 to 1023 and a height of 1 to 767, otherwise the result is null.
					// An exception also leaves null, so the next access tries again; a success is
					// cached.
					if(m_Bitmap == null)
					{
						try
						{
							IntPtr BitmapInfoPtr = (IntPtr)Marshal.ReadInt32(m_CallbackInfoPtr, m_BitmapInfoIndex);
							IntPtr BitmapBitsPtr = (IntPtr)Marshal.ReadInt32(m_CallbackInfoPtr, m_BitmapBitsIndex);
							if(BitmapInfoPtr != IntPtr.Zero && BitmapBitsPtr != IntPtr.Zero)
							{
								// Width and height are read from offsets 4 and 8 of the structure
								// the info pointer references.
								int width = Marshal.ReadInt32(BitmapInfoPtr, 4);
								int height = Marshal.ReadInt32(BitmapInfoPtr, 8);
								if(width > 0 && width < 1024 && height > 0 && height < 768)
								{
									Stream bitmapStream = BitmapStream.Get8BitBitmapStream(width, height, BitmapBitsPtr);
									m_Bitmap = new Bitmap(bitmapStream);
									bitmapStream.Close();
								}
							}
						}
						catch(System.Exception)
						{
							m_Bitmap = null;
						}
					}
					return m_Bitmap;
				}
			}
			public Bitmap RotatedBitmap
			{
				get
				{
					// Uses the same checks and caching as Bitmap, but builds the stream with
					// GetRotated8BitBitmapStream and keeps its own cache, so each view is built at
					// most once.
					if(m_RotatedBitmap == null)
					{
						try
						{
							IntPtr BitmapInfoPtr = (IntPtr)Marshal.ReadInt32(m_CallbackInfoPtr, m_BitmapInfoIndex);
							IntPtr BitmapBitsPtr = (IntPtr)Marshal.ReadInt32(m_CallbackInfoPtr, m_BitmapBitsIndex);
							if(BitmapInfoPtr != IntPtr.Zero && BitmapBitsPtr != IntPtr.Zero)
							{
								int width = Marshal.ReadInt32(BitmapInfoPtr, 4);
								int height = Marshal.ReadInt32(BitmapInfoPtr, 8);
								if(width > 0 && width < 1024 && height > 0 && height < 768)
								{
									Stream bitmapStream = BitmapStream.GetRotated8BitBitmapStream(width, height, BitmapBitsPtr);
									m_RotatedBitmap = new Bitmap(bitmapStream);
									bitmapStream.Close();
								}
							}
						}
						catch(System.Exception)
						{
							m_RotatedBitmap = null;
						}
					}
					return m_RotatedBitmap;
				}
			}
			#endregion

			#region Private Member Variables
			private bool m_Disposed = false;
			private IntPtr m_CallbackInfoPtr = IntPtr.Zero;
			private Bitmap m_Bitmap = null;
			private Bitmap m_RotatedBitmap = null;
			#endregion
		}

		/// <summary>
		/// One instance per wrapped native call: the constructor sets up native callback state,
		/// fetches the begin and end event handles and starts ThreadProc, and the wrapper calls
		/// Terminate after the native call returns.
		/// </summary>
		internal class CallbackHandler
		{
			/// <summary>
			/// Failure value compared against WaitForEvent's result.
			/// </summary>
			private const uint m_WaitFailed = 0xFFFFFFFF;

			#region Constructor
			public CallbackHandler()
			{
				// InitCallbacks runs before the event handles are fetched, and the thread starts
				// last, after both handles are stored in the static fields ThreadProc reads.
				InitCallbacks();
			    m_BeginCallbackEvent = GetCallbackEvent();
			    m_EndCallbackEvent = GetEndCallbackEvent();
			    m_Thread = new Thread(new ThreadStart(ThreadProc));
			    m_Thread.Start();
			}
			#endregion

			#region Public Method
			#region Terminator
			/// <summary>
			/// Clears m_Run under the lock and then wakes the waiting thread through the begin
			/// event so the loop can see the flag and exit, calling FreeCallbacks on the way out;
			/// returns only once the thread has ended, so a later handler's events are not freed.
			/// </summary>
			public void Terminate()
			{
				lock(this)
				{
					m_Run = false;
					SignalEvent(m_BeginCallbackEvent);
				}
				m_Thread.Join();
			}
			#endregion
			#endregion

			#region Private Method
			#region Thread Entry
			private void ThreadProc()
			{
				// Each pass waits on the begin event, dispatches one record under the lock, then
				// rereads m_Run under the same lock. Terminate's signal on the begin event wakes
				// the wait, so the loop sees the cleared flag and exits.
				bool run = true;
				while(run)
				{
					// WaitForEvent returns m_WaitFailed (0xFFFFFFFF) on failure; in that case the
					// loop skips dispatch and only rechecks m_Run.
					if(WaitForEvent(m_BeginCallbackEvent) != m_WaitFailed)
					{
						lock(this)
						{
							if(m_Callback != null && m_Run)
							{
								IntPtr callbackInfoPtr = GetCallbackInfo();
								if(callbackInfoPtr != IntPtr.Zero)
								{
									int status = Marshal.ReadInt32(callbackInfoPtr, CallbackInfo.m_StatusIndex);
									// Only statuses from CHECK_CANCEL up to
									// ANALYSING_FINGER reach the user callback;
									// MOVE_UP_RIGHT and higher, including STATUS_DONE, are
									// answered with 0 without calling it.
									if(status >= (int)CallbackStatus.CHECK_CANCEL && status < (int)CallbackStatus.MOVE_UP_RIGHT)
									{
										int userReturn = m_Callback(new EasyBiometry.CallbackInfo(callbackInfoPtr));
										SetCallbackReturnValue(userReturn);
									}
									else
									{
										SetCallbackReturnValue(0);
									}
								}
							// Signalled on each wake-up that passes the check above; after
							// Terminate the begin event is signalled but the end event is not.
							SignalEvent(m_EndCallbackEvent);
							}
						}
					}
					lock(this)
					{
						// Reading m_Run under the lock pairs with Terminate's write, so the
						// cleared flag is seen once Terminate releases the lock.
						run = m_Run;
					}
				}
			    FreeCallbacks();
			}
			#endregion
			#endregion

			#region Private Member Variables
			/// <summary>
			/// Static, so each new handler's constructor overwrites them; a thread reads whatever
			/// values are current, not the ones stored when its handler was created.
			/// </summary>
			private static IntPtr m_BeginCallbackEvent = IntPtr.Zero; 
			private static IntPtr m_EndCallbackEvent = IntPtr.Zero; 

			private Thread m_Thread = null;
			/// <summary>
			/// Set by the wrapper right after construction; until then a wake-up neither dispatches
			/// nor signals the end event, because the null check guards both.
			/// </summary>
			public EasyBiometryCallback m_Callback = null;
			
			#region Macros
			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="SignalEvent")]
			private static extern int
			SignalEvent(IntPtr hEvent);

			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="WaitForEvent")]
			private static extern uint
			WaitForEvent(IntPtr Handle);
			#endregion
			
			#region Init/Free
			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="InitCallbacks")]
			private static extern void
			InitCallbacks();

			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="FreeCallbacks")]
			private static extern void
			FreeCallbacks();
			#endregion
			
			#region Access
			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="GetCallbackEvent")]
			private static extern IntPtr
			GetCallbackEvent();

			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="GetEndCallbackEvent")]
			private static extern IntPtr
			GetEndCallbackEvent();

			/// <summary>
			/// Returns the current native record or IntPtr.Zero; on zero, ThreadProc sets no return
			/// value but still signals the end event.
			/// </summary>
			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="GetCallbackInfo")]
			private static extern IntPtr
			GetCallbackInfo();

			[DllImport(EasyBiometry.EB_DLL_PATH, EntryPoint="SetCallbackReturnValue")]
			private static extern void
			SetCallbackReturnValue(int Value);
			#endregion
			
			/// <summary>
			/// Cleared only by Terminate and read by ThreadProc only under the lock.
			/// </summary>
			bool m_Run = true;
			#endregion
		}
		#endregion
	#endregion
	}
}
