/*
 * Builds the DwgProperties dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class DwgProperties : PlainDialog
    {
        public DwgProperties()
        {
            InitializeComponent();
        }
    }
}
