/*
 * Lets type descriptors turn a live binding back into markup: the converter hands out a
 * BindingExpression's source Binding when asked for a MarkupExtension, and the helper attaches any
 * converter type to any target type at runtime through TypeDescriptor, so type-descriptor lookups
 * on the target then return that converter.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Effects;
using System.Windows.Markup;
using System.Windows.Data;
using System.ComponentModel;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Linq.Expressions;


namespace SelriVo.Designer.XamlParser
{
    internal class BindingConvertor : ExpressionConverter
    {
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            // Only MarkupExtension is claimed; every other target type is refused here.
            if (destinationType == typeof(MarkupExtension))
                return true;
            return false;
        }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(MarkupExtension))
            {
                BindingExpression bindingExpression = value as BindingExpression;
                // Any other value, including null, throws instead of returning null.
                if (!(value is BindingExpression)) throw new Exception();
                return bindingExpression.ParentBinding;
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    internal static class EditorHelper
    {
        public static void Register<T, TC>()
        {
            Attribute[] attributes = new Attribute[1];
            TypeConverterAttribute attribute = new TypeConverterAttribute(typeof(TC));
            attributes[0] = attribute;
            // Adds to the attributes TypeDescriptor reports for T; T's own declared attributes are
            // untouched.
            TypeDescriptor.AddAttributes(typeof(T), attributes);
        }
    }

}
