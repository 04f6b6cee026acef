/*
 * Connects the ribbon's custom controls to the host through the *Net helper objects: layer, table
 * style, multileader style, visual style, UCS, named view and viewport selectors, the undo and
 * redo split buttons, the circle-side spinner and the find-text box. Each control gets a
 * MessageProcudureEvent handler that reloads its items from a helper when the host reports a
 * change. A SelectionChanged, click or key handler sends the user's choice back, either as a
 * helper call or as a command string to wrapperObj.ExecuteCommand. A programmatic refresh also
 * raises SelectionChanged, so each pair shares a guard flag (NeedSetValue, CanSendMsg,
 * NeedSetCurVs, bCanCurSelSendMsg, bResetValue) that keeps the refresh from being sent back as a
 * pick.
 */
namespace ZwRibbonControls
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Documents;
	using System.Windows.Input;
	using System.Windows.Media;
	using System.Windows.Media.Animation;
	using System.Windows.Controls.Primitives;
	using CppInteropWrapper;
	using System.Windows.Threading;
	using ZwRibbonBase;
	using GarreBex;
	using EvnoTec.Controls.ZwRibbon;
	
	/// <summary>
	/// Interaction logic for CuiRibbon.xaml
	/// </summary>
	public partial class CuiRibbon : IRibbonUI,IZwWpfMsg
	{
		#region layer
		/// <summary>
		/// Applies the layer picked in the layer combo, and does nothing while NeedSetValue is
		/// false, which is how the refresh code selects items without applying them again. If the
		/// combo reports LayerStateBeChanging, or LayerNet.SetLayer returns false, the combo is
		/// reset to the single layer LayerNet reports for display. The guard is cleared around that
		/// reset so the reset's own SelectionChanged returns here at once instead of calling
		/// SetLayer.
		/// </summary>
		private void layer_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox4Layer tbs = sender as ZwComboBox4Layer;
			if (tbs.SelectedItem == null) return;
			LayerInfo li = tbs.SelectedItem as LayerInfo;
			if (!(li != null && LayerNet.NeedSetValue) ) return;
			bool flag = false;
			if (!tbs.LayerStateBeChanging)
			{
				flag = LayerNet.SetLayer(li);
			}
			if(!flag)
			{
				LayerNet.NeedSetValue = false;
				LayerInfo b_li = LayerNet.GetDisplayLayerInfo();
				tbs.Items.Clear();
				// Items.Add returns the new item's position, which is 0 because the list was just
				// cleared; with no display layer the index is -1 and nothing is selected.
				int index = (b_li==null) ? -1 : tbs.Items.Add(b_li);
				tbs.SelectedIndex = index;
				LayerNet.NeedSetValue = true;
			}
		}
	    /// <summary>
	    /// Refreshes the layer combo from LayerNet on the layer messages, leaving at most one item,
	    /// the display layer, in the list; the selection is set with NeedSetValue off so
	    /// layer_SelectionChanged ignores it.
	    /// </summary>
	    private void layer_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4Layer tbs = sender as ZwComboBox4Layer;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.Msg02002001:
					{
						tbs.Items.Clear();
						LayerInfo li = LayerNet.GetDisplayLayerInfo();
						if(li != null)
						{
							tbs.Items.Add(li);
						}
						// IndexOf gives 0 for the layer just added; -1 clears the selection when
						// no layer was added.
						int index = (li==null) ? -1 : tbs.Items.IndexOf(li);	
						LayerNet.NeedSetValue = false;
						tbs.SelectedIndex = index;
						LayerNet.NeedSetValue = true;
						// Only this message sets NeedUpdateContent; the refresh cases below leave
						// it as it is.
						LayerNet.NeedUpdateContent = true;
					}
					break;
				case MsgType.Msg02002002:
				case MsgType.Msg02002103:
				case MsgType.Msg02002104:
					{
						// Skipped while the drop-down is open, so the list the user is looking
						// through is not replaced.
						if (tbs.IsDropDownOpen) return;
						LayerInfo li = LayerNet.GetDisplayLayerInfo();
						tbs.Items.Clear();
						int index = (li == null) ? -1 : tbs.Items.Add(li);
						LayerNet.NeedSetValue = false;
						tbs.SelectedIndex = index;
						LayerNet.NeedSetValue = true;
					}
					break;
				case MsgType.Msg02002107:
					{
						// Passes the current tile mode from ZwDocNet to the combo's Switch.
						tbs.Switch(ZwDocNet.GetTileMode());
					}
					break;

				default:
					break;
			}
		}
		#endregion

		#region undo redo
		/// <summary>
		/// A plain click on the split button redoes one step; Handled stops the click from also
		/// reaching parent elements.
		/// </summary>
		private void Redo_Click(object sender, RoutedEventArgs e)
		{
			wrapperObj.ExecuteCommand("^C^C_.mredo 1",-1);	
			e.Handled = true;
		}
		private void Undo_Click(object sender, RoutedEventArgs e)
		{
			wrapperObj.ExecuteCommand("^C^C_.undo 1",-1);	
			e.Handled = true;
		}
		/// <summary>
		/// Mirrors the undo button's enabled state into RedoUndoNet on every change, including the
		/// one OnMessage makes for RIBBON_UNDO_ENABLE.
		/// </summary>
		private void m_qtUndo_IsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if (m_qtUndo != null)
			{
				RedoUndoNet.SetUndoEnabled(m_qtUndo.IsEnabled);
			}
		}
		private void m_qtRedo_IsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if (m_qtRedo != null)
			{
				RedoUndoNet.SetRedoEnabled(m_qtRedo.IsEnabled);
			}
		}
		/// <summary>
		/// Undoes every step down to the clicked history entry. Tag holds the entry's zero-based
		/// position, so the step count is Tag + 1: the third entry (Tag 2) sends _.undo 3. The
		/// incremented count is written back into Tag, and the drop-down builds fresh entries each
		/// time it opens.
		/// </summary>
		private void ID_QTUndo_Click(object sender, RoutedEventArgs e)
		{
			RibbonMenuItem item = (sender as RibbonMenuItem);
			if (item != null)
			{
				int num = (int)item.Tag;
				item.Tag = ++num;
				wrapperObj.ExecuteCommand("^C^C_.undo " + item.Tag.ToString(),-1);
			}
			e.Handled = true;
		}
		/// <summary>
		/// Counts the same way as the undo entries: Tag 0 sends _.mredo 1.
		/// </summary>
		private void ID_QTRedo_Click(object sender, RoutedEventArgs e)
		{
			RibbonMenuItem item = (sender as RibbonMenuItem);
			if (item != null)
			{
				int num = (int)item.Tag;
				item.Tag = ++num;
				wrapperObj.ExecuteCommand("^C^C_.mredo " + item.Tag.ToString(),-1);
			}
			e.Handled = true;
		}
		/// <summary>
		/// Rebuilds the undo menu on every opening from RedoUndoNet's history, one entry per string
		/// in history order, each tagged with its index so clicks and hover highlighting can count
		/// steps.
		/// </summary>
		private void ID_QTUndo_DropDownOpened(object sender, EventArgs e)
		{
			RibbonSplitButton qtUndo = sender as RibbonSplitButton;
			qtUndo.Items.Clear();
			List<string> undoHistory = RedoUndoNet.GetUndoHistory();
			for(int i = 0;i < undoHistory.Count;i++)
			{
				CommandInfo item =new CommandInfo();
				item.sCmdName = undoHistory[i];
				item.sCmd = "";
				Add2Undo(item, qtUndo, i);
			}
		}
		private void ID_QTUndo_DropDownClosed(object sender, EventArgs e)
		{
		}
		/// <summary>
		/// Builds the redo menu the same way from RedoUndoNet's redo history.
		/// </summary>
		private void ID_QTRedo_DropDownOpened(object sender, EventArgs e)
		{
			RibbonSplitButton qtRedo = sender as RibbonSplitButton;
			qtRedo.Items.Clear();
			List<string> redoHistory = RedoUndoNet.GetRedoHistory();
			for(int i = 0;i < redoHistory.Count;i++)
			{
				CommandInfo item =new CommandInfo();
				item.sCmdName = redoHistory[i];
				item.sCmd = "";
				Add2Redo(item, qtRedo, i);
			}
		}
		private void ID_QTRedo_DropDownClosed(object sender, EventArgs e)
		{
		}
		/// <summary>
		/// Limits the split button's drop-down to 200 units tall by finding PART_Popup in its
		/// applied template; if the template has no such part, the height is left unchanged.
		/// </summary>
		private void RedoUndo_Loaded(object sender, RoutedEventArgs e)
		{
			RibbonSplitButton rb = sender as RibbonSplitButton;
			Popup p = rb.Template.FindName("PART_Popup", rb) as Popup;

			if (p != null)
			{
				p.MaxHeight = 200;
			}
		}
		/// <summary>
		/// Builds one redo history entry styled by RibbonMenuItem4RedoUndo from the second merged
		/// resource dictionary, with the CommandInfo as header and its list position as Tag; sender
		/// must be the RibbonSplitButton being filled.
		/// </summary>
		private void Add2Redo(CommandInfo cmd,object sender,int redoIndex)
		{
			RibbonMenuItem item = new RibbonMenuItem();
			var style = this.Resources.MergedDictionaries[1]["RibbonMenuItem4RedoUndo"];
			
			item.OverridesDefaultStyle = true;
			item.Style = style as Style;
			item.MouseEnter += new MouseEventHandler(item_MouseEnter);
			item.Click += new RoutedEventHandler(ID_QTRedo_Click);
			item.Header = cmd;
			item.Tag = redoIndex;
			item.Margin = new Thickness(1d);
			(sender as RibbonSplitButton).Items.Add(item);
		}
		/// <summary>
		/// Same construction as Add2Redo, but the entry's click runs ID_QTUndo_Click.
		/// </summary>
		private void Add2Undo(CommandInfo cmd,object sender,int undoIndex)
		{
			RibbonMenuItem item = new RibbonMenuItem();
			var style = this.Resources.MergedDictionaries[1]["RibbonMenuItem4RedoUndo"];

			item.OverridesDefaultStyle = true;
			item.Style = style as Style;
			item.MouseEnter += new MouseEventHandler(item_MouseEnter);
			item.Click += new RoutedEventHandler(ID_QTUndo_Click);
			item.Header = cmd;
			item.Tag = undoIndex;
			item.Margin = new Thickness(1d);
			(sender as RibbonSplitButton).Items.Add(item);
		}
		/// <summary>
		/// When the entry under the mouse is highlighted, paints every entry with a smaller Tag
		/// with the mouse-over brushes and all others white. Hovering the entry with Tag 3
		/// therefore marks entries 0 to 2, which together with the hovered one are the four steps a
		/// click would send. The entries are reached through the hovered item's Parent, which has
		/// to be the split button.
		/// </summary>
		private void item_MouseEnter(object sender, MouseEventArgs e)
		{
			int curTag = Convert.ToInt32((sender as RibbonMenuItem).Tag);
			if ((sender as RibbonMenuItem).IsHighlighted)
			{
				foreach (RibbonMenuItem item in ((sender as RibbonMenuItem).Parent as RibbonSplitButton).Items)
				{
					if (Convert.ToInt32(item.Tag) < curTag)
					{
						item.BorderBrush = this.m_ItemMouseOverBorder;
						item.Background = this.m_ItemMouseOverBrush;
					}
					else
					{
						item.BorderBrush = new SolidColorBrush(Colors.White);
						item.Background = new SolidColorBrush(Colors.White);
					}
				}
			}
		}
		/// <summary>
		/// Fills the two shared gradient brushes that item_MouseEnter uses: a top-to-bottom fill
		/// with two stops at offset 0.1, which gives a hard colour change there, and a two-stop
		/// top-to-bottom border. The fill's stops are replaced with a new collection, while the
		/// border's stops are appended to its existing collection.
		/// </summary>
		private void InitBackground()
		{
			m_ItemMouseOverBrush.StartPoint = new System.Windows.Point(0, 0);
			m_ItemMouseOverBrush.EndPoint = new System.Windows.Point(0, 1);
			m_ItemMouseOverBrush.GradientStops = new GradientStopCollection();
			m_ItemMouseOverBrush.GradientStops.Add(new GradientStop(Color.FromRgb(0xf2, 0xf6, 0xfa), 0.050000000000000003));
			m_ItemMouseOverBrush.GradientStops.Add(new GradientStop(Color.FromRgb(0xd9, 0xe3, 0xf2), 0.10000000000000001));
			m_ItemMouseOverBrush.GradientStops.Add(new GradientStop(Color.FromRgb(0xcc, 0xda, 0xed), 0.10000000000000001));
			m_ItemMouseOverBrush.GradientStops.Add(new GradientStop(Color.FromRgb(0xe1, 0xea, 0xf4), 1));

			m_ItemMouseOverBorder.StartPoint = new System.Windows.Point(0, 0);
			m_ItemMouseOverBorder.EndPoint = new System.Windows.Point(0, 1);
			m_ItemMouseOverBorder.GradientStops.Add(new GradientStop(Color.FromRgb(0x99, 0xb1, 0xd0), 0));
			m_ItemMouseOverBorder.GradientStops.Add(new GradientStop(Color.FromRgb(0x6f, 0x8d, 0xb5), 1));
		}
		#endregion
		
		#region Table Style
		/// <summary>
		/// On the table-style messages, reduces the combo to the current style name alone, selects
		/// it, and enables the combo only when IsAllTableStyle returns true. CanSendMsg stays false
		/// throughout, so tableStyle_SelectionChanged does not take the selection as a user pick,
		/// and e.Handle marks the message as consumed.
		/// </summary>
		private void tableStyle_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.Msg02003001:
				case MsgType.Msg02003002:
				case MsgType.Msg02003005:
					{
						tbs.CanSendMsg = false;
						tbs.Items.Clear();
						string s = tblStyleNet.GetCurTableStyleName();
						int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
						tbs.SelectedIndex = index;
						tbs.IsEnabled = tblStyleNet.IsAllTableStyle();
						e.Handle = true;
						tbs.CanSendMsg = true;
					}
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// Only a change made while the drop-down is open and CanSendMsg is set counts as the
		/// user's pick; that name is passed to SetCurTableStyleId.
		/// </summary>
		private void tableStyle_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			if (tbs.IsDropDownOpen && tbs.CanSendMsg)
			{
				string s = tbs.SelectedItem as string;
				tblStyleNet.SetCurTableStyleId(s);
			}

		}
		/// <summary>
		/// Loads every table style name and selects the current one. CanSendMsg is switched back on
		/// only after that selection. If the dictionary is null or empty, or no current name is
		/// found, it stays false and picks made in this open drop-down are not sent.
		/// </summary>
		private void tableStyle_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			tbs.Items.Clear();
			Dictionary<object, string> allTblStyle = tblStyleNet.GetAllTableStyle();
			if(allTblStyle != null && allTblStyle.Count > 0)
			{
				foreach(KeyValuePair<object,string> item in allTblStyle)
				{
					tbs.Items.Add(item.Value);
				}
				if (tbs.Items.Count <= 0) return;
				// The current name is looked up in the same dictionary that just filled the list.
				string s = tblStyleNet.GetCurTableStyleName(allTblStyle);
				if (string.IsNullOrEmpty(s)) return;
				tbs.SelectedItem = s;
				tbs.CanSendMsg = true;
			}
		}
		/// <summary>
		/// Returns focus to the drawing view, then reduces the list to the selected name so the
		/// closed combo shows it; an empty or missing selection leaves the combo empty with index
		/// -1.
		/// </summary>
		private void tableStyle_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			string s = tbs.SelectedItem as string;
			tbs.Items.Clear();
			int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
			tbs.SelectedIndex = index;
			tbs.CanSendMsg = true;
		}
		#endregion		
		
		#region MultilineLeaderStyle
		/// <summary>
		/// Same refresh as the table style combo, driven by MLStyleNet: one current name, enabled
		/// per IsAllMLeaderStyle, with CanSendMsg off while the selection is set.
		/// </summary>
		private void mlStyleCom_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.Msg02004001:
				case MsgType.Msg02004002:
				case MsgType.Msg02004005:
					{
						tbs.CanSendMsg = false;
						tbs.Items.Clear();
						string s = MLStyleNet.GetCurMLeaderStyleName();
						int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
						tbs.SelectedIndex = index;
						tbs.IsEnabled = MLStyleNet.IsAllMLeaderStyle();
						tbs.CanSendMsg = true;
						e.Handle = true;
					}
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Sends a pick to SetCurMLeaderStyleId only while the drop-down is open and CanSendMsg is
		/// set.
		/// </summary>
		private void mlStyleCom_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			if (tbs.IsDropDownOpen && tbs.CanSendMsg)
			{
				string s = tbs.SelectedItem as string;
				MLStyleNet.SetCurMLeaderStyleId(s);
			}
		}
		/// <summary>
		/// Lists every multileader style. As with table styles, CanSendMsg comes back on only once
		/// the current name has been selected.
		/// </summary>
		private void mlStyleCom_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			tbs.Items.Clear();
			Dictionary<object, string> allMLStyle = MLStyleNet.GetAllMleaderStyle();
			if (allMLStyle != null && allMLStyle.Count > 0)
			{
				foreach (KeyValuePair<object, string> item in allMLStyle)
				{
					tbs.Items.Add(item.Value);
				}
				if (tbs.Items.Count <= 0) return;
				string s = MLStyleNet.GetCurMLeaderStyleName(allMLStyle);
				if (string.IsNullOrEmpty(s)) return;
				tbs.SelectedItem = s;
				tbs.CanSendMsg = true;
			}
		}
		/// <summary>
		/// Gives focus back to the drawing view and shrinks the list to the selected style name.
		/// </summary>
		private void mlStyleCom_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			string s = tbs.SelectedItem as string;
			tbs.Items.Clear();
			int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
			tbs.SelectedIndex = index;
			tbs.CanSendMsg = true;
		}
		#endregion
		
		#region visualStyle
		/// <summary>
		/// Unlike the style combos, this combo keeps every visual style in its list. The first
		/// message fills the list and selects the index GetDisplayShModeInfo returns, and the
		/// second only moves the selection. NeedSetCurVs is cleared around each programmatic
		/// selection so visualStyle_SelectionChanged does not run a style's command. An empty style
		/// list, an empty combo or any other message returns without marking the message handled.
		/// </summary>
		private void visualStyle_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwCmb4VisualStyle tbs = sender as ZwCmb4VisualStyle;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			
			switch (msg.type)
			{
				case MsgType.Msg02005001:
					{
						tbs.Items.Clear();
						List<ZwShadeModeComboInfo> allVisualStyle = VisStyleNet.GetAllVisualStyle();
						if (allVisualStyle != null)
						{
							if (allVisualStyle.Count <= 0) return;
							int index = VisStyleNet.GetDisplayShModeInfo();
							foreach (ZwShadeModeComboInfo item in allVisualStyle)
							{
								tbs.Items.Add(item);
							}
							VisStyleNet.NeedSetCurVs = false;
							tbs.SelectedIndex = index;
							VisStyleNet.NeedSetCurVs = true;
							e.Handle = true;
						}
					}
					break;
				case MsgType.Msg02005002:
					{
						if (tbs.Items.Count <= 0) return;
						int index = VisStyleNet.GetDisplayShModeInfo();
						VisStyleNet.NeedSetCurVs = false;
						tbs.SelectedIndex = index;
						VisStyleNet.NeedSetCurVs = true;
					}
					break;
				default:
					return;
			}
		}

		/// <summary>
		/// Runs the selected style's ShadeModeCommand through the host, except during the guarded
		/// refreshes above.
		/// </summary>
		private void visualStyle_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwCmb4VisualStyle tbs = sender as ZwCmb4VisualStyle;
			ZwShadeModeComboInfo sm = tbs.SelectedItem as ZwShadeModeComboInfo;
			if (!(sm != null && VisStyleNet.NeedSetCurVs)) return;
			wrapperObj.ExecuteCommand(sm.ShadeModeCommand,-1);
		}
		private void visualStyle_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
		}
		#endregion
		
		#region UserCdoordinate system
		/// <summary>
		/// Reduces the list to the current UCS alone on any of the four UCS messages;
		/// UCScombo_SelectionChanged ignores this selection because the drop-down is closed.
		/// </summary>
		private void UCScombo_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBoxIcon tbs = sender as ZwComboBoxIcon;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.Msg02006001:
				case MsgType.Msg02006002:
				case MsgType.Msg02006003:
				case MsgType.Msg02006008:
					{
						tbs.Items.Clear();
						UCSInfo curUCs = UcsNet.GetCurUCS();
						int index = (curUCs == null) ? -1 : tbs.Items.Add(curUCs);
						tbs.SelectedIndex = index;
						e.Handle = true;
					}
					break;
			}
		}

		/// <summary>
		/// Returns focus to the drawing view and keeps only the selected UCS, so the closed combo
		/// shows it.
		/// </summary>
		private void UCScombo_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBoxIcon tbs = sender as ZwComboBoxIcon;
			UCSInfo curUCs = tbs.SelectedItem as UCSInfo;
			tbs.Items.Clear();
			int index = (curUCs == null) ? -1 : tbs.Items.Add(curUCs);
			tbs.SelectedIndex = index;
		}

		/// <summary>
		/// Builds the full UCS list for the open drop-down; if UcsNet.GetAllUCS returns nothing,
		/// the combo is left empty.
		/// </summary>
		private void UCScombo_DropDownOpened(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBoxIcon tbs = sender as ZwComboBoxIcon;
			tbs.Items.Clear();
			List<UCSInfo> allUCs = UcsNet.GetAllUCS();
			if (allUCs == null || allUCs.Count <= 0) return;
			
			// Entries 7 and 9 of UcsNet.defaultList are added or removed according to
			// UnNamedUCSInfo and PreviousUcsInfo, so they appear only while those calls return
			// true.
			UCSInfo ucsUnnamedInfo = UcsNet.defaultList[7];
			UCSInfo ucsPreviousInfo = UcsNet.defaultList[9];
			if (UcsNet.UnNamedUCSInfo() && !allUCs.Contains(ucsUnnamedInfo))
			{
				allUCs.Insert(0, ucsUnnamedInfo);
			}
			if (!UcsNet.UnNamedUCSInfo() && allUCs.Contains(ucsUnnamedInfo))
			{
				allUCs.Remove(ucsUnnamedInfo);
			}
			
			// ucsPreviousInfo goes to position 1, or to 2 when ucsUnnamedInfo is in the list. For
			// example, [W, A] with both calls true becomes [ucsUnnamedInfo, W, A] and then
			// [ucsUnnamedInfo, W, ucsPreviousInfo, A].
			if (UcsNet.PreviousUcsInfo() && !allUCs.Contains(ucsPreviousInfo))
			{
				if (!allUCs.Contains(ucsUnnamedInfo))
				{
					allUCs.Insert(1, ucsPreviousInfo);
				}
				else
				{
					allUCs.Insert(2, ucsPreviousInfo);
				}
			}
			if (!UcsNet.PreviousUcsInfo() && allUCs.Contains(ucsPreviousInfo))
			{
				allUCs.Remove(ucsPreviousInfo);
			}

			// The current UCS is matched by name, ignoring case, and the first match wins; with no
			// match the index stays -1. CanSendMsg is saved, cleared and restored around the
			// selection so this programmatic pick is not applied.
			UCSInfo curUCs = UcsNet.GetCurUCS();
			int num = -1;
			foreach (UCSInfo ucs in allUCs)
			{
				int add = tbs.Items.Add(ucs);
				
				if (num == -1 && string.Compare(curUCs.szUcsName, ucs.szUcsName, true) == 0)
				{
					num = add;
				}
			}
			bool bs = tbs.CanSendMsg;
			tbs.CanSendMsg = false;
			tbs.SelectedIndex = num;
			tbs.CanSendMsg = bs;
		}
		/// <summary>
		/// Applies a pick made in the open drop-down. The entry whose name equals defaultList[9]'s
		/// name runs the _UCS _P command; any other entry goes to SetCurUCS with its flag and name.
		/// </summary>
		private void UCScombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBoxIcon tbs = sender as ZwComboBoxIcon;
			UCSInfo curUCs = tbs.SelectedItem as UCSInfo;
			if (tbs.IsDropDownOpen && tbs.CanSendMsg && curUCs != null)
			{
				if (curUCs.szUcsName == UcsNet.defaultList[9].szUcsName)
				{
					wrapperObj.ExecuteCommand("^C^C_UCS _P",-1);
				}
				else
				{
					UcsNet.SetCurUCS(curUCs.ucsFlag, curUCs.szUcsName);
				}
			}
		}
		#endregion

		#region viewList
		/// <summary>
		/// Msg02007001 rebuilds the list from the paper-space or model-space views, loading them
		/// through ViewNet first, followed by the ViewListDef entries. It then selects the current
		/// view with bCanCurSelSendMsg off, so viewList_SelectionChanged does not apply it again.
		/// </summary>
		private void viewList_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwListBox4Visual tbs = sender as ZwListBox4Visual;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			
			switch (msg.type)
			{
				case MsgType.Msg02007001:
					tbs.Items.Clear();
					if (ViewNet.IsPaperSpaceofView())
					{
						ViewNet.GetViewofPaperSpace();
						foreach (ZwViewListInfo item in ViewNet.ViewListofPS)
						{
							tbs.Items.Add(item);
						}
					}
					else
					{
						ViewNet.GetViewofModelSpace();
						foreach (ZwViewListInfo item in ViewNet.ViewListofMS)
						{
							tbs.Items.Add(item);
						}
					}

					foreach (ZwViewListInfo item in ViewNet.ViewListDef)
					{
						tbs.Items.Add(item);
					}
					tbs.bCanCurSelSendMsg = false;
					tbs.SelectedItem = ViewNet.GetCurViewInfo();
					tbs.bCanCurSelSendMsg = true;
					e.Handle = true;
					break;
				// Msg02007002 only swaps the space-specific entries, using ViewNet's lists as they
				// stand without reloading them. Entries of the other space are removed and missing
				// ones of this space are appended after the ViewListDef entries. The selection is
				// left as it is.
				case MsgType.Msg02007002:
					if (ViewNet.IsPaperSpaceofView())
					{
						foreach (ZwViewListInfo item in ViewNet.ViewListofMS)
						{
							if (tbs.Items.Contains(item))
							{
								tbs.Items.Remove(item);
							}
						}
						foreach (ZwViewListInfo item in ViewNet.ViewListofPS)
						{
							if (!tbs.Items.Contains(item))
							{
								tbs.Items.Add(item);
							}
						}
					}
					else
					{
						foreach (ZwViewListInfo item in ViewNet.ViewListofMS)
						{
							if (!tbs.Items.Contains(item))
							{
								tbs.Items.Add(item);
							}
						}
						foreach (ZwViewListInfo item in ViewNet.ViewListofPS)
						{
							if (tbs.Items.Contains(item))
							{
								tbs.Items.Remove(item);
							}
						}
					}
					break;
			}
		}
		/// <summary>
		/// Applies the picked view and returns focus to the drawing view, unless the selection came
		/// from the guarded refresh.
		/// </summary>
		private void viewList_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwListBox4Visual tbs = sender as ZwListBox4Visual;
			ZwViewListInfo vi = tbs.SelectedItem as ZwViewListInfo;
			if (!(tbs.bCanCurSelSendMsg && vi!=null)) return;
			
			ViewNet.SetCurView(vi.Flag, vi.ViewName);
			wrapperObj.SetFocusToZcadView();
		}
		#endregion		

		#region viewport
		/// <summary>
		/// Fills the list with every viewport entry and enables it per EnableofVpBox; any other
		/// message returns.
		/// </summary>
		private void viewport_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwViewportList tbs = sender as ZwViewportList;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			
			switch (msg.type)
			{
				case MsgType.Msg02008001:
					{
						tbs.Items.Clear();
						List<ViewportListInfo> ViewList = ViewportNet.GetAllVpInfo();
						foreach (ViewportListInfo item in ViewList)
						{
							tbs.Items.Add(item);
						}
						tbs.IsEnabled = ViewportNet.EnableofVpBox();
						e.Handle = true;
					}
					break;
				default:
					return;
			}
		}

		/// <summary>
		/// Every non-null selection runs that entry's sCmd through ZwNetBase and then returns focus
		/// to the drawing view.
		/// </summary>
		private void viewport_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwViewportList tbs = sender as ZwViewportList;
			ViewportListInfo item = tbs.SelectedItem as ViewportListInfo;
			if (item == null) return;
		    ZwNetBase.ExecuteCommand(item.sCmd);
			wrapperObj.SetFocusToZcadView();
		}
		#endregion		
		
		#region CircleSide
		/// <summary>
		/// The arrow handlers set bResetValue only around their own Value change, so
		/// combo_ValueChanged sends the new value as _VIEWRES. If IncrementValue were 10, the up
		/// arrow on 1000 would send ^C^C_VIEWRES _Y 1010.
		/// </summary>
		private void combo_UpArrowClickEvent(object sender, ZwWpfEventArgs e)
		{
			NumericSpinnerControl tbs = sender as NumericSpinnerControl;
			CircleSideNet.bResetValue = true;
			tbs.Value += tbs.IncrementValue;
			CircleSideNet.bResetValue = false;
		}

		private void combo_DownArrowClickEvent(object sender, ZwWpfEventArgs e)
		{
			NumericSpinnerControl tbs = sender as NumericSpinnerControl;
			CircleSideNet.bResetValue = true;
			tbs.Value -= tbs.IncrementValue;
			CircleSideNet.bResetValue = false;
		}

		/// <summary>
		/// Enter always sends the spinner's current value; a Value of 1000 gives ^C^C_VIEWRES _Y
		/// 1000.
		/// </summary>
		private void combo_KeyEnterEvent(object sender, ZwWpfEventArgs e)
		{
			NumericSpinnerControl tbs = sender as NumericSpinnerControl;
			string str = tbs.Value.ToString();
			wrapperObj.ExecuteCommand("^C^C_VIEWRES _Y " + str,-1);
		}
		/// <summary>
		/// Sends the value only for changes made by the arrow handlers; other changes to Value pass
		/// through without a command.
		/// </summary>
		private void combo_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
		{
			if(CircleSideNet.bResetValue)
			{
				NumericSpinnerControl tbs = sender as NumericSpinnerControl;
				string str = tbs.Value.ToString();
				wrapperObj.ExecuteCommand("^C^C_VIEWRES _Y " + str,-1);
			}
		}
		/// <summary>
		/// Loads the host's current circle-side count into the spinner. bResetValue is false at
		/// this point, so the resulting ValueChanged sends nothing back.
		/// </summary>
		private void combo_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			NumericSpinnerControl tbs = sender as NumericSpinnerControl;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;

			switch (msg.type)
			{
				case MsgType.Msg01002301:
					int gairCircleSide = CircleSideNet.GetCurCircleSide();
					tbs.Value = (double)gairCircleSide;
				break;

				default:
					return;
			}	
		}
		#endregion		

		#region FindText
		/// <summary>
		/// Passes the typed text to ExecuteCommand with 61600 as the second argument; an empty box
		/// does nothing.
		/// </summary>
		private void combo_FindTextClickEvent(object sender, ZwWpfEventArgs e)
		{
			ZwUCFindText findTxt = sender as ZwUCFindText;
			string info = findTxt.TxtFind.Text;
			if (string.IsNullOrEmpty(info)) return;
			wrapperObj.ExecuteCommand(info, 61600);
		}
		#endregion
	}
}
