namespace Symbol.BSCR
{
    /// <summary>
    /// The BSCR's MDP state, as masked from its status byte (BSCR7000.Status.State).
    /// </summary>
    public enum State
    {
        PowerOn,
        DisconnectDelay,
        Operational,
        ReconnectDelay
    }

    /// <summary>
    /// The reader's setup states, ordered by how far setup has progressed (FingerPrintManager
    /// compares them with &gt;=).
    /// </summary>
    public enum FingerPrintState
    {
        Closed,
        Initializing,
        Initialized,
        Authenticated,
        Opening,
        Opened,
        Ready
    }
}
