/*
 * Builds the DimStyle dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class DimStyle : PlainDialog
    {
        public DimStyle()
        {
            InitializeComponent();
        }
    }
}
