/*
 * Declares the handler signature for an event that carries a sender and publish UI arguments.
 */
namespace EvnoTec.ZaldeLix.Publishing
{
    public delegate void InitPublishOptionsDialogEventHandler(object sender, PublishUIEventArgs e);
}
