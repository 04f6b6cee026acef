/*
 * Builds the ModifyTableStyle dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class ModifyTableStyle : PlainDialog
    {
        public ModifyTableStyle()
        {
            InitializeComponent();
        }
    }
}
