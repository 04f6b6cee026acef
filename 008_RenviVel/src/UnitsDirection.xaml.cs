/*
 * Builds the UnitsDirection dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class UnitsDirection : PlainDialog
    {
        public UnitsDirection()
        {
            InitializeComponent();
        }
    }
}
