/*
 * Event data carrying a current position and its maximum, so that listeners can report progress.
 */
using System;

namespace lorbetec
{
    public class ProgressEventArgs : EventArgs
    {
        public int current;
        public int maximum;
        public ProgressEventArgs(int current, int maximum)
        {
            this.current = current;
            this.maximum = maximum;
        }
    }
}
