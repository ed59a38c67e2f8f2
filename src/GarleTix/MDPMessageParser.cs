using System;

/// <summary>
/// Builds messages one byte at a time, so a message can be split across any number of serial reads.
/// </summary>
public class MDPMessageParser
{
    public enum ParseState : byte
    {
        WaitSync,
        WaitPort,
        WaitLength,
        WaitData,
        Complete
    }

    private ParseState state;
    private byte port = 0;
    private byte length = 0;
    private byte lengthRead = 0;
    private byte[] data = null;

    /// <summary>
    /// Constructor
    /// </summary>
    public MDPMessageParser()
    {
    }

    /// <summary>
    /// Add byte from serial port
    /// </summary>
    /// <param name="b">Byte just read from the serial port</param>
    /// <returns>MDPMessage - if a valid message was built NULL otherwise</returns>
    public MDPMessage Parse(byte b)
    {
        MDPMessage retVal = null;

        switch (state)
        {
            case ParseState.WaitSync:
            // An unknown state is treated like WaitSync, so the stream falls back to hunting for
            // the next sync byte.
            default:

                // Resynch the byte stream - wait for MDP sync byte
                state = ParseState.WaitSync;
                if (b == MDPMessage.SyncByte)
                {
                    state = ParseState.WaitPort;
                }
                break;

            case ParseState.WaitPort:
                // Any byte that follows the sync byte is taken as the port; nothing is checked
                // here.
                port = b;
                state = ParseState.WaitLength;
                break;

            case ParseState.WaitLength:
                length = b;

                // A buffer must be allocated - so test if there is any data
                if (length > 0)
                {
                    // Valid - allocate buffer
                    data = new byte[length];
                    // The counter restarts for every message because the data buffer is new each
                    // time.
                    lengthRead = 0;
                    state = ParseState.WaitData;
                }
                else
                {
                    // No data - the message is complete
                    retVal = new MDPMessage(port);
                    // A message with a zero length is complete as soon as its length byte arrives,
                    // and no buffer is allocated for it.
                    state = ParseState.WaitSync;
                }
                break;

            case ParseState.WaitData:
                // Read the data
                data[lengthRead++] = b;

                // Test to see if all the data has been read
                if (lengthRead == length)
                {
                    // The message copies the buffer, so the next message can get a new array
                    // without affecting this one.
                    retVal = new MDPMessage(port, data);
                    state = ParseState.WaitSync;
                }
                break;
        }

        return retVal;
    }

}
