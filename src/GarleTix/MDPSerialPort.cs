using System;

/// <summary>
/// Serial port carrying Mobile Data Port messages.
/// </summary>
public class MDPSerialPort
{
    // Member variables
    System.IO.Ports.SerialPort port;
    MDPMessageParser parser = new MDPMessageParser();

    // Default parameters
    protected readonly static string DefaultCOMPort = "COM1";
    /// <summary>
    /// The parameterless constructor sets up COM1 at 9600 baud, which is how clsSymbolPower powers
    /// the peripheral.
    /// </summary>
    protected const int DefaultBaudRate = 9600;

    // Define the message handler delegate
    public delegate void MDPMessageHandler(MDPMessage msg);

    // Define the MDP message handler event
    public event MDPMessageHandler OnMDPMessage;

    /// <summary>
    /// Default constructor
    /// </summary>
    public MDPSerialPort()
    {
        port = new System.IO.Ports.SerialPort(MDPSerialPort.DefaultCOMPort, MDPSerialPort.DefaultBaudRate);
        // A do-nothing default handler means the event is never null when it is invoked, even with
        // no subscriber.
        OnMDPMessage = new MDPMessageHandler(DefaultOnMDPMessage);
    }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="portName">Com port to connect to. ex. "COM1"</param>
    /// <param name="baudRate"></param>
    public MDPSerialPort(string portName, int baudRate)
    {
        port = new System.IO.Ports.SerialPort(portName, baudRate);
        OnMDPMessage = new MDPMessageHandler(DefaultOnMDPMessage);
    }

    /// <summary>
    /// Open the port
    /// </summary>
    public void Open()
    {
        port.Open();
        // The read handler is attached after the port has opened and detached before it closes, so
        // no read runs against a closed port.
        port.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(DataReceived);
    }

    /// <summary>
    /// Close the port
    /// </summary>
    public void Close()
    {
        port.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(DataReceived);
        port.Close();
    }

    /// <summary>
    /// Send a message
    /// </summary>
    /// <param name="msg"></param>
    public void Send(MDPMessage msg)
    {
        port.Write(msg.Message, 0, msg.MessageLength);
    }

    /// <summary>
    /// Default handler for messages
    /// </summary>
    /// <param name="msg"></param>
    protected void DefaultOnMDPMessage(MDPMessage msg)
    {
    }

    /// <summary>
    /// Serial port read event handler
    /// </summary>
    /// <param name="sender">The object which raised the event</param>
    /// <param name="e">optional event arguments</param>
    private void DataReceived(Object sender, System.IO.Ports.SerialDataReceivedEventArgs e)
    {
        // The loop drains all bytes that arrive while it is running; one parser is kept across
        // events so a message can span several reads.
        while (port.BytesToRead > 0)
        {
            byte[] b = new byte[port.BytesToRead];
            int i = port.Read(b, 0, b.Length);

            for (int j = 0; j < i; j++)
            {
                MDPMessage msg = parser.Parse(b[j]);
                if (msg != null)
                {
                    // Handlers run on the serial port's event thread, not the UI thread.
                    OnMDPMessage.Invoke(msg);
                }
            }
        }
    }
}
