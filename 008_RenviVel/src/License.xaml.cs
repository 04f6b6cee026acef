/*
 * Builds the License dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class License : PlainDialog
    {
        public License()
        {
            InitializeComponent();
        }
    }
}
