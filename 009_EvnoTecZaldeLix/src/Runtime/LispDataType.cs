/*
 * Assigns numeric type codes, every one between 5000 and 5021, to kinds of values exchanged with
 * Lisp, including list delimiters and dotted pairs.
 */
namespace EvnoTec.ZaldeLix.Runtime
{
    public enum LispDataType
    {
        Void = 5014,
        Int32 = 5010,
        Orientation = 5008,
        SelectionSet = 5007,
        Int16 = 5003,
        Double = 5001,
        Text = 5005,
        T_atom = 5021,
        Nil = 5019,
        DottedPair = 5018,
        ListEnd = 5017,
        ListBegin = 5016,
        Point3d = 5009,
        ObjectId = 5006,
        Angle = 5004,
        Point2d = 5002,
        None = 5000,
    }
}
