/*
 * Builds the Appload dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Appload : PlainDialog
    {
        public Appload()
        {
            InitializeComponent();
        }
    }
}
