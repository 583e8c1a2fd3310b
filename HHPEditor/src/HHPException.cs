/*
 * Declares an exception type for the editor that carries only a message.
 */
using System;

namespace HHPEditor
{
    public class HHPException : Exception
    {
        public HHPException(string message) : base(message)
        {
        }
    }
}
