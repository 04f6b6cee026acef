/*
 * Builds the PointStyle dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class PointStyle : PlainDialog
    {
        public PointStyle()
        {
            InitializeComponent();
        }
    }
}
