/*
 * Builds the DimInspect dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class DimInspect : PlainDialog
    {
        public DimInspect()
        {
            InitializeComponent();
        }
    }
}
