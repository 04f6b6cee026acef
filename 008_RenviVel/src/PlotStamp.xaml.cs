namespace RenviVel
{
    using System.Windows;

    /// <summary>
    /// Interaction logic for PlotStamp.xaml
    /// </summary>
    public partial class PlotStamp : Window
    {
        /// <summary>
        /// Class constructor
        /// </summary>
        public PlotStamp()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        #region event handler
        /// <summary>
        /// Advanced Button Click Event Handler
        /// Show PlotStampAdvanced Dialog
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonAdvanced_Click(object sender, RoutedEventArgs e)
        {
            PlotStampAdvanced psAdvanced = new PlotStampAdvanced();
            psAdvanced.Owner = this;
            psAdvanced.ShowDialog();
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
        #endregion
    }
}
