// The base of the SE*Binding classes. A synoptic page
// binds a property to a tag with it; the engine reads ItemID/Server/RequestedDataType, clones the
// binding onto an ItemEntity, and the designer writes it back to the page with GetXaml.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SelriVo.Runtime
{
    /// <summary>
    /// Binding of a property to a tag of the server.
    /// </summary>
    public class SEBinding : Binding
    {
        /// <summary>Tag path (or a formula of tags in brackets).</summary>
        public string ItemID { get; set; }

        /// <summary>Server name the tag belongs to.</summary>
        public string Server { get; set; }

        /// <summary>Full name of the type the tag is read as, e.g. "System.Double".</summary>
        public string RequestedDataType { get; set; }

        /// <summary>False when the server refused the tag of this binding.</summary>
        public bool ItemCreated { get; set; }

        public SEBinding()
        {
            ItemID = "";
            Server = "";
            RequestedDataType = typeof(System.String).ToString();
            Path = new PropertyPath("Value");
        }

        /// <summary>
        /// Attributes and values of this binding as XAML text, each followed by a space.
        /// </summary>
        protected virtual string GetAttribrutes()
        {
            string s = string.Format("ItemID=\"{0}\" ", ItemID);
            if (!string.IsNullOrEmpty(Server)) s += string.Format("Server=\"{0}\" ", Server);
            return s + string.Format("RequestedDataType=\"{0}\" ", RequestedDataType);
        }

        /// <summary>
        /// The binding as the page XAML writes it (prefix ser: for the SelriVo.Runtime namespace).
        /// </summary>
        public string GetXaml()
        {
            return "<ser:" + GetType().Name + " " + GetAttribrutes() + "/>";
        }
    }

    /// <summary>
    /// Binding of a numeric tag, shown with format and unit and scaled by a formula of "Me".
    /// </summary>
    public class SENumericBinding : SEBinding
    {
        public string UM { get; set; }
        public string Format { get; set; }
        public double MinValue { get; set; }
        public double MaxValue { get; set; }
        public string Formula { get; set; }
        public string InvFormula { get; set; }

        public SENumericBinding()
        {
            RequestedDataType = typeof(System.Double).ToString();
            UM = "";
            Format = "";
            Formula = "";
            InvFormula = "";
        }

        internal static SENumericBinding Clone(SENumericBinding sourcebinding)
        {
            return new SENumericBinding()
            {
                ItemID = sourcebinding.ItemID,
                Server = sourcebinding.Server,
                Mode = sourcebinding.Mode,
                RequestedDataType = sourcebinding.RequestedDataType,
                Path = new PropertyPath("Value"),
                UM = sourcebinding.UM,
                Format = sourcebinding.Format,
                MinValue = sourcebinding.MinValue,
                MaxValue = sourcebinding.MaxValue,
                Formula = sourcebinding.Formula,
                InvFormula = sourcebinding.InvFormula
            };
        }

        protected override string GetAttribrutes()
        {
            string s = base.GetAttribrutes()
                + string.Format("UM=\"{0}\" Format=\"{1}\" ", UM, Format)
                + string.Format("MinValue=\"{0}\" ", MinValue.ToString(NumberFormatInfo.InvariantInfo))
                + string.Format("MaxValue=\"{0}\" ", MaxValue.ToString(NumberFormatInfo.InvariantInfo));
            if (!string.IsNullOrEmpty(Formula)) s += string.Format("Formula=\"{0}\" ", Formula);
            if (!string.IsNullOrEmpty(InvFormula)) s += string.Format("InvFormula=\"{0}\" ", InvFormula);
            return s;
        }
    }

    /// <summary>
    /// Binding of a date/time tag.
    /// </summary>
    public class SEDateTimeBinding : SEBinding
    {
        public SEDateTimeBinding()
        {
            RequestedDataType = typeof(System.DateTime).ToString();
        }

        internal static SEDateTimeBinding Clone(SEDateTimeBinding sourcebinding)
        {
            return new SEDateTimeBinding()
            {
                ItemID = sourcebinding.ItemID,
                Server = sourcebinding.Server,
                Mode = sourcebinding.Mode,
                RequestedDataType = sourcebinding.RequestedDataType,
                Path = new PropertyPath("Value")
            };
        }
    }
}
