using System.Collections.ObjectModel;
using RenviVel.Properties;

namespace RenviVel
{
    /// <summary>
    /// A cell style of a table style: its name, and whether the user made it.
    /// </summary>
    public class CellStyleItem
    {
        public string Name { get; set; }
        public bool IsUserDefined { get; set; }

        public CellStyleItem(string name, bool isUserDefined)
        {
            Name = name;
            IsUserDefined = isUserDefined;
        }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>
    /// The cell styles of a table style: the built-in Title, Header and Data first, the user's after them.
    /// </summary>
    public class myCellStyles : ObservableCollection<CellStyleItem>
    {
        public myCellStyles()
        {
            this.Add(new CellStyleItem(RenviVelRes.ID_Table_CellStyle_Title, false));
            this.Add(new CellStyleItem(RenviVelRes.ID_Table_CellStyle_Header, false));
            this.Add(new CellStyleItem(RenviVelRes.ID_Table_CellStyle_Data, false));
        }
    }
}
