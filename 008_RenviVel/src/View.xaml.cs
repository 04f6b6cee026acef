/*
 * Builds the View dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class View : PlainDialog
    {
        public View()
        {
            InitializeComponent();
        }
    }
}
