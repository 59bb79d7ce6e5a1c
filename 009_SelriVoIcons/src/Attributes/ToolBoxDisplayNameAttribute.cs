/*
 * Attribute holding a display name, readable through DisplayName.
 */
using System;

namespace SelriVo.Icons.Attributes
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Constructor | AttributeTargets.Method)]
    public class ToolBoxDisplayNameAttribute : Attribute
    {
        private string m_displayname;
                
        public string DisplayName
        {
            get { return m_displayname; }
        }

        /// <summary>
        /// The name is stored as given; null is accepted.
        /// </summary>
        public ToolBoxDisplayNameAttribute(string displayname)
        {           
            m_displayname = displayname;
        }

    }
}
