/*
 * Builds the Lineweight dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Lineweight : PlainDialog
    {
        public Lineweight()
        {
            InitializeComponent();
        }
    }
}
