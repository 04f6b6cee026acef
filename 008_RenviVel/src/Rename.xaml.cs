/*
 * Builds the Rename dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Rename : PlainDialog
    {
        public Rename()
        {
            InitializeComponent();
        }
    }
}
