/*
 * The exception always reports the same fixed message, whichever constructor creates it.
 */
using System;

namespace RalroVio.Controls
{
    public class TooMuchBandsException : ApplicationException
    {
        public override string Message
        {
            get
            {
                return "Troppe bande.";
            }
        }

        public TooMuchBandsException()
        {
        }
    }
}
