/// <summary>
/// Wire format is sync byte, port, data length, then the data, so every message carries 3 bytes of
/// header before its data.
/// </summary>
public class MDPMessage
{
    public const byte SyncByte = 0x21;		// '!'

    public const int IndexSyncByte = 0;
    public const int IndexPort = 1;
    public const int IndexLength = 2;
    public const int IndexData = 3;

    protected byte[] m_message = null;

    /// <summary>
    /// Default constructor
    /// </summary>
    public MDPMessage()
    {
        Create(0x0, null);
    }

    /// <summary>
    /// Constructor for message with no data
    /// </summary>
    /// <param name="port">Mobile Data Port</param>
    public MDPMessage(byte port)
    {
        Create(port, null);
    }

    /// <summary>
    /// Contructor for message with data
    /// </summary>
    /// <param name="port">Mobile Data Port</param>
    /// <param name="data">uint8 array contains the message without port and message length</param>
    public MDPMessage(byte port, byte[] data)
    {
        Create(port, data);
    }

    /// <summary>
    /// Get the raw Mobile Data Port message
    /// </summary>
    public byte[] Message => this.m_message;

    /// <summary>
    /// Get the Data of the message
    /// </summary>
    public byte[] Data
    {
        get
        {
            byte[] retVal = null;
            if (m_message != null)
            {
                // Data skips the 3 header bytes; for example, a 6-byte message gives 3 data bytes.
                retVal = new byte[m_message.Length - IndexData];

                for (int i = 0; i < retVal.Length; i++)
                {
                    retVal[i] = m_message[IndexData + i];
                }
            }

            return retVal;
        }
    }

    /// <summary>
    /// Get the port number of the message
    /// </summary>
    public byte Port => this.m_message[IndexPort];

    /// <summary>
    /// Get the size of the data
    /// </summary>
    public int DataLength => m_message.Length - IndexData;

    /// <summary>
    /// Get the size of the message (message + overhead)
    /// </summary>
    public int MessageLength => m_message.Length;

    protected void Create(byte port, byte[] data)
    {
        // With 3 data bytes the buffer is 3 + 3 = 6 bytes.
        int messageLength = IndexData;
        if (data != null)
        {
            messageLength += data.Length;
        }

        m_message = new byte[messageLength];

        m_message[IndexSyncByte] = MDPMessage.SyncByte;
        m_message[IndexPort] = port;
        if (data != null)
        {
            // The length field is a single byte, so the data must be 255 bytes or fewer; longer
            // data is truncated here to its low 8 bits, while the buffer still holds all of it.
            m_message[IndexLength] = (byte)data.Length;
            for (int i = 0; i < data.Length; i++)
            {
                m_message[IndexData + i] = data[i];
            }
        }
        else
        {
            m_message[IndexLength] = 0x0;
        }
    }

    public override string ToString()
    {
        string temp = "";
        if (m_message != null)
        {
            int i;
            // The last byte is written outside the loop so the string has no trailing space, for
            // example "21 00 03 0B 03 00".
            for (i = 0; i < m_message.Length - 1; i++)
            {
                temp += m_message[i].ToString("X2") + " ";
            }
            temp = temp + m_message[i].ToString("X2");
        }
        return temp;
    }
}
