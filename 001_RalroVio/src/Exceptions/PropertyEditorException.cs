/*
 * Application exception whose ToString returns a fixed Italian message about an object property
 * error, ignoring any message passed to the constructor.
 */
using System;

namespace RalroVio.Exceptions
{
    public class PropertyEditorException : ApplicationException
    {
        public PropertyEditorException() : base() { }
        public PropertyEditorException(string str) : base(str) { }
        public override string ToString()
        {
            return "Errore nella proprietà dell'oggetto";
        }
    }
}
