using System.Globalization;
using RenviVel.Properties;

namespace RenviVel
{
    /// <summary>
    /// The language of the dialog boxes.
    /// </summary>
    public static class Ini
    {
        /// <summary>
        /// Makes the resource strings those of a culture, given by name ("zh-CN") or by locale id ("2052").
        /// An unknown culture throws CultureNotFoundException and leaves the language as it was.
        /// </summary>
        public static void SetCulture(string culture)
        {
            int lcid;
            if (int.TryParse(culture, NumberStyles.Integer, CultureInfo.InvariantCulture, out lcid))
            {
                RenviVelRes.Culture = new CultureInfo(lcid);
            }
            else
            {
                RenviVelRes.Culture = new CultureInfo(culture);
            }
        }
    }
}
