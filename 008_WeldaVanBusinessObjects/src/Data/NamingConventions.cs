/*
 * Normalises raw names into identifier-style words: lower-case the text, title-case each word with
 * the current culture, then strip every character outside A-Z, a-z and 0-9. The plural form
 * pluralises before title-casing, and the navigation form first drops a trailing " id" or " code".
 */
using System;
using System.Text.RegularExpressions;
using System.Data.Entity.Design.PluralizationServices;
using System.Globalization;
using WeldaVan.BusinessObjects.Data;

namespace WeldaVan.BusinessObjects.Data
{
    /// <remarks>
    /// This class currently supports (for the most part only) US English.
    /// </remarks>
    public static class NamingConventions
    {
        static PluralizationService pluralizer = PluralizationService.CreateService(CultureInfo.CurrentCulture);
        static Regex Replacements = new Regex("[^a-zA-Z0-9]");
        
        public static string FormatName(string name)
        {
            if (name == null) return name;
            // For example "SALES ORDER" becomes "sales order", then "Sales Order", then
            // "SalesOrder".
            return Replacements.Replace(CultureInfo.CurrentCulture.TextInfo.ToTitleCase(name.ToLower()), "");
        }

        public static string FormatNamePlural(string name)
        {
            return Replacements.Replace(CultureInfo.CurrentCulture.TextInfo.ToTitleCase(pluralizer.Pluralize(name.ToLower())), "");
        }

        public static string FormatNavigationPropertyName(string name)
        {
            // "customer id" is cut to "customer " and trimmed, giving "Customer"; the leading
            // space is required, so "paid" is left alone.
            if(name.EndsWith(" id",StringComparison.OrdinalIgnoreCase))
                name = name.Substring(0, name.Length - 2).Trim();
            else if (name.EndsWith(" code", StringComparison.OrdinalIgnoreCase))
                name = name.Substring(0, name.Length - 4).Trim();
            return Replacements.Replace(CultureInfo.CurrentCulture.TextInfo.ToTitleCase(name.ToLower()), "");
        }
    }
}
