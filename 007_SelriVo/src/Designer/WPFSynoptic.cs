/*
 * Holds a synoptic's name, remark and XAML file path, plus a settable Order and Area; instances
 * sort by ascending Order.
 */
using System;
using System.Linq;

namespace SelriVo.Designer
{
    public class WPFSynoptic : IComparable
    {
        private string m_name, m_remark, m_xamlPath;
        public string Name { get { return this.m_name; }}
        public string Remark { get { return this.m_remark; } }
        public string XamlPath { get { return this.m_xamlPath; } }
        public int Order;
        public string Area;
        public WPFSynoptic(string name, string remark, string path)
        {
            this.m_remark = remark;
            // Joins folder, name and extension with a backslash, e.g. path "C:\syn" and name
            // "Main" give "C:\syn\Main.xaml".
            this.m_xamlPath = path + "\\" + name + ".xaml";
            this.m_name = name;
            this.Area = "";
            this.Order = 0;
        }
        /// <summary>
        /// Compares only Order; equal Orders return 0.
        /// </summary>
        public int CompareTo(object obj) {
            if (this.Order > (obj as WPFSynoptic).Order)
                return 1;
            else if (this.Order < (obj as WPFSynoptic).Order)
                return -1;
            else
                return 0;
        }
    }

    
}
