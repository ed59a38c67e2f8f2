/// <summary>
/// Declare BSCR-7000 constants
/// </summary>
public class BSCR7000
{
	public const int DefaultBaudRate 		   = 115200;
	/// <summary>
	/// These sizes are declared for the device protocol and are not used elsewhere in this file.
	/// </summary>
	public const int VersionStringLength	   = 12;
	public const int FileDataTransferMax	   = 26;

	/* BSC status bits */
	/// <summary>
	/// The status byte is split into a 2-bit state (mask 0x03), unused bits, and a file error
	/// flag in bit 7.
	/// </summary>
	public class Status
	{
		/* MDP state mask */
		public const byte StateMask				= 0x03;

		/* unused */
		public const byte Unused04					= 0x04;
		public const byte Unused08					= 0x08;
		public const byte Unused10					= 0x10;
		public const byte Unused20					= 0x20;
		public const byte Unused40					= 0x40;

		/* file error */
		public const byte FileError				= 0x80;

		public class State
		{
			/// <summary>
			/// These states are the values found in the status byte after masking with StateMask.
			/// </summary>
			public const byte PowerOn               = 0x00;
			public const byte DisconnectDelay       = 0x01;
			public const byte Operational           = 0x02;
			public const byte ReconnectDelay        = 0x03;
		}
	};

	/* mobile data port numbers */
	public class MDPPorts
	{
		/// <summary>
		/// Port 0 addresses the BSCR-7000 itself.
		/// </summary>
		public const byte BSCR7000 = 0x00;
	}

	public class MessageIDs
	{
		public class BSCR7000
		{
			public const byte NULL                    = 0;
			public const byte VersionRequest          = 1;
			public const byte VersionResponse         = 2;
			public const byte Event                   = 3;
			public const byte FileUploadInit          = 4;
			public const byte FileUploadResponse      = 5;
			public const byte FileDownloadRequest     = 6;
			public const byte FileDownloadResponse    = 7;
			public const byte FileDataTransfer        = 8;
			public const byte FileDataResponse        = 9;
			public const byte SetConfigData           = 10;
			/// <summary>
			/// ActivatePeripheral is the only message ID that clsSymbolPower sends.
			/// </summary>
			public const byte ActivatePeripheral      = 11;
		}
	}

	public class MessageValues
	{
		public class BSCR7000
		{
			public class FileUploadResponse
			{
				public class Status
				{
					public const byte OK = 0;
					public const byte Size = 1;
				}
			}
			public class FileDownloadResponse
			{
				public class Status
				{
					public const byte OK = 0;
					public const byte NoFile = 1;
				}
			}

			public class FileDataResponse
			{
				public class Status
				{
					public const byte Next = 0;
					public const byte Sequence = 1;
					public const byte ReadWrite = 2;
					public const byte Checksum = 3;
				}
			}

			public class ActivatePeripheral
			{
				public const byte None					  = 0x00;	/* Turn no peripheral components on */
				public const byte UPEK					  = 0x01;	/* Turn UPEK TCRD3A components only on */
				public const byte SCR					  = 0x02;	/* Turn SCR36xx components and Cypress SX2 chip on */
				/// <summary>
				/// This is the value DoPowerOn sends.
				/// </summary>
				public const byte UPEKNoCypress			  = 0x03;	/* Turn UPEK TCRD3A components only on, turn Cypress SX2 chip off */
				public const byte SCRNoCypress			  = 0x04;	/* Turn SCR36xx components on, turn Cypress SX2 chip off */
				public const byte BothNoCypress			  = 0x05;	/* Turn Cypress SX2 chip off, Turn both UPEK TCRD3A and SCR36xx components on */
			}
		}
	}
}
