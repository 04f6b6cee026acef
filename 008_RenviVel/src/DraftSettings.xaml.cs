/*
 * Builds the DraftSettings dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class DraftSettings : PlainDialog
    {
        public DraftSettings()
        {
            InitializeComponent();
        }
    }
}
