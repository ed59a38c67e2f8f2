using System;
using System.Threading;

namespace GarleTix
{
	/// <summary>
	/// A class for handling camera peripheral device
	/// </summary>
	public class clsSymbolPower
	{
		// Member variables
		private string m_sLastError = "";
		private MDPSerialPort m_oCom1Power;
		private MDPSerialPort m_oMDPSerialPort;

		#region class accessors
		public string LastError()
		{
			return m_sLastError;
		}
		#endregion
		
		#region class methods
		
		/// <summary>
		/// A sequence of calls to initialize the camera device
		/// </summary>
		/// <returns></returns>
		public int DoPowerOn()
		{
			// On failure each step sets LastError and returns nonzero; the steps must run in
			// order, because COM2 appears only after COM1 has been opened.
			int retVal = 0;
			try
			{
				retVal = PowerOnCOM1();
				if (retVal != 0)
				{
					return retVal;
				}

				retVal = WaitForCOM2();
				if (retVal != 0)
				{
					return retVal;
				}

				retVal = ConnectCOM2();
				if (retVal != 0)
				{
					return retVal;
				}

				// Asks the peripheral to power the UPEK TCRD3A components and switch off the
				// Cypress SX2 chip.
				retVal = ActivatePeripheral(BSCR7000.MessageValues.BSCR7000.ActivatePeripheral.UPEKNoCypress);
				if (retVal != 0)
				{
					return retVal;
				}

				// COM2 is closed again after the activate command is sent, while COM1 stays open
				// to keep the device powered until DoPowerOff.
				retVal = this.PowerOffCOM2();
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.DoPowerOn: Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message;
				// retVal is still 0 unless a step returned before the exception, so this path can
				// report success even though LastError has been set.
				return retVal;
			}

			return 0;

		}	// end DoPowerOn()

		/// <summary>
		/// Power down the camera device
		/// </summary>
		/// <returns></returns>
		public int DoPowerOff()
		{
			try
			{
				// The return values are ignored; both cleanup steps swallow their own exceptions
				// and always return 0.
				this.PowerOffCOM2();

				this.PowerOffCOM1();
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.DoPowerOff: Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message;
				return 1;
			}

			return 0;

		}	// end DoPowerOff()
		
		/// <summary>
		/// Power on COM1 for communication with peripheral device
		/// </summary>
		/// <returns>Returns 0 on success</returns>
		private int PowerOnCOM1()
		{
			try
			{
				// Opening COM1 on its default settings is the step that powers the peripheral; the
				// port object is kept open so it can be closed later.
				m_oCom1Power = new MDPSerialPort();
				m_oCom1Power.Open();
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.PowerOnCOM1: Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message;
				return 1;
			}

			return 0;

		}	// end PowerOnCOM1()

		/// <summary>
		/// Sleep until COM2 device appears (the peripheral device to which this program ordinarily communicates)
		/// </summary>
		/// <returns>0 if COM2 appears, nonzero a timeout occurred </returns>
		private int WaitForCOM2()
		{
			bool COM2exists = false;
			string COM2portName = "COM2";
			// 12 polls 250 ms apart give about 3 seconds of waiting.
			int maxIterations = 12; // polls to wait for the device to appear
			try 
			{
				while(false == COM2exists)
				{
					string[] ports = System.IO.Ports.SerialPort.GetPortNames();
					foreach(string port in ports)
					{
						if (COM2portName == port)
						{
							COM2exists = true;
						}
					}
					--maxIterations;
					// The counter is checked before the sleep, so a timeout returns without a
					// final wait.
					if (!COM2exists && 1 > maxIterations)
					{
						m_sLastError = "Timeout waiting for peripheral device to power on (" + COM2portName + ").";
						return 1;
					}
					Thread.Sleep(250);
				}
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.WaitForCom2: Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message;
				return 1;
			}

			return 0;
		} // end WaitForCOM2()

		/// <summary>
		/// Connect to the peripheral device, take control of it
		/// </summary>
		/// <returns></returns>
		private int ConnectCOM2()
		{
			// The camera serial port: 115200, 8 data bits, no parity, 1 stop bit
			try
			{
				m_oMDPSerialPort = new MDPSerialPort("COM2", 115200);
				m_oMDPSerialPort.Open();
				// The handler is attached after Open; incoming messages are ignored because
				// OnMDPMessage has an empty body.
				m_oMDPSerialPort.OnMDPMessage += new MDPSerialPort.MDPMessageHandler(this.OnMDPMessage);
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.ConnectCOM2: Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message;
				return 1;
			}

			return 0;

		}	// end ConnectCOM2()

		/// <summary>
		/// Send command to specify which peripheral device to power on
		/// </summary>
		/// <param name="ui8Periph">The peripheral ID</param>
		/// <returns></returns>
		private int ActivatePeripheral(byte ui8Periph)
		{
			byte[] data = new byte[3];
			string sCommand = "begin";
			try
			{
				sCommand = "ifn";
				if (m_oMDPSerialPort != null)
				{
					sCommand = "set";
					// The payload is the message ID, the peripheral ID and a trailing zero byte,
					// sent on MDP port 0.
					data[0] = BSCR7000.MessageIDs.BSCR7000.ActivatePeripheral; 
					data[1] = ui8Periph; 
					data[2] = 0x0;

					sCommand = "send";

					m_oMDPSerialPort.Send(new MDPMessage(BSCR7000.MDPPorts.BSCR7000, data)); 
				}
				else
				{
					m_sLastError = "frmFingerImport.ActivatePeripheral: Serial port not open - peripheral not changed.";
					return 1;
				}
			}
			catch(Exception ex)
			{
				m_sLastError = "frmFingerImport.ActivatePeripheral: Error while activating the camera device.\n\n - " + ex.Message + "\n\n" + sCommand;
				return 1;
			}

			return 0;

		}	// end ActivatePeripheral()

		/// <summary>
		/// MDP message handler
		/// </summary>
		/// <param name="msg"></param>
		private void OnMDPMessage(MDPMessage msg)
		{
		}

		private void HandleMDPMessage(MDPMessage msg)
		{
		}

		/// <summary>
		/// Cleanup code for COM2 port
		/// </summary>
		/// <returns></returns>
		private int PowerOffCOM2()
		{
			try
			{
				// Each cleanup step is wrapped separately so that a null port or an already closed
				// port does not stop the next step from running.
				m_oMDPSerialPort.OnMDPMessage -= new MDPSerialPort.MDPMessageHandler(this.OnMDPMessage);
			}
			catch
			{
			}

			try
			{
				// Close the serial port
				m_oMDPSerialPort.Close();
			}
			catch
			{
			}

			m_oMDPSerialPort = null;

			return 0;
		}

		/// <summary>
		/// Cleanup code for COM1 port - power off
		/// </summary>
		/// <returns></returns>
		private int PowerOffCOM1()
		{
			try
			{
				// Close the serial port
				m_oCom1Power.Close();
			}
			catch
			{
			}

			m_oCom1Power = null;

			return 0;
		}



		/// <summary>
		/// Define MDPMessageDelegate
		/// </summary>
		/// <param name="msg"></param>
		protected delegate void MDPMessageDelegate(MDPMessage msg);

		#endregion

	} // end class clsSymbolPower
}
