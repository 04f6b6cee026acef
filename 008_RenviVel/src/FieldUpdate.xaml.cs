/*
 * Builds the FieldUpdate dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class FieldUpdate : PlainDialog
    {
        public FieldUpdate()
        {
            InitializeComponent();
        }
    }
}
