/*
 * Wraps a SerialPort so that received bytes are fed one at a time into an MDPMessageParser, and
 * every non-null message it returns goes to all subscribed handlers. Sending writes a message's
 * bytes straight to the port. Open must come first, because DataReceived is only hooked after the
 * port opens and is unhooked before it closes.
 */
using System.IO.Ports;

namespace Symbol.BSCR.Internal
{
    internal class MDPSerialPort
    {
        internal delegate void MDPMessageHandler(MDPMessage msg);

        private SerialPort _port;
        internal SerialPort Port { get { return _port; } private set { _port = value; } }
        private MDPMessageParser parser = new MDPMessageParser();

        protected static readonly string DefaultCOMPort = "COM1";
        protected const int DefaultBaudRate = 9600;

        /// <summary>
        /// Starts out holding the empty default handler, so DataReceived can invoke the delegate
        /// without a null check even when nothing has subscribed.
        /// </summary>
        MDPMessageHandler OnMDPMessageHandlers;     

        #region Constructors
        internal MDPSerialPort()
        {
            Port = new SerialPort(DefaultCOMPort, DefaultBaudRate);           
            OnMDPMessageHandlers += this.DefaultOnMDPMessage;
        }

        internal MDPSerialPort(string portName, int baudRate)
        {
            Port = new SerialPort(portName, baudRate);            
            OnMDPMessageHandlers += this.DefaultOnMDPMessage;
        }
        #endregion

        #region Public Methods
        internal void Open()
        {
            Port.Open();
            Port.DataReceived += new SerialDataReceivedEventHandler(DataReceived);
        }

        internal void Close()
        {
            Port.DataReceived -= new SerialDataReceivedEventHandler(DataReceived);
            Port.Close();
        }

        internal void Send(MDPMessage msg)
        {
            // Only the first MessageLength bytes of msg.Message are written.
            Port.Write(msg.Message, 0, msg.MessageLength);
        }
        #endregion

        protected void DefaultOnMDPMessage(MDPMessage msg)
        {
           
        }

        #region Private Methods
        private void DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // SerialPort raises this on its own worker thread, so handlers run there too. The loop
            // rereads BytesToRead because more bytes can arrive during processing. Only bytesRead
            // bytes are parsed, since Read may return fewer than requested.
            while (Port.BytesToRead > 0)
            {
                byte[] buffer = new byte[Port.BytesToRead];
                int bytesRead = Port.Read(buffer, 0, buffer.Length);

                for (int i = 0; i < bytesRead; i++)
                {
                    MDPMessage msg = parser.Parse(buffer[i]);
                    if (msg != null)
                    {                      
                        OnMDPMessageHandlers(msg);                        
                    }
                }
            }
        }
        #endregion

        #region Events
        /// <summary>
        /// Subscribers are added to the same delegate that already holds the default handler.
        /// </summary>
        internal event MDPMessageHandler OnMDPMessage { add { OnMDPMessageHandlers += value; } remove { OnMDPMessageHandlers -= value; } }
        #endregion
    }
}
