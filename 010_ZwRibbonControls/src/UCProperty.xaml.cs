/*
 * Shows the properties of the selected customization object as a two-column grid of captions and
 * editors, and keeps that grid in step with the shared message center. The control registers for a
 * range of message IDs when it is built, and OnMessage reacts to them. Most cases end in SetData,
 * which clears the grid and rebuilds it: three fixed rows for an INode, or one caption and editor
 * per property through GetSourcePropertyData. m_proValues maps each property key to its editor. It
 * is filled by the rebuild and read by the file-dialog case, which writes chosen image paths into
 * those editors. UnInit unregisters the control and drops the shown object, the linked macro and
 * the editor map.
 */
namespace ZwRibbonControls
{
	#region namespace using
	using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using ZwRibbonBase;
    using GarreBex;
    using ZwRibbonControls.CUIControls;
	#endregion
	/// <summary>
	/// UCProperty.xaml 的交互逻辑
	/// </summary>
	public partial class UCProperty : ZwUCBase, IZwWpfMsg
	{
		#region "构造处理函数
		/// <summary>
		/// 构造处理函数
		/// </summary>
		public UCProperty()
		{
			//加载Xaml文件
			this.InitializeComponent();

			//属性面板初始化
			Init();

			this.MouseLeftButtonDown += new MouseButtonEventHandler(UCProperty_MouseLeftButtonDown);
		}

		private void UCProperty_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			// Only clicks on the control's own surface take focus. Clicks on a child editor such
			// as a TextBox or ComboBox leave focus there.
			if (e.Source.Equals(this))
			{
				this.Focus();
			}
		}
		#endregion

		#region "初始化"
		/// <summary>
		/// 属性面板初始化
		/// </summary>
		private void Init()
		{
			BtnLabel.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3460");

			BtnLabel.HorizontalContentAlignment = HorizontalAlignment.Left;
			// Subscribes this control to the message ID range bounded by 2001000 and 2001079 on
			// the shared center, so OnMessage receives them until UnInit calls UnRegist.
			m_MsgCenter.RegistObject(this, 2001000, 2001079);
		}
		#endregion

		#region "消息响应"
		/// <summary>
		/// 发送信息
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="oTarget"></param>
		/// <param name="nId"></param>
		/// <param name="wParam"></param>
		/// <param name="lParam"></param>
		public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
		{
			m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
		}

