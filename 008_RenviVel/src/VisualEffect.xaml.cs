/*
 * Builds the VisualEffect dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class VisualEffect : PlainDialog
    {
        public VisualEffect()
        {
            InitializeComponent();
        }
    }
}
