namespace RenviVel
{
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Ink;
    using System.Windows.Media.Animation;

    /// <summary>
    /// Interaction logic for ImageAdjust.xaml
    /// </summary>
    public partial class ImageAdjust : Window
    {
        /// <summary>
        /// Class constructor
        /// </summary>
        public ImageAdjust()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        /// <summary>
        /// OK Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            this.Close();
        }

        /// <summary>
        /// Cancel Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
