using System;
using System.Xml.Serialization;

namespace SelriVo.Serialization
{
    /// <summary>
    /// Byte-backed, so each driver id must stay within 0 to 255.
    /// </summary>
    public enum Drivers : byte
    {
        DRIVER_IPIC = 100,
        DRIVER_EZ80 = 102,
        DRIVER_EZ80PLUS = 103,
        DRIVER_MODBUSRTU = 104,
        DRIVER_MODBUSASCII = 105,
        DRIVER_MODULO = 106,
        DRIVER_SELRIVO_OVERIP = 108,
        DRIVER_SELRIVO_OVERSERIAL = 109,
        DRIVER_SIMULATOR = 199,
        DRIVER_MODBUSASCII_VIPENERGY = 230
    }
}
namespace SelriVo.Designer
{
    public interface IEditor
    {
        void UpdateSource();

        string GetPropertyName();
    }

    public interface IPropertyEditor
    {
        /// <summary>
        /// Sends a changed value to its owner, identified by the property name.
        /// </summary>
        void PerformPropertyChanged(object owner, string propertyname, object newvalue);
    }
}
