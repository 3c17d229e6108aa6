/*
 * Event arguments carrying one calculation error code, set in the constructor and writable
 * afterwards.
 */
using System;

namespace GARSARIX.Calculation
{
    public class WorkRequestEventArgs : EventArgs
    {
        public CALCULATION_ERRORS_ENUM calcError { get; set; }
        public WorkRequestEventArgs(CALCULATION_ERRORS_ENUM aValue)
        {
            this.calcError = aValue;
        }
    }
}
