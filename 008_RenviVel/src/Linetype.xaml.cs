/*
 * Builds the Linetype dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Linetype : PlainDialog
    {
        public Linetype()
        {
            InitializeComponent();
        }
    }
}
