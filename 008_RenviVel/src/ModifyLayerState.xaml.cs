/*
 * Builds the ModifyLayerState dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class ModifyLayerState : PlainDialog
    {
        public ModifyLayerState()
        {
            InitializeComponent();
        }
    }
}
