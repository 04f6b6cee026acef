/*
 * Builds the Loft dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Loft : PlainDialog
    {
        public Loft()
        {
            InitializeComponent();
        }
    }
}
