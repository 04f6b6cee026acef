using System;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ZwRibbonBase
{
    // The records the drawing feeds hand to the ribbon's combo boxes and lists.

    /// <summary>
    /// A layer of the layer combo; nIndex tells which column was edited (0 on, 1 freeze, 2 lock, 4 colour, 5 VP freeze).
    /// </summary>
    public class LayerInfo
    {
        public object ObjectId;
        public string LayerName;
        public Color LayerColor;
        public bool IsSwitchOn;
        public bool IsFrozen;
        public bool IsLocked;
        public bool IsModified;
        public bool IsLayFrozen;
        public int nIndex;

        public override string ToString()
        {
            return LayerName;
        }
    }

    /// <summary>
    /// A colour of the colour combo; zcColor is the host colour.
    /// </summary>
    public class LayerMetaInfo
    {
        public Color LayerColor;
        public string ColorName;
        public short ColorIndex;
        public object zcColor;

        public override string ToString()
        {
            return ColorName;
        }
    }

    public class LineTypeInfo
    {
        public string LtypeName;
        public object ObjId;
        public IntPtr hBitmap;

        public override string ToString()
        {
            return LtypeName;
        }
    }

    public class LineWeightInfo
    {
        public string LWName;
        public int LWValue;
        public IntPtr hBitmap;

        public override string ToString()
        {
            return LWName;
        }
    }

    public class FontMetaInfo
    {
        public object ObjectId;
        public string sName;
        public IntPtr bmpHandle;

        public override string ToString()
        {
            return sName;
        }
    }

    public class DimStyleInfo
    {
        public object ObjectId;
        public string sName;

        public override string ToString()
        {
            return sName;
        }
    }

    public class UCSInfo
    {
        public string szUcsName;
        public int ucsFlag;

        public override string ToString()
        {
            return szUcsName;
        }
    }

    public class ViewCoord
    {
        public int iType;
        public string sName;
        public ImageSource iImage;
    }

    /// <summary>
    /// An entry of the view list: Flag 0-9 a preset view, 10 a named model-space view, 11 a named paper-space view.
    /// </summary>
    public class ZwViewListInfo
    {
        public string ViewName;
        public int Flag;

        public override string ToString()
        {
            return ViewName;
        }
    }

    public class ViewportListInfo
    {
        public string sName;
        public string sCmd;
        public ImageSource iImage;
    }

    public class ShadeModelInfo
    {
        public int iType;
        public string sName;
        public string sCmd;
        public BitmapImage iImage;
    }

    public class ZwShadeModeComboInfo
    {
        public int Index;
        public string ShadeModeCommand;
        public string ShadeModeName;

        public override string ToString()
        {
            return ShadeModeName;
        }
    }

    public class CommandInfo
    {
        public string sCmdName;
        public string sCmd;

        public override string ToString()
        {
            return sCmdName;
        }
    }

    public class ZwFileInfo
    {
        public string FullName;
        public ImageSource PreImage;
    }
}
