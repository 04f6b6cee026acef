// Stand-in for the CAD host's managed API: the table and multileader styles a drawing keeps in its named
// dictionaries (ACAD_TABLESTYLE, ACAD_MLEADERSTYLE), which the ribbon's style lists read; a new drawing has a
// "Standard" style of each, current.
namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class TableStyle : DBObject { }

    public partial class MLeaderStyle : DBObject { }

    public partial class Database
    {
        private void AddStandardStyles()
        {
            SetVarQuietly("CTABLESTYLE", ((DBDictionary)Find(TableStyleDictionaryId.Value)).SetAt("Standard", new TableStyle()));
            SetVarQuietly("CMLEADERSTYLE", ((DBDictionary)Find(MLeaderStyleDictionaryId.Value)).SetAt("Standard", new MLeaderStyle()));
        }
    }
}
