/*
 * Holds two value and color pairs for a binding whose data is requested as a double. The
 * constructor gives defaults of 0 and 100 as the two values. Clone copies the base settings and
 * both pairs onto a new instance, and serialization appends the pairs after the base attributes.
 */
using System;
using System.Globalization;
using SelriVo.IO;

namespace SelriVo.Runtime
{
    public class SEColorBinding : SEBinding
    {
        #region properties
        public double Value1 { get; set; }
        public string Color1 { get; set; }
        public double Value2 { get; set; }
        public string Color2 { get; set; }
        #endregion

        #region ctor
        public SEColorBinding()
            : base()
        {
            RequestedDataType = "System.Double";
            Value1 = 0;
            Color1 = "#FFFFFFFF";
            Color2 = "#FF000000";
            Value2 = 100;
        }
        #endregion

        #region clone-constructor
        internal static SEColorBinding Clone(SEColorBinding sourcebinding)
        {
            SEColorBinding clonedItem = new SEColorBinding();
            clonedItem.ItemID = sourcebinding.ItemID;
            clonedItem.Server = sourcebinding.Server;
            clonedItem.Mode = sourcebinding.Mode;
            clonedItem.RequestedDataType = sourcebinding.RequestedDataType;
            // The path is always set to "Value" here, not copied from the source binding.
            clonedItem.Path = new System.Windows.PropertyPath("Value");

            clonedItem.Value1 = sourcebinding.Value1;
            clonedItem.Color1 = sourcebinding.Color1;
            clonedItem.Value2 = sourcebinding.Value2;
            clonedItem.Color2 = sourcebinding.Color2;

            return clonedItem;
        }
        #endregion

        #region serialization
        protected override string GetAttribrutes()
        {
            // Invariant formatting writes 2.5 as "2.5" even under a comma-decimal culture. Each
            // attribute ends with a space so the concatenated attributes stay separated, and
            // colors are written unescaped.
            return base.GetAttribrutes()
                + string.Format("Value1=\"{0}\" ", Value1.ToString(NumberFormatInfo.InvariantInfo))
                + string.Format("Color1=\"{0}\" ", Color1)
                + string.Format("Value2=\"{0}\" ", Value2.ToString(NumberFormatInfo.InvariantInfo))
                + string.Format("Color2=\"{0}\" ", Color2);
        }
        #endregion
    }
}
