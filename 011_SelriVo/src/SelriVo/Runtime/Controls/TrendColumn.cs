// One track of a TrendItem, made from the server's
// TrendColumnDescriptor (009 Chart) and cloned with its trend (TrendItem.Clone).
using System;
using SelriVo.Runtime.ScadaServices;

namespace SelriVo.Runtime.Controls
{
    public class TrendColumn : ICloneable
    {
        public string ItemID { get; set; }
        public string Description { get; set; }
        public string UM { get; set; }
        public double ValueFilter { get; set; }
        public bool IsDigital { get; set; }
        public bool IsTrigger { get; set; }
        /// <summary>Set when the track was edited and must be sent back with ModifyTrend.</summary>
        public bool IsChanged { get; set; }

        public static TrendColumn CreateTrendColumn(TrendColumnDescriptor descriptor)
        {
            return new TrendColumn()
            {
                ItemID = descriptor.ItemID,
                Description = descriptor.Description,
                UM = descriptor.UM,
                ValueFilter = descriptor.ValueFilter,
                IsDigital = descriptor.DigitalMode,
                IsTrigger = descriptor.TriggerMode
            };
        }

        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
