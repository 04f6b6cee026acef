/*
 * Builds the Tolerance dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Tolerance : PlainDialog
    {
        public Tolerance()
        {
            InitializeComponent();
        }
    }
}
