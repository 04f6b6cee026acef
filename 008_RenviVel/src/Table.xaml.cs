/*
 * Builds the Table dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class Table : PlainDialog
    {
        public Table()
        {
            InitializeComponent();
        }
    }
}
