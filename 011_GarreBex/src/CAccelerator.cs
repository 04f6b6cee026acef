/*
 * Holds one shortcut entry: its ID, key and command. Its string form is the key alone.
 */
namespace GarreBex
{
    /// <summary>
    /// 快捷键项
    /// </summary>
    class CAccelerator
    {
        internal string sID;
        internal string sKey;
        internal string sCommand;
        public override string ToString()
        {
            return sKey;
        }
    }
    
    
   
}
