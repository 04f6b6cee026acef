using System;
using System.Windows;

namespace RenviVel
{
    /// <summary>
    /// The skin of the dialog boxes: each dialog merges it into its resources in its constructor.
    /// </summary>
    public static class RenviVelSkin
    {
        private static ResourceDictionary m_CurrentSkin;

        /// <summary>
        /// The current skin (Black, the default), loaded once; never null.
        /// </summary>
        public static ResourceDictionary CurrentSkinResourceDictionary
        {
            get
            {
                if (m_CurrentSkin == null)
                {
                    ResourceDictionary skin = new ResourceDictionary();
                    skin.Source = new Uri("pack://application:,,,/RenviVel;component/Black.xaml", UriKind.Absolute);
                    m_CurrentSkin = skin;
                }
                return m_CurrentSkin;
            }
        }
    }
}
