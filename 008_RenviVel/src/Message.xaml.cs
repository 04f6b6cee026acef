using System.Windows;
using RenviVel.Properties;

namespace RenviVel
{
    /// <summary>
    /// The activation dialogs' message box: a text and OK, in the activation style.
    /// </summary>
    public partial class Message : Window
    {
        public Message(string message)
        {
            Resources.MergedDictionaries.Add(ZwActivationResource.GetResource());
            InitializeComponent();
            Title = RenviVelRes.ID_Message_Title;
            tb_message.Text = message;
        }

        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }
    }
}
