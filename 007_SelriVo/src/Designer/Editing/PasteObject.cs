/*
 * Serializable paste payload: copied XAML strings and image URLs, with the source instance number
 * and project path.
 */
using System;
using System.Collections.Generic;

namespace SelriVo.Designer.Editing
{
    [Serializable]
    public class PasteObject
    {
        public int AppInstance;
        public List<string> CopiedXaml = new List<string>();
        public List<string> CopiedImageUrls = new List<string>();
        public bool AddImagesDir;
        public string ProjectPath;
         
    }
}
