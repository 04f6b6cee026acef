/*
 * Kinds of event a custom ribbon control raises to its owner.
 */
namespace ZwRibbonControls
{
    //ComboBoxBase.RaiseEvent 可触发的事件
    public enum EnumEvent
    {
        DataUpdateEvent,
        DataManageEvent,
        DestroyEvent
    }
}
