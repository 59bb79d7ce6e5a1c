using System.Collections.Generic;
using System.Windows.Controls;

namespace SelriVo.Designer
{
    /// <summary>
    /// Category of <see cref="ToolBoxItem"/> items, displayed in an expander
    /// </summary>
    class CategoryItem
    {
        /// <summary>
        /// The name of the category
        /// </summary>
        public string DisplayName;

        /// <summary>
        /// The expander containing items
        /// </summary>
        public Expander Expander;

        /// <summary>
        /// Find a category with pecified name in a list
        /// </summary>
        /// <param name="list">The list where have to search</param>
        /// <param name="name">The name of the category</param>
        /// <returns>null if the category is not found</returns>
        public static CategoryItem Find(List<CategoryItem> list, string name)
        {
            // Matching is exact and case-sensitive, and the first category found wins. An empty
            // list gives null.
            foreach (CategoryItem cat in list)
            {
                if (cat.DisplayName == name)
                    return cat;
            }
            return null;
        }
    }
}
