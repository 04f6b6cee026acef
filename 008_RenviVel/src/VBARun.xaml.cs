/*
 * Builds the VBARun dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class VBARun : PlainDialog
    {
        public VBARun()
        {
            InitializeComponent();
        }
    }
}
