/*
 * Maps dashboard widget kinds to XAML snippets and looks up category entries by display name.
 */
using System;
using System.Collections.Generic;
using System.Windows.Controls;

namespace SelriVo.Designer.Dashboard
{
    internal class CategoryDashboardItem
    {
        public string DisplayName;
        public Expander Expander;

        /// <summary>
        /// Linear, case-sensitive search on DisplayName that returns the first match, or null when
        /// none matches.
        /// </summary>
        public static CategoryDashboardItem Find(List<CategoryDashboardItem> list, string name)
        {
            foreach (var item in list)
            {
                if (item.DisplayName == name)
                    return item;
            }

            return null;
        }

    }
    public class XamlWidgetCreator
    {
        public enum WidgetObjType
        {
            SYNOPTIC_WIDGET
        }

        /// <summary>
        /// Any value other than SYNOPTIC_WIDGET returns an empty string.
        /// </summary>
        public static String GetXaml(WidgetObjType objtype)
        {
            if (objtype == WidgetObjType.SYNOPTIC_WIDGET)
                return "<sed:UIWidgetSynoptic />";
            return "";
        }
    }
}
