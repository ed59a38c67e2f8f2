using System;

namespace Symbol.BSCR
{
    /// <summary>
    /// Thrown by FingerPrintManager when a step fails: the step's message and the tci return code.
    /// </summary>
    public class FingerPrintManagerException : Exception
    {
        private FingerPrint.FingerPrintReturnCode _returnCode;
        public FingerPrint.FingerPrintReturnCode ReturnCode { get { return _returnCode; } }

        public FingerPrintManagerException(string message, FingerPrint.FingerPrintReturnCode returnCode)
            : base(message)
        {
            _returnCode = returnCode;
        }
    }
}
