/*
 * Turns a user's security category into its display label for WPF bindings, and turns a label back
 * into a category, so the five known levels round-trip through the UI text.
 */
using System;
using System.Windows.Data;
using SelriVo.Runtime.ScadaServices;

namespace SelriVo.Runtime.Converters
{
    public class UserLevelConverter : IValueConverter
    {
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
        // The direct cast expects the bound value to be a boxed UserSecurityCategories, and a
        // value of any other type throws InvalidCastException.
        UserSecurityCategories myValue = (UserSecurityCategories)value;
        switch (myValue)
        {
            case UserSecurityCategories.Admin:
                return Strings.STRING_SECURITYLEVEL_ADMIN;
            case UserSecurityCategories.Manager:
                return Strings.STRING_SECURITYLEVEL_MANAGER;
            case UserSecurityCategories.Supervisor:
                return Strings.STRING_SECURITYLEVEL_SUPERVISOR;
            case UserSecurityCategories.Maintainer:
                return Strings.STRING_SECURITYLEVEL_MAINTAINER;
            case UserSecurityCategories.Guest:
                return Strings.STRING_SECURITYLEVEL_GUEST;
            // Any category other than the five listed shows as an empty label instead of failing.
            default:
                    return "";
            }
        }



        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The comparisons are exact, against the same label strings Convert returns. Any text
            // that matches none of them falls back to Guest.
            string myValue = (string)value;
            if (myValue == Strings.STRING_SECURITYLEVEL_ADMIN)
                return UserSecurityCategories.Admin;
            else if (myValue == Strings.STRING_SECURITYLEVEL_MANAGER)
                return UserSecurityCategories.Manager;
            else if (myValue == Strings.STRING_SECURITYLEVEL_SUPERVISOR)
                return UserSecurityCategories.Supervisor;
            else if (myValue == Strings.STRING_SECURITYLEVEL_MAINTAINER)
                return UserSecurityCategories.Maintainer;
            else if (myValue == Strings.STRING_SECURITYLEVEL_GUEST)
                return UserSecurityCategories.Guest;
            else
                return UserSecurityCategories.Guest;
        }
    }
}
