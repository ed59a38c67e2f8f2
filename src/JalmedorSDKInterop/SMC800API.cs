/*
 * Exposes the native SMC800API.dll device functions as static methods that return the native
 * status as ReturnValues and pass results back through out parameters. Calls whose native side
 * fills a record get an unmanaged buffer from MemoryManager.AllocHeap, sized to that record. The
 * pointer goes to the native function, and only on SUCCESS is a Marshal*Out method used to copy
 * the bytes at fixed offsets into a managed class. The buffer is then freed. Scalar calls pass a
 * zeroed ref local and convert the integer that comes back into a UInt32, a Boolean (true only
 * when greater than zero) or an enum.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using Jalmedor.Portability;

namespace Jalmedor.SDKInterop
{
    /// <summary>
    /// Holds no fields, so separate calls share no state and may be made in any order.
    /// </summary>
    public sealed class SMC800API
    {
#pragma warning disable

        #region External functions

        /// <summary>
        /// Except SMC_GetErrorMessageW, each import returns a UInt32 status that the public
        /// wrappers cast straight to ReturnValues. Outputs come back either through ref locals or
        /// through an unmanaged buffer passed as an IntPtr.
        /// </summary>
        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetNumPCBs(ref UInt32 o_pNumPCBs);

        /// <summary>
        /// The native side receives only a pointer and no size, so the allocation in GetPCBInfo
        /// must cover every byte the record occupies.
        /// </summary>
        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetPCBInfo(Int32 i_PCBNumber, IntPtr o_pPCBInfo);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetNumModules(ref UInt32 o_pNumModules);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetModuleInfo(Int32 i_ModuleNumber, IntPtr o_pModuleInfo);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetSysModuleVersion(Int32 i_Module, ref UInt32 o_pVerMaj, ref UInt32 o_pVerMin);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetDeviceConfig(IntPtr o_pDeviceConfig);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetTemperature(ref UInt32 o_pTemperature);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_SetLedState(UInt32 i_Led, Int32 i_StateColor1, Int32 i_StateColor2);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetLastTamper(Int32 i_Whichtamper, IntPtr o_pTamperInfo);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_ResetTamper(Int32 i_Whichtamper);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetPowerLoss(ref Int32 o_pPowerLost);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_ResetPowerLoss();

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_IsModulePresent(Int32 i_Module, ref Int32 o_pIsModulePresent);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_SetRfMode(Int32 i_RfMode);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetRfMode(ref Int32 o_pRfMode);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_SetBacklight(Int32 i_On);

        [DllImport("SMC800API.dll")]
        static extern UInt32 SMC_GetBacklight(ref Int32 o_pBacklight);

        /// <summary>
        /// Unlike the other imports this returns Int32, which GetErrorMessage still casts to
        /// ReturnValues. BufferSize travels with the pointer.
        /// </summary>
        [DllImport("SMC800API.dll")]
        static extern Int32 SMC_GetErrorMessageW(Int32 Error, UInt32 LangId, IntPtr Buffer, UInt32 BufferSize);

        #endregion

        /// <summary>
        /// Private constructor, so the class is reached only through its static members.
        /// </summary>
        private SMC800API()
        {
        }

        #region Structures and enums

        /// <summary>
        /// Sent to native code as Int32 by IsModulePresent but read back from a single byte in
        /// MarshalModuleInfoOut. A member added here must therefore fit 0 to 255 to come back
        /// intact in ModuleInfo.
        /// </summary>
        public enum Modules
        {
            NONE = 0,
            GSM = 1,
            WIFI = 2,
            BIOMETRIC_SENSOR = 3,
            SAM = 4,
            CONTACTLESS_READER = 5,
            BIOMETRIC_ALGO = 6,
            BARCODE_READER = 7,
            BUILTIN = 8,
            MEMORY_EXTENSION = 9,
            CONTACT_READER = 10,
            TAMPER_SWITCHES = 11,
            CAMERA = 12,
            CDMA = 13,
            GENERIC = 14,
            VISUAL_ALGO = 15
        };

        /// <summary>
        /// GetRfMode casts the returned integer into this enum without a range check, so an
        /// unlisted value such as 3 yields an RfModes holding 3 rather than an error.
        /// </summary>
        public enum RfModes
        {
            NONE = 0,
            WIFI = 1,
            GSM = 2
        };
        /// <summary>
        /// ON is 0 and OFF is 1. SetLedState sends these numbers unchanged as Int32, so reordering
        /// the members changes what the device receives.
        /// </summary>
        public enum LedStates
        {
            ON = 0,
            OFF = 1,
            BLINK = 2,
        };

        /// <summary>
        /// Cast to Int32 and passed as the selector to SMC_GetLastTamper and SMC_ResetTamper.
        /// </summary>
        public enum Tampers
        {
            ANTENNA = 0,
            ENCLOSURE = 1
        };

        /// <summary>
        /// Read back from one byte in MarshalPCBInfoOut, so a byte such as 9 becomes an unnamed
        /// PCBType value 9 instead of failing.
        /// </summary>
        public enum PCBType
        {
            NONE = 0,
            MAIN = 1,
            KEYBOARD = 2,
            SIMSAM = 3,
            CONTACT = 4,
            LCD = 5,
            MIFARE = 6,
            ICLASS = 7,
            SWITCHPORTPILE = 8,
        };

        /// <summary>
        /// Backed by uint so native UInt32 results cast directly. Implicit numbering gives
        /// BAD_PARAMETER 1 through CANCELLED_BY_SUSPEND 6, and any other native code survives the
        /// cast as a bare number; for example, 7 prints as "7".
        /// </summary>
        public enum ReturnValues : uint
        {
            SUCCESS = 0,            // Function performed successfully 
            BAD_PARAMETER,          // An input parameter was invalid
            OUT_OF_BOUNDS,
            LED_ERROR,      // An LED error was returned from driver
            BUFFER_TOO_SMALL,       // The buffer passed is too small
            INTERNAL_ERROR,          // An internal error occurred within the SMC800
            CANCELLED_BY_SUSPEND,    // The function was cancelled because the application was suspended

        };

        /// <summary>
        /// Safe struct for communication with HAL library
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class DeviceConfig
        {
            /// <summary>
            /// Decoded from fixed-width ASCII fields of 10, 32 and 16 native bytes.
            /// Encoding.ASCII.GetString does not stop at a zero byte, so any zero padding stays in
            /// the string as '\0' characters.
            /// </summary>
            public string SerialNumber = "";
            public string ManufacturerName = "";
            public string ModelID = "";
            /// <summary>
            /// The 16-bit sizes and MacAddress words are assembled high byte first, while the
            /// hand-built 32-bit fields are assembled low byte first.
            /// </summary>
            public UInt16 SDRAM_Size_Mb;
            public UInt16 NAND_Size_Mb;
            public Int32 HarpID;
            public Byte VerMaj;
            public Byte VerMin;
            /// <summary>
            /// Three 16-bit words hold the six MAC bytes in native memory order, each word high
            /// byte first. The array must keep length 3 because MarshalDeviceConfigOut writes
            /// indexes 0 to 2.
            /// </summary>
            public UInt16[] MacAddress = new UInt16[3];
            public Int32 VendorID;
            public Int32 PlatformID;
            public Int32 ProductID;
            public Byte HardRevision;
            public Byte SoftRevision;
            public UInt32 MemorySize;
            public UInt32 CpuSpeed;
            public UInt16 Flash_Size_Mb;
            public string OEMManufacturerName = "";
            public string OEMModelID = "";
            public string OEMMessage0 = "";
            public string OEMMessage1 = "";
            public Byte OEMConfig;
            /// <summary>
            /// IPAddr and IPMask take the first native byte as their least significant byte.
            /// </summary>
            public UInt32 IPAddr;
            public UInt32 IPMask;
            public UInt32 PartNandPrivSize;
            public UInt32 PartNandOS1Size;
            public UInt32 PartNandOS2Size;
            public Byte AllowActiveSync;
            public Byte Autoboot;
            public Byte DefaultLanguage;
            public Byte TamperMode;
            public Byte SamIntReserved;
            public Byte SamExtReserved;
        }

        /// <summary>
        /// Safe struct for communication with HAL library
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class TamperInfo
        {
            /// <summary>
            /// True only when the native 32-bit flag is greater than zero; zero and negative values
            /// both read as false.
            /// </summary>
            public Boolean Tampered;
            /// <summary>
            /// The six time parts are native 32-bit values reinterpreted as UInt32 with no range
            /// check, read in the order Year, Month, Day, Hour, Minute, Second.
            /// </summary>
            public UInt32 Year;
            public UInt32 Month;
            public UInt32 Day;
            public UInt32 Hour;
            public UInt32 Minute;
            public UInt32 Second;
        }
        [StructLayout(LayoutKind.Sequential)]
        public class ModuleInfo
        {
            /// <summary>
            /// Filled from a single native byte.
            /// </summary>
            public Modules ModuleType;
            public String Manufacturer = "";
            public String SerialNumber = "";
            public String Model = "";
            public Byte ConnectedTo;
            /// <summary>
            /// Exactly seven bytes are copied into this preallocated array by index, so its length
            /// must match that loop.
            /// </summary>
            public Byte[] SpecificConfig = new Byte[7];
        }
        [StructLayout(LayoutKind.Sequential)]
        public class PCBInfo
        {
            public PCBType Type;
            public String Model = "";
            public Byte Revision;
            /// <summary>
            /// No initializer, so it stays null on a new instance until MarshalPCBInfoOut sets it,
            /// unlike Model, which starts empty.
            /// </summary>
            public String Serial;
        }

        #endregion
        #region Marshalling
        /// <summary>
        /// Copies the native device configuration into a managed DeviceConfig by reading field
        /// after field at a running _Offset. Each read advances the offset by its width, so reads
        /// must follow the native order exactly; inserting or reordering one shifts every later
        /// field. The last read sits at offset 236, so the record spans 237 bytes, matching the
        /// allocation in GetDeviceConfig.
        /// </summary>
        private static SMC800API.DeviceConfig MarshalDeviceConfigOut(
                 IntPtr i_DeviceConfigPtr)
        {
            SMC800API.DeviceConfig _Out =
            new SMC800API.DeviceConfig();

            Int32 _Offset = 0;

            // One 32-byte scratch buffer is reused for every string. A shorter field overwrites
            // only the first bytes, which is why ModelID and OEMModelID decode an explicit 16
            // bytes.
            byte[] _Buffer = new byte[32];


            for (Int32 _Index = 0; _Index < 10; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.SerialNumber = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 32; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.ManufacturerName = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 16; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            // Decoding only 16 bytes keeps the ManufacturerName bytes still in buffer positions 16
            // to 31 out of ModelID.
            _Out.ModelID = Encoding.ASCII.GetString(_Buffer, 0, 16);

            UInt16 _Temp;

            Byte _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            Byte _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            // Two bytes are combined high byte first: native bytes 0x01 then 0x02 give 0x01,
            // shifted to 0x0100, OR 0x02 = 0x0102.
            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Out.SDRAM_Size_Mb = _Temp;

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Out.NAND_Size_Mb = _Temp;

            // HarpID is assembled low byte first: the byte read into _TempByte2 precedes
            // _TempByte1. Bytes 0x01 0x02 0x03 0x04 give _Temp = 0x0201, _Tempb34 = 0x0403 and
            // HarpID = 0x04030201.
            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            Byte _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            Byte _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;

            UInt16 _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            // The high word enters the Int32 first and is shifted left 16. When the fourth byte is
            // 0x80 or higher, the kept bit pattern makes the value negative.
            _Out.HarpID = _Tempb34;
            _Out.HarpID <<= 16;
            _Out.HarpID |= _Temp;


            _Out.VerMaj = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.VerMin = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            // Each MAC word is built high byte first like the sizes above, so bytes 0xAB 0xCD
            // become 0xABCD.
            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Out.MacAddress[0] = _Temp;

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Out.MacAddress[1] = _Temp;

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Out.MacAddress[2] = _Temp;

            // VendorID, PlatformID and ProductID repeat HarpID's low-byte-first four-byte
            // assembly, with the same sign behaviour in their Int32 fields.
            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.VendorID = _Tempb34;
            _Out.VendorID <<= 16;
            _Out.VendorID |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.PlatformID = _Tempb34;
            _Out.PlatformID <<= 16;
            _Out.PlatformID |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.ProductID = _Tempb34;
            _Out.ProductID <<= 16;
            _Out.ProductID |= _Temp;

            // The two single-byte revisions bring the offset from 86 to 88 before the native-order
            // reads.
            _Out.HardRevision = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.SoftRevision = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            // MemorySize and CpuSpeed are read with ReadInt32, so they use the platform's native
            // byte order rather than the explicit byte assembly used above.
            _Out.MemorySize = (UInt32)Marshal.ReadInt32(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(UInt32);

            _Out.CpuSpeed = (UInt32)Marshal.ReadInt32(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(UInt32);

            // Like MemorySize and CpuSpeed, this uses the platform's native byte order. The cast
            // keeps the bits, so a stored 0xFFFF comes back as 65535 rather than -1.
            _Out.Flash_Size_Mb =
            (UInt16)Marshal.ReadInt16(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(UInt16);

            // The OEM strings start at offset 98 and span 32, 16, 32 and 32 bytes. OEMModelID
            // decodes only 16 for the same buffer-reuse reason as ModelID.
            for (Int32 _Index = 0; _Index < 32; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }

            _Out.OEMManufacturerName = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 16; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.OEMModelID = Encoding.ASCII.GetString(_Buffer, 0, 16);

            for (Int32 _Index = 0; _Index < 32; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.OEMMessage0 = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 32; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.OEMMessage1 = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            // OEMConfig sits at offset 210 and is followed by five four-byte values assembled low
            // byte first.
            _Out.OEMConfig =
            Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            // IPAddr is UInt32, so the shift cannot go negative. Native bytes 0xC0 0xA8 0x01 0x0A
            // give _Temp 0xA8C0, _Tempb34 0x0A01 and IPAddr 0x0A01A8C0.
            _Out.IPAddr = _Tempb34;
            _Out.IPAddr <<= 16;
            _Out.IPAddr |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.IPMask = _Tempb34;
            _Out.IPMask <<= 16;
            _Out.IPMask |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.PartNandPrivSize = _Tempb34;
            _Out.PartNandPrivSize <<= 16;
            _Out.PartNandPrivSize |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.PartNandOS1Size = _Tempb34;
            _Out.PartNandOS1Size <<= 16;
            _Out.PartNandOS1Size |= _Temp;

            _TempByte2 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByte1 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb3 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _TempByteb4 = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Temp = _TempByte1;
            _Temp <<= 8;
            _Temp |= _TempByte2;
            _Tempb34 = _TempByteb4;
            _Tempb34 <<= 8;
            _Tempb34 |= _TempByteb3;
            _Out.PartNandOS2Size = _Tempb34;
            _Out.PartNandOS2Size <<= 16;
            _Out.PartNandOS2Size |= _Temp;

            // The six closing flags start at offset 231. The offset is not advanced after the
            // final read at 236, which marks the end of the 237-byte record.
            _Out.AllowActiveSync = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.Autoboot = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.DefaultLanguage = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.TamperMode = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.SamIntReserved = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);
            _Offset += sizeof(Byte);

            _Out.SamExtReserved = Marshal.ReadByte(i_DeviceConfigPtr, _Offset);

            return _Out;
        }

        /// <summary>
        /// Reads seven consecutive native 32-bit integers, 28 bytes, which matches GetLastTamper's
        /// allocation: the tampered flag, then the six date and time parts.
        /// </summary>
        private static SMC800API.TamperInfo MarshalTamperInfoOut(
                         IntPtr i_TamperInfoPtr)
        {
            SMC800API.TamperInfo _Out =
            new SMC800API.TamperInfo();

            Int32 _Offset = 0;

            _Out.Tampered = Marshal.ReadInt32(i_TamperInfoPtr, _Offset) > 0;
            _Offset += sizeof(Int32);

            _Out.Year =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);
            _Offset += sizeof(Int32);

            _Out.Month =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);
            _Offset += sizeof(Int32);

            _Out.Day =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);
            _Offset += sizeof(Int32);

            _Out.Hour =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);
            _Offset += sizeof(Int32);

            _Out.Minute =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);
            _Offset += sizeof(Int32);

            _Out.Second =
            (UInt32)Marshal.ReadInt32(
            i_TamperInfoPtr, _Offset);

            return _Out;
        }

        /// <summary>
        /// Walks a 49-byte native module record: a one-byte type, 16-byte manufacturer, 16-byte
        /// serial number, 8-byte model, one connection byte and seven configuration bytes.
        /// GetModuleInfo allocates 52 bytes, so every read lands inside the buffer.
        /// </summary>
        private static SMC800API.ModuleInfo MarshalModuleInfoOut(IntPtr i_ModuleInfoPtr)
        {
            SMC800API.ModuleInfo _Out =
            new SMC800API.ModuleInfo();

            Int32 _Offset = 0;

            _Out.ModuleType = (SMC800API.Modules)Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
            _Offset += sizeof(Byte);

            byte[] _Buffer = new byte[16];

            for (Int32 _Index = 0; _Index < 16; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.Manufacturer = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 16; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.SerialNumber = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            for (Int32 _Index = 0; _Index < 8; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            // Only 8 bytes are decoded because positions 8 to 15 still hold serial number bytes
            // from the previous loop.
            _Out.Model = Encoding.ASCII.GetString(_Buffer, 0, 8);

            _Out.ConnectedTo = Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
            _Offset += sizeof(Byte);


            // Copied raw into SpecificConfig with no decoding.
            for (Int32 _Index = 0; _Index < 7; _Index++)
            {
                _Out.SpecificConfig[_Index] = Marshal.ReadByte(i_ModuleInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }

            return _Out;
        }

        /// <summary>
        /// Walks a 22-byte native board record: a type byte, a 10-byte model, a revision byte and a
        /// 10-byte serial. GetPCBInfo allocates 25, so the reads stay inside the buffer.
        /// </summary>
        private static SMC800API.PCBInfo MarshalPCBInfoOut(IntPtr i_PCBInfoPtr)
        {
            SMC800API.PCBInfo _Out =
            new SMC800API.PCBInfo();

            Int32 _Offset = 0;

            _Out.Type = (SMC800API.PCBType)Marshal.ReadByte(i_PCBInfoPtr, _Offset);
            _Offset += sizeof(Byte);

            // Sized exactly to the two 10-byte text fields, so each loop overwrites the whole
            // buffer and decoding its full length picks up nothing from the earlier field.
            byte[] _Buffer = new byte[10];

            for (Int32 _Index = 0; _Index < 10; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_PCBInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.Model = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            _Out.Revision = Marshal.ReadByte(i_PCBInfoPtr, _Offset);
            _Offset += sizeof(Byte);

            for (Int32 _Index = 0; _Index < 10; _Index++)
            {
                _Buffer[_Index] =
                Marshal.ReadByte(i_PCBInfoPtr, _Offset);
                _Offset += sizeof(Byte);
            }
            _Out.Serial = Encoding.ASCII.GetString(_Buffer, 0, _Buffer.Length);

            return _Out;
        }
        #endregion

        #region Public methods

        /// <summary>
        /// The count is copied out whatever the status, starting from 0, so callers should check
        /// the return value before relying on it.
        /// </summary>
        public static SMC800API.ReturnValues GetNumPCBs(out UInt32 o_NumPCBs)
        {
            var _NumberPCBs = (UInt32)0;
            var _Result = (ReturnValues)SMC_GetNumPCBs(ref _NumberPCBs);
            o_NumPCBs = _NumberPCBs;
            return _Result;
        }

        /// <summary>
        /// Allocates an unmanaged buffer, lets the native call fill it and copies it into a managed
        /// PCBInfo only on SUCCESS, leaving null otherwise. The buffer is freed on both result
        /// paths. Every byte is copied into managed fields, so the returned object does not refer
        /// to the freed memory.
        /// </summary>
        public static SMC800API.ReturnValues GetPCBInfo(Int32 i_PCBNumber, out SMC800API.PCBInfo o_PCBInfo)
        {
            // 25 bytes covers the 22 that MarshalPCBInfoOut reads.
            IntPtr _PCBInfoPtr = MemoryManager.AllocHeap(25);

            var _Result = (ReturnValues)SMC_GetPCBInfo(i_PCBNumber, _PCBInfoPtr);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_PCBInfo = MarshalPCBInfoOut(_PCBInfoPtr);
            }
            else
            {
                o_PCBInfo = null;
            }

            // Freed only after marshalling, since MarshalPCBInfoOut reads straight from this
            // pointer.
            MemoryManager.FreeHeap(_PCBInfoPtr);

            return _Result;
        }

        /// <summary>
        /// Same pattern as GetNumPCBs: the zero-started count is copied out regardless of status.
        /// </summary>
        public static SMC800API.ReturnValues GetNumModules(out UInt32 o_NumModules)
        {
            var _NumberModules = (UInt32)0;
            var _Result = (ReturnValues)SMC_GetNumModules(ref _NumberModules);
            o_NumModules = _NumberModules;
            return _Result;
        }

        /// <summary>
        /// Same allocate, fill, copy-on-SUCCESS, free sequence as GetPCBInfo, with o_ModuleInfo
        /// null on failure. 52 bytes covers the 49 that MarshalModuleInfoOut reads.
        /// </summary>
        public static SMC800API.ReturnValues GetModuleInfo(Int32 i_ModuleNumber, out SMC800API.ModuleInfo o_ModuleInfo)
        {
            IntPtr _ModuleInfoPtr = MemoryManager.AllocHeap(52);

            var _Result = (ReturnValues)SMC_GetModuleInfo(i_ModuleNumber, _ModuleInfoPtr);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_ModuleInfo = MarshalModuleInfoOut(_ModuleInfoPtr);
            }
            else
            {
                o_ModuleInfo = null;
            }

            MemoryManager.FreeHeap(_ModuleInfoPtr);

            return _Result;
        }

        /// <summary>
        /// Takes a plain int rather than Modules and forwards it unchanged. Both version parts
        /// start at 0 and are copied out whatever the status.
        /// </summary>
        public static SMC800API.ReturnValues GetSysModuleVersion(int i_Module, out UInt32 o_VerMaj, out UInt32 o_VerMin)
        {
            var _VerMaj = (UInt32)0;
            var _VerMin = (UInt32)0;

            var _Result = (ReturnValues)SMC_GetSysModuleVersion(i_Module, ref _VerMaj, ref _VerMin);
            o_VerMaj = _VerMaj;
            o_VerMin = _VerMin;
            return _Result;
        }

        /// <summary>
        /// Same sequence as GetPCBInfo; o_DeviceConfig is null for any status other than SUCCESS.
        /// </summary>
        public static SMC800API.ReturnValues GetDeviceConfig(out SMC800API.DeviceConfig o_DeviceConfig)
        {
            // 237 bytes is exactly the span MarshalDeviceConfigOut reads, offsets 0 to 236, so a
            // change to the native record means changing both together.
            IntPtr _DeviceConfigPtr = MemoryManager.AllocHeap(237);

            var _Result = (ReturnValues)SMC_GetDeviceConfig(_DeviceConfigPtr);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_DeviceConfig = MarshalDeviceConfigOut(_DeviceConfigPtr);
            }
            else
            {
                o_DeviceConfig = null;
            }

            MemoryManager.FreeHeap(_DeviceConfigPtr);

            return _Result;
        }

        /// <summary>
        /// Copies the raw reading out as UInt32 with no scaling, regardless of the status.
        /// </summary>
        public static SMC800API.ReturnValues GetTemperature(out UInt32 o_Temperature)
        {
            var _Temperature = (UInt32)0;
            var _Result = (ReturnValues)SMC_GetTemperature(ref _Temperature);
            o_Temperature = _Temperature;
            return _Result;
        }

        /// <summary>
        /// The LED number passes through unchanged, and each colour's state is sent as its number;
        /// for example, BLINK as 2.
        /// </summary>
        public static SMC800API.ReturnValues SetLedState(UInt32 i_Led, SMC800API.LedStates i_StateColor1, SMC800API.LedStates i_StateColor2)
        {
            return (ReturnValues)SMC_SetLedState(i_Led, (Int32)i_StateColor1, (Int32)i_StateColor2);
        }

        /// <summary>
        /// Allocates 28 bytes, exactly the seven 32-bit fields MarshalTamperInfoOut reads, and
        /// returns a null TamperInfo on failure.
        /// </summary>
        public static SMC800API.ReturnValues GetLastTamper(SMC800API.Tampers i_Whichtamper, out SMC800API.TamperInfo o_TamperInfo)
        {
            IntPtr _TamperInfoPtr = MemoryManager.AllocHeap(28);

            var _Result = (ReturnValues)SMC_GetLastTamper((Int32)i_Whichtamper, _TamperInfoPtr);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_TamperInfo = MarshalTamperInfoOut(_TamperInfoPtr);
            }
            else
            {
                o_TamperInfo = null;
            }

            MemoryManager.FreeHeap(_TamperInfoPtr);

            return _Result;
        }

        public static SMC800API.ReturnValues ResetTamper(SMC800API.Tampers i_Whichtamper)
        {
            return (ReturnValues)SMC_ResetTamper((Int32)i_Whichtamper);
        }

        /// <summary>
        /// Converts only on SUCCESS, reporting false otherwise. A native value counts as lost power
        /// only when greater than zero.
        /// </summary>
        public static SMC800API.ReturnValues GetPowerLoss(out Boolean o_PowerLost)
        {
            Int32 _PowerLost = 0;
            var _Result = (ReturnValues)SMC_GetPowerLoss(ref _PowerLost);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_PowerLost = _PowerLost > 0;
            }
            else
            {
                o_PowerLost = false;
            }

            return _Result;
        }

        public static SMC800API.ReturnValues ResetPowerLoss()
        {
            return (ReturnValues)SMC_ResetPowerLoss();
        }

        /// <summary>
        /// Forwards the module as its Int32 number; for example, CAMERA as 12. Presence is true
        /// only when the call succeeds and the native flag is positive.
        /// </summary>
        public static SMC800API.ReturnValues IsModulePresent(SMC800API.Modules i_Module, out Boolean o_IsModulePresent)
        {
            Int32 _IsModulePresent = 0;
            var _Result = (ReturnValues)SMC_IsModulePresent((Int32)i_Module, ref _IsModulePresent);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_IsModulePresent = _IsModulePresent > 0;
            }
            else
            {
                o_IsModulePresent = false;
            }

            return _Result;
        }

        /// <summary>
        /// Forwards the mode's number; for example, GSM as 2.
        /// </summary>
        public static SMC800API.ReturnValues SetRfMode(RfModes i_RfMode)
        {
            return (ReturnValues)SMC_SetRfMode((Int32)i_RfMode);
        }
        public static SMC800API.ReturnValues GetRfMode(out RfModes o_RfMode)
        {
            Int32 _RfMode = 0;
            var _Result = (ReturnValues)SMC_GetRfMode(ref _RfMode);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_RfMode = (RfModes)_RfMode;
            }
            else
            {
                o_RfMode = RfModes.NONE;
            }

            return _Result;
        }

        /// <summary>
        /// Maps true to 1 and false to 0 for the native call.
        /// </summary>
        public static SMC800API.ReturnValues SetBacklight(Boolean b_On)
        {
            Int32 _On = b_On ? 1 : 0;

            return (ReturnValues)SMC_SetBacklight(_On);
        }

        /// <summary>
        /// Same conversion rule as GetPowerLoss: only a positive native value on SUCCESS reads as
        /// on.
        /// </summary>
        public static SMC800API.ReturnValues GetBacklight(out Boolean o_Backlight)
        {
            Int32 _Backlight = 0;
            var _Result = (ReturnValues)SMC_GetBacklight(ref _Backlight);
            if (_Result == ReturnValues.SUCCESS)
            {
                o_Backlight = _Backlight > 0;
            }
            else
            {
                o_Backlight = false;
            }

            return _Result;
        }


        /// <summary>
        /// Fills a UnicodeStringPtr through SMC_GetErrorMessageW with language id 0 and a size of
        /// 999, one less than the 1000 given to the constructor. o_Message is taken from the buffer
        /// whatever status comes back, and Free is called before returning.
        /// </summary>
        public static SMC800API.ReturnValues GetErrorMessage(SMC800API.ReturnValues i_Error, out String o_Message)
        {
            o_Message = null;
            UnicodeStringPtr _Message =
            new UnicodeStringPtr(1000);

            ReturnValues _Result =
            (ReturnValues)SMC_GetErrorMessageW((Int32)i_Error, 0, _Message.Pointer, 999);
            o_Message = _Message.ToString();
            _Message.Free();
            return _Result;
        }
        #endregion
    }
}
