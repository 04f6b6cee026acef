using System.Collections.Generic;

namespace ZwRibbonBase
{
    /// <summary>
    /// Receiver of the message bus.
    /// </summary>
    public interface IZwWpfMsg
    {
        void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam);
        void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam);
        void OnMessage(MsgType nId, object wParam, object lParam);
    }

    /// <summary>
    /// The ribbon as the host holds it. The host calls the ribbon's own public members; the CUI editor's
    /// "save workspace as" dialog calls CurrentWSSaveAs.
    /// </summary>
    public interface IRibbonUI
    {
        bool IsWSNameExist(string sWSName);
        void CurrentWSSaveAs(string sWsName);
    }

    /// <summary>
    /// A node of the customisation tree as the ribbon names it where it only passes the node on;
    /// every INode is one.
    /// </summary>
    public interface ZwNodeBase
    {
    }

    /// <summary>
    /// A node of the customisation tree.
    /// </summary>
    public interface INode : ZwNodeBase
    {
        void SetData(object data);
        object GetData();
        List<INode> GetSubNode();
        INode ParentNode();
        void Add(INode pChild);
        void ReMove(INode pChild);
        void Insert(INode pChild, INode pPreChild);
        int IndexOf(INode pNode);
        INode RootNode();
        List<INode> GetNodePath();
        void SetEntityNode(object zwNode);
        object GetEntityNode();
    }

    public interface IClone
    {
    }

    public interface IZwFile
    {
    }

    public interface IMnuFile : IZwFile
    {
    }

    /// <summary>
    /// A customisation (CUI) file.
    /// </summary>
    public interface ICUIFile
    {
        bool Load(string sFileName);
        bool Save(string sFileName);
    }

    public interface ICUIMenuFile
    {
    }

    public interface IZip
    {
    }

    public interface ICUIWorkSpace
    {
        bool IsCurrent();
        void SetCurrent();
        bool IsRibbonWorkspace();
    }

    /// <summary>
    /// The set of loaded CUI files and their workspaces.
    /// </summary>
    public interface ICUIMainTree
    {
    }

    public delegate void DGUpdateData(object data);

    /// <summary>
    /// A ribbon element: its CUI data, its control type and its command.
    /// </summary>
    public interface IWPFElement
    {
        void RefreshData();
    }

    public interface IRibbonMenu : IWPFElement
    {
    }

    /// <summary>
    /// A ribbon command: a macro with its name, images and help string.
    /// </summary>
    public interface ICommand
    {
        void Execute();
        string GetCommandID();
        void SetCommandID(string sID);
        string GetCommandName();
        void SetCommandName(string sName);
        void SetCommandText(string sText);
        void SetCommandParameter(object pParameter);
        string GetCommandImage(EnumImageSize eSize);
        void SetCommandImage(string sImage, EnumImageSize eSize);
        string GetHelpString();
        void SetHelpString(string sHelp);
    }

    public interface ITriggerSet
    {
    }

    public interface IDataTriggerSet : ITriggerSet
    {
    }

    public interface IDataProvider
    {
    }

    public interface ITrigger
    {
    }

    public interface ITriggerEdit
    {
    }

    public interface IDataTrigger : ITrigger
    {
    }
}
