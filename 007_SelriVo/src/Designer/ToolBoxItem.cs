/*
 * Describes toolbox entries and carries objects through drag-and-drop or clipboard-style data
 * transfer without copying them. A ToolBoxItem holds a display name, icon and either XAML text or
 * a ready-made element. DataContainer does not store its Data in the serialized stream; it stores
 * a GCHandle address to the live object instead. SEDataObject is a hashtable-backed IDataObject
 * whose entries are DataContainer wrappers, keyed by format name.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media;


namespace SelriVo.Designer
{
    /// <summary>
    /// Item in a group of items, dispayed in an expander named <see cref="CategoryItem"/>
    /// </summary>
    public class ToolBoxItem : ISerializable
    {
        /// <summary>
        /// Optional source of information to builid a component
        /// </summary>
        public string Xaml;

        /// <summary>
        /// Optional template, precreate, to instantiate a component
        /// </summary>
        public FrameworkElement Component;

        /// <summary>
        /// Name, show on tootip over the item
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// icon
        /// </summary>
        public ImageSource ImageSource { get; set; }

        public ToolBoxItem()
        { }

        /// <summary>
        /// Any of the four values may be null; nothing here checks that Xaml or Component is set.
        /// </summary>
        public ToolBoxItem(string displayname, string xaml, ImageSource imagesource, FrameworkElement component)
        {
            Xaml = xaml;
            DisplayName = displayname;
            ImageSource = imagesource;
            Component = component;
        }

        public override string ToString()
        {
            return DisplayName;
        }

        #region ISerializable Membri di

        /// <summary>
        /// Serializing a ToolBoxItem always fails with NotSupportedException.
        /// </summary>
        public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            throw new NotSupportedException();
        }

        #endregion
    }

    // Because Data Serialization is not permitted under Silverlight we have to implement our own marshalling routines.
    [Serializable]
    public class DataContainer : ISerializable
    {
        public Object Data { get; set; }

        public DataContainer(object data)
        {
            Data = data;
        }

        /// <summary>
        /// Rebuilds Data from the handle address written by GetObjectData, then frees that handle.
        /// Each serialized stream can therefore be deserialized once, and only inside the same
        /// process, while the handle is still allocated.
        /// </summary>
        protected DataContainer(SerializationInfo info, StreamingContext context)
        {
            IntPtr dataAddress = (IntPtr)info.GetValue("dataAddress", typeof(IntPtr));
            System.Runtime.InteropServices.GCHandle hndlData = System.Runtime.InteropServices.GCHandle.FromIntPtr(dataAddress);
            Data = hndlData.Target;
            hndlData.Free();
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Allocates a normal GCHandle that keeps Data alive until the deserializing
            // constructor frees it. If the stream is never read back, the handle stays allocated.
            IntPtr dataAddress = System.Runtime.InteropServices.GCHandle.ToIntPtr(System.Runtime.InteropServices.GCHandle.Alloc(Data));
            info.AddValue("dataAddress", dataAddress);
        }
    }

    public class SEDataObject : System.Windows.IDataObject
    {
        /// <summary>
        /// Maps a format name to the DataContainer stored for it.
        /// </summary>
        private System.Collections.Hashtable _Data = new System.Collections.Hashtable();

        public SEDataObject()
        { }
        
        public SEDataObject(object data)
        { SetData(data); }

        public SEDataObject(string format, object data)
        { SetData(data, format); }

        /// <summary>
        /// Looks up the type's full name, e.g. "System.String", and returns the DataContainer
        /// wrapper, not the raw object.
        /// </summary>
        public object GetData(Type format)
        {
            return _Data[format.FullName];
        }

        public object GetData(string name)
        {
            return this._Data[name];
        }

        /// <summary>
        /// autoConvert is ignored; this is the same lookup as GetData(name).
        /// </summary>
        public object GetData(string name, bool autoConvert)
        {
            return this._Data[name];
        }

        public bool GetDataPresent(Type format)
        {
            return _Data.ContainsKey(format.FullName);
        }

        public bool GetDataPresent(string name)
        {
            return _Data.ContainsKey(name);
        }

        public bool GetDataPresent(string name, bool b)
        {
            return _Data.ContainsKey(name);
        }

        /// <summary>
        /// Copies the current keys into a new array, so later SetData calls do not change it.
        /// </summary>
        public string[] GetFormats()
        {
            string[] names = new string[_Data.Keys.Count];
            _Data.Keys.CopyTo(names, 0);
            return names;
        }

        public string[] GetFormats(bool autoConvert)
        {
            return GetFormats();
        }

        /// <summary>
        /// With a null or empty format, the data is stored under every format a Windows Forms
        /// DataObject reports for it, all sharing one container.
        /// </summary>
        private void SetData(object data, string format)
        {
            DataContainer dc = new DataContainer(data);
            // Marshal data for every Clipboard format
            if (string.IsNullOrEmpty(format))
                foreach (string f in new System.Windows.Forms.DataObject(data).GetFormats())
                    _Data[f] = dc;
            else
                _Data[format] = dc;
        }

        /// <summary>
        /// Passes a null format, so the object is registered under all of its default formats.
        /// </summary>
        public void SetData(object data)
        {
            SetData(data, null);
        }

        public void SetData(string name, object data)
        { }

        public void SetData(string name, object data, bool b)
        { }

        public void SetData(Type format, object data)
        { }
    }
}
