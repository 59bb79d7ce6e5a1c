/*
 * Represents a named synoptic view whose WPF Canvas user interface may be absent. While it is
 * absent, the view's descriptive properties return an empty string, null or zero. Once a Canvas is
 * assigned, Description, IconSource, User, Device and ordering are all read by reflection from
 * that Canvas's runtime type, so that type must expose public members with those names.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Ink;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.ServiceModel;

namespace SelriVo.Runtime
{
    public class Synoptic : IComparable
    {

        internal OPCGroup Group;
        internal Canvas UserInterface;
        internal Boolean Open;
        internal object Tag;
        string m_name;
        internal string OPCServerName;
        internal Type SynopticType;
        /// <summary>
        /// A new instance starts closed, with no Canvas, group or tag and an empty server name, so
        /// every Canvas-backed property returns its fallback until UserInterface is assigned.
        /// </summary>
        public Synoptic( string name )
        {
            Open = false;
            Tag = null;
            UserInterface = null;
            m_name = name;
            Group = null;
            OPCServerName = "";
        }
        public string Name
        {
            get
            {
                return m_name;
            }
        }
        public string Description
        {
            get
            {
                // Looks up a public Description property on the Canvas's runtime type; the cast
                // requires that property to hold a string.
                if (UserInterface != null)
                    return (string)UserInterface.GetType().GetProperty("Description").GetValue(UserInterface, null);
                else
                    return "";
            }
        }
        public ImageSource IconSource
        {
            get
            {
                if (UserInterface != null)
                    return (ImageSource)UserInterface.GetType().GetProperty("IconSource").GetValue(UserInterface, null);
                else
                    return null;
            }
        }
        public int User
        {
            get
            {
                // The unboxing cast means the reflected User property must return exactly an int.
                if (UserInterface != null)
                    return (int)UserInterface.GetType().GetProperty("User").GetValue(UserInterface, null);
                else
                    return 0;
            }
        }
        public int Device
        {
            get
            {
                if (UserInterface != null)
                    return (int)UserInterface.GetType().GetProperty("Device").GetValue(UserInterface, null);
                else
                    return 0;
            }
        }
        public int CompareTo(object obj)
        {
            // Ordering is delegated to the Canvas's own public CompareTo, which receives the other
            // Canvas; if either side lacks a Canvas the two rank as equal.
            if ((UserInterface != null) && ((obj as Synoptic).UserInterface != null))
            {
                var method = UserInterface.GetType().GetMethod("CompareTo");
                return (int)method.Invoke(UserInterface, new object[] { (obj as Synoptic).UserInterface });
            }
            else
                return 0;
        }

    }
}
