/*
 * Attribute holding a category name, readable through CategoryName.
 */
using System;

namespace SelriVo.Icons.Attributes
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Constructor | AttributeTargets.Method)]
    public class ToolBoxCategoryAttribute : Attribute
    {
        private string m_categoryname;

        public string CategoryName
        {
            get { return m_categoryname; }
        }

        /// <summary>
        /// The name is stored as given; null is accepted.
        /// </summary>
        public ToolBoxCategoryAttribute(string categoryname)
        {
            m_categoryname = categoryname;
        }
    }
}
