/*
 * Builds the About dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class About : PlainDialog
    {
        public About()
        {
            InitializeComponent();
        }
    }
}
