/*
 * Builds the ETransmit dialog from markup after PlainDialog merged the skin.
 */
namespace RenviVel
{
    public partial class ETransmit : PlainDialog
    {
        public ETransmit()
        {
            InitializeComponent();
        }
    }
}
