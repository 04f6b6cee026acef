/*
 * Builds the RightClickCustomize dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class RightClickCustomize : PlainDialog
    {
        public RightClickCustomize()
        {
            InitializeComponent();
        }
    }
}
