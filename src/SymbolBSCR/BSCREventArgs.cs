/*
 * Each of the three argument types carries one value to event handlers: a status message, a
 * BSCR.State or a BSCR.FingerPrintState. The value is fixed by the constructor, and handlers can
 * only read it because the setters are private.
 */
using System;

namespace Symbol.BSCR
{
    public class BSCRStatusUpdatedEventArgs : EventArgs
    {
        private string _message;
        public string Message {get {return _message;} private set {_message = value;}}
        public BSCRStatusUpdatedEventArgs(string message)
        {
            Message = message;
        }
    }

    public class BSCRStateChangedEventArgs : EventArgs
    {
        private BSCR.State _state;
        public BSCR.State State { get { return _state; } private set { _state = value; } }
        public BSCRStateChangedEventArgs(BSCR.State state)
        {
            State = state;
        }
    }

    /// <summary>
    /// FingerPrintManager raises this with its CurrentFingerprintState every time that property is
    /// assigned, including re-assignments to the same state.
    /// </summary>
    public class FingerPrintStateChangedEventArgs : EventArgs
    {
        private BSCR.FingerPrintState _state;
        public BSCR.FingerPrintState State { get { return _state; } private set { _state = value; } }
        public FingerPrintStateChangedEventArgs(BSCR.FingerPrintState state)
        {
            State = state;
        }
    }
}
