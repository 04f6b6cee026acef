/*
 * Builds the Find dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Find : PlainDialog
    {
        public Find()
        {
            InitializeComponent();
        }
    }
}
