/*
 * Builds the UCSManager dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class UCSManager : PlainDialog
    {
        public UCSManager()
        {
            InitializeComponent();
        }
    }
}
