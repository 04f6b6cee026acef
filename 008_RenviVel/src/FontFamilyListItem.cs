using System.Globalization;
using System.Windows.Markup;
using System.Windows.Media;
using RenviVel.Properties;

namespace RenviVel
{
    /// <summary>
    /// A font family as a font list shows it.
    /// </summary>
    public class FontFamilyListItem
    {
        private readonly FontFamily m_FontFamily;

        public FontFamilyListItem(FontFamily fontFamily)
        {
            m_FontFamily = fontFamily;
        }

        /// <summary>
        /// The family's name in the dialogs' language, else its English name, else its source.
        /// </summary>
        public string Text
        {
            get
            {
                CultureInfo culture = RenviVelRes.Culture ?? CultureInfo.CurrentUICulture;
                string name;
                if (m_FontFamily.FamilyNames.TryGetValue(XmlLanguage.GetLanguage(culture.IetfLanguageTag), out name)
                    || m_FontFamily.FamilyNames.TryGetValue(XmlLanguage.GetLanguage("en-us"), out name))
                {
                    return name;
                }
                return m_FontFamily.Source;
            }
        }
    }
}