		/// <summary>
		/// 发送信息
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="oTarget"></param>
		/// <param name="nId"></param>
		/// <param name="wParam"></param>
		/// <param name="lParam"></param>
		public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
		{
			m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
		}
        /// <summary>
		/// 消息响应
		/// </summary>
		/// <param name="nId"></param>
		/// <param name="wParam"></param>
		/// <param name="lParam"></param>
		public void OnMessage(MsgType nId, object wParam, object lParam)
		{
			switch (nId)
			{
				case MsgType.Msg_DoCmd_ListBoxSelectsChange:
					SetData(wParam);
					break;

				case MsgType.Msg_DoCmd_FileSelectDlg:
					// Any exception in this case is discarded and the message has no further
					// effect, for example a failed cast of lParam or an indexer lookup of an image
					// key that is absent.
					try
					{
						// The image editors exist only while an object with those properties is
						// shown. If neither key is present, the chosen file is ignored.
						if ((!m_proValues.Keys.Contains("SmallImage")) && (!m_proValues.Keys.Contains("LargeImage")))
						{
							return;
						}

						// lParam selects the target: 1 fills the small-image editor, 2 the large
						// one, and 0 both. For example, lParam 2 with both keys present sets
						// LargeImage's text and returns, skipping the refresh below. Only the 0
						// path, or a 1 or 2 whose entry is null, reaches it.
						if ((int)lParam == 1 && m_proValues["SmallImage"] != null)
						{
							(m_proValues["SmallImage"] as TextBox).Text = wParam.ToString();
							return;
						}

						if ((int)lParam == 2 && m_proValues["LargeImage"] != null)
						{
							(m_proValues["LargeImage"] as TextBox).Text = wParam.ToString();
							return;
						}
						if ((int)lParam == 0)
						{
							(m_proValues["SmallImage"] as TextBox).Text = wParam.ToString();
							(m_proValues["LargeImage"] as TextBox).Text = wParam.ToString();
						}

						// Only menu macros ask the CUI list to redraw their button picture, and
						// the macro is passed as wParam.
						if (m_data is ZwMenuMacro)
						{
							SendMessage(null, null, MsgType.Msg_CUIList_RefreshButtonPic, m_data, null);
						}
					}
					catch (Exception)
					{
					}
					break;
				case MsgType.Msg_From_CustomProperty_ToolBar:
					// Toolbar toggle buttons carry their ribbon element in objData. A button whose
					// objData is not a ZwRibbonElement leaves the grid unchanged.
					if (wParam is CUIToggleButton && (wParam as CUIToggleButton).objData != null)
					{
						var obj = (wParam as CUIToggleButton).objData as ZwRibbonElement;
						if (obj == null)
						{
							break;
						}
						SetData(obj);
					}
					else if (wParam is CUICustomToggleButton && (wParam as CUICustomToggleButton).objData != null)
					{
						var obj = (wParam as CUICustomToggleButton).objData as ZwRibbonElement;
						if (obj == null)
						{
							break;
						}
						SetData(obj);
					}

					break;

				case MsgType.Msg_DoCmd_Property_Refresh:
				case MsgType.Msg_DoCmd_Property_Reload:
					// Rebuilds from the current object. If m_data is null, SetData only clears the
					// grid.
					SetData(m_data);
					break;

				case MsgType.Msg_DoCmd_CUIPreView_ElementChange:
					if (m_data != null)
					{
						SetData(m_data);
					}
					break;

				case MsgType.Msg_ToolBar_CommandChanged:
					// Stores the linked command object without redrawing. SetData checks it right
					// after requesting a macro by ID.
					m_CmdData = wParam as ZwCUIObjectBase;
					break;

				case MsgType.Msg_From_ProFunc_UpdateFile:
					break;
			}
		}
		#endregion

		#region //属性数据成员
		/// <summary>
		/// Holds the object last rebuilt from a ZwCUIObjectBase. An INode or any other value does
		/// not replace it, so Refresh and Reload redraw that earlier object again.
		/// </summary>
		ZwCUIObjectBase m_data = null;
		/// <summary>
		/// The menu macro linked through a MenuMacroID property. Its only non-null assignment in
		/// this class is in OnMessage.
		/// </summary>
		ZwCUIObjectBase m_CmdData = null;
        CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
		/// <summary>
		/// Maps each property key to the editor showing it. A key already present is skipped, so on
		/// duplicates the first object's editor wins.
		/// </summary>
		Dictionary<string, object> m_proValues = new Dictionary<string, object>();
		const string STRING_PROPERTY = "Properties";
		#endregion
		public void UnInit()
		{
            // After unregistering, messages no longer reach OnMessage. The grid children are left
            // in place.
            m_MsgCenter.UnRegist(this);
            m_data = null;
            m_CmdData = null;
            m_proValues.Clear();
		}

