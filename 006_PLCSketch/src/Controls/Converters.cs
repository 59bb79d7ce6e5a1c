using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

namespace PLCSketch.Controls
{
    /// <summary>
    /// Shows each enum value by the text of its [Description] attribute (the name when it has
    /// none) in the property grid, and reads either back.
    /// </summary>
    public class EnumDescConverter : EnumConverter
    {
        public EnumDescConverter(Type type) : base(type)
        {
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null && EnumType.IsInstanceOfType(value))
            {
                FieldInfo fi = EnumType.GetField(Enum.GetName(EnumType, value) ?? "");
                if (fi != null)
                {
                    object[] attrs = fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
                    return attrs.Length > 0 ? ((DescriptionAttribute)attrs[0]).Description : fi.Name;
                }
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string)
            {
                foreach (FieldInfo fi in EnumType.GetFields(BindingFlags.Public | BindingFlags.Static))
                {
                    object[] attrs = fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
                    if (attrs.Length > 0 && ((DescriptionAttribute)attrs[0]).Description == (string)value)
                        return fi.GetValue(null);
                }
            }
            return base.ConvertFrom(context, culture, value);
        }
    }

    /// <summary>
    /// Shows a bool as the two given texts (e.g. "Si"/"No") and reads them back.
    /// </summary>
    public class BoolConverter : BooleanConverter
    {
        private readonly string m_true;
        private readonly string m_false;

        public BoolConverter(string trueText, string falseText)
        {
            m_true = trueText;
            m_false = falseText;
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is bool)
                return (bool)value ? m_true : m_false;
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string)
            {
                if ((string)value == m_true) return true;
                if ((string)value == m_false) return false;
            }
            return base.ConvertFrom(context, culture, value);
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new object[] { true, false });
        }
    }
}
