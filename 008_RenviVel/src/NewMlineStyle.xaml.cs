/*
 * Builds the NewMlineStyle dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class NewMlineStyle : PlainDialog
    {
        public NewMlineStyle()
        {
            InitializeComponent();
        }
    }
}