		#region 
		/// <summary>
		/// 设置数据
		/// </summary>
		/// <param name="data">对象</param>
		public void SetData(object data)
		{
            //发送消息清空扩展属性界面
            SendMessage(null, null, MsgType.Msg_Reset_CUS_Extends, "", null);
			// An INode gets a fixed three-row layout of captions and text boxes filled from its
			// CUI file: the menu file name in the first two rows and the full path in the third.
			// It does not replace m_data.
			if (data is INode)
			{
				m_proValues.Clear();
				grid.Children.Clear();
				grid.RowDefinitions.Clear();

				RowDefinition row;
				for (int i = 0; i < 3; i++)
				{
					row = new RowDefinition();
					row.Height = GridLength.Auto;
					grid.RowDefinitions.Add(row);
				}

                var cuifile = (data as ZwMenuNode).CUIFile as ZaldeLixCUIFile;

                string strMenuGroup = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3462").ToString();
                string strLoadState = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3828").ToString();
                string strLoadPath = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3795").ToString();

                {
                    var tb = new TextBlock();
                    tb.Text = strMenuGroup;
                    var tbValue = new TextBox();
                    tbValue.Text = cuifile.MenuFileName;
                    System.Windows.Controls.Grid.SetRow(tb, 0);
                    System.Windows.Controls.Grid.SetColumn(tb, 0);
                    grid.Children.Add(tb);

                    System.Windows.Controls.Grid.SetRow(tbValue, 0);
                    System.Windows.Controls.Grid.SetColumn(tbValue, 1);
                    grid.Children.Add(tbValue);

                    var tbLst = new TextBlock();
                    tbLst.Text = strLoadState;
                    var tbLstValue = new TextBox();
                    tbLstValue.Text = cuifile.MenuFileName;
                    System.Windows.Controls.Grid.SetRow(tbLst, 1);
                    System.Windows.Controls.Grid.SetColumn(tbLst, 0);
                    grid.Children.Add(tbLst);

                    System.Windows.Controls.Grid.SetRow(tbLstValue, 1);
                    System.Windows.Controls.Grid.SetColumn(tbLstValue, 1);
                    grid.Children.Add(tbLstValue);

                    var LstPath = new TextBlock();
                    LstPath.Text = strLoadPath;
                    var LstPathValue = new TextBox();
                    LstPathValue.Text = cuifile.FullFileName;

                    System.Windows.Controls.Grid.SetRow(LstPath, 2);
                    System.Windows.Controls.Grid.SetColumn(LstPath, 0);
                    grid.Children.Add(LstPath);

                    System.Windows.Controls.Grid.SetRow(LstPathValue, 2);
                    System.Windows.Controls.Grid.SetColumn(LstPathValue, 1);
                    grid.Children.Add(LstPathValue);
                }
				
				this.UpdateLayout();
				return;
			}

			// Anything that is neither an INode nor a ZwCUIObjectBase, including null, empties the
			// grid but leaves m_data as it was.
			if (!(data is ZwCUIObjectBase))
			{
				m_proValues.Clear();
				grid.Children.Clear();
				grid.RowDefinitions.Clear();
				return;
			}
            m_proValues.Clear();
            grid.Children.Clear();
            grid.RowDefinitions.Clear();
			m_data = data as ZwCUIObjectBase;
			// nLevel is the next free grid row. It is passed by ref so the macro's properties
			// continue below the object's own.
			int nLevel = 0;
			GetSourcePropertyData(m_data, ref nLevel);

            if (m_data.GetProperties().m_properties.Keys.Contains("MenuMacroID"))
            {
                // m_CmdData is cleared first so a macro from an earlier object is never appended.
                // If nothing set it during the request, only the object's own rows remain and
                // UpdateLayout is skipped.
                m_CmdData = null;
                ZwPropertyInfo p = m_data.GetProperties().m_properties["MenuMacroID"] as ZwPropertyInfo;
                m_MsgCenter.SendMessage(null, null, MsgType.Msg_DoCmd_Get_MenuMacro_ByID, p.value, null);
                if (m_CmdData == null)
                {
                    return;
                }
                GetSourcePropertyData(m_CmdData, ref nLevel);
            }

			this.UpdateLayout();
		}

		private void GetSourcePropertyData(ZwCUIObjectBase data, ref int nLevel)
		{
			ZwObjectPropertes proInfo = data.GetProperties();
			// One Auto row is added per property before duplicates are filtered, so skipped keys
			// leave empty zero-height rows. For example, 3 object properties plus a macro with 4,
			// 2 of them repeated, define 7 rows, fill 5 and leave nLevel at 5.
			for (int i = 0; i < proInfo.m_properties.Count; i++)
			{
				RowDefinition row = new RowDefinition();
				row.Height = GridLength.Auto;
				grid.RowDefinitions.Add(row);
			}

			foreach (var pro in proInfo.m_properties)
			{
				if (m_proValues.Keys.Contains(pro.Key))
					continue;
				var info = pro.Value as ZwPropertyInfo;
				var tb = new TextBlock();
				System.Windows.Controls.Grid.SetRow(tb, nLevel);
				System.Windows.Controls.Grid.SetColumn(tb, 0);

				// The caption comes from the resource ID mapped to the property name. When the
				// resource lookup returns null, the raw name is shown.
				var title = ZwWpfHelp.m_ResCenter.GetResource(ZwPropertyInfo.G_ProString_Map[info.sName]);
				string strTitle = title == null ? info.sName : title.ToString();
				tb.Text = strTitle;

                if (String.Compare(info.sName, "Command", true) == 0)
                {
                    String sCommand = info.value.ToString();

                    // A command that is empty or equal to ^C^C, ignoring case, is not checked.
                    // Otherwise the upper-cased, trimmed text is tested against the exclusion list
                    // for the current product type. Any list entry it contains sends
                    // Msg_Reset_CUS_Extends with the formatted warning. Product types other than
                    // the two listed send nothing.
                    if (!String.IsNullOrEmpty(sCommand) && String.Compare(sCommand, "^C^C", true) != 0)
                    { 
                        sCommand = sCommand.ToUpper().Trim();

                        String strMsg = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3829").ToString();
                        String strProduct = String.Empty;
       
                        switch (ZwUCHelp.m_ProdType)
                        {
                        case ProdType.PT_CAD:
                                strProduct = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3830").ToString();
                                strMsg = String.Format(strMsg, strProduct);

                                if (ZwUCHelp.m_STDExcludeCMD.Find(s => sCommand.Contains(s)) != null)
                                {
                                    SendMessage(null, null, MsgType.Msg_Reset_CUS_Extends, strMsg, null);
                                }
                                break;
                            case ProdType.PT_Mechanical:
                                strProduct = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3831").ToString();
                                strMsg = String.Format(strMsg, strProduct);

                                if (ZwUCHelp.m_LITExcludeCMD.Find(s => sCommand.Contains(s)) != null)
                                {
                                    SendMessage(null, null, MsgType.Msg_Reset_CUS_Extends, strMsg, null);                                 
                                }
                                break;
                        }
                    }             
                }
			
				// Combo properties get a combo box whose selection change requests a preview
				// update; all others get a ZwTextBox. Both editors are built from the object, the
				// key and the info, and each filled row advances nLevel by one.
				if (info.eProperty == EnumPropertyType.PT_COMBO)
				{
					var zwCmb = new ZwPropertyInfoComboBox(data, pro.Key, info);
					zwCmb.SelectionChanged += new SelectionChangedEventHandler(zwCmb_SelectionChanged);
					System.Windows.Controls.Grid.SetRow(zwCmb, nLevel);
					System.Windows.Controls.Grid.SetColumn(zwCmb, 1);
					m_proValues.Add(pro.Key, zwCmb);
					grid.Children.Add(tb);
					grid.Children.Add(zwCmb);
					nLevel++;
				}
				else
				{
					var tbValue = new ZwTextBox(data, pro.Key, info);
					System.Windows.Controls.Grid.SetRow(tbValue, nLevel);
					System.Windows.Controls.Grid.SetColumn(tbValue, 1);
					m_proValues.Add(pro.Key, tbValue);
					grid.Children.Add(tb);
					grid.Children.Add(tbValue);
					nLevel++;

                    // Image properties also push their current path to the icon list, with this
                    // control as the sender.
                    if (pro.Key.Contains("SmallImage") || pro.Key.Contains("LargeImage"))
                    {
                        SendMessage(this, null, MsgType.Msg_DoCmd_UpdateIconList, tbValue.Text, null);
                    }

					// A newly created macro gets focus on its Name box only once. Focusing is
					// deferred through the dispatcher so it runs after the current rebuild, and
					// IsNewCommand is cleared so later rebuilds do not refocus.
					if (String.Compare(pro.Key, "Name", true) == 0 && data is ZwMenuMacro && (data as ZwMenuMacro).IsNewCommand)
					{
						tbValue.Dispatcher.BeginInvoke(new Action(() => { tbValue.Focus(); }));
						(data as ZwMenuMacro).IsNewCommand = false;
					}
				}
				
			}
		}

		void zwCmb_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// This handler passes no value. It only asks for the preview to be updated.
			SendMessage(null, null, MsgType.Msg_DoCmd_UpdatePreView, null, null);
		}
		#endregion

	}
}
