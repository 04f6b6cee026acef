/*
 * Keeps each ribbon combo showing only the document's current value while it is closed, and fills
 * it with the full list only while its drop-down is open. Each refresh clears a NeedSetValue or
 * CanSendMsg flag around Items.Clear and the selection change, and sets it again afterwards, so
 * the SelectionChanged handlers ignore selections made by the refresh. Message handlers rebuild
 * the one-item view on value-change and document messages, but never while the drop-down is open.
 * Line weight, line type and text style items are passed to ReleaseBitmap whenever they are
 * removed. Closing any drop-down first returns focus to the drawing view.
 */
namespace ZwRibbonControls
{
	using System;
	using System.Collections.Generic;
	using System.Windows;
	using System.Windows.Controls;
	using ZwRibbonBase;
	using GarreBex;

	/// <summary>
	/// The custom controls' handlers: layer, colour, line weight, line type, text style, text height,
	/// dimension style, named views, viewports and the workspace combo.
	/// </summary>
	public partial class CuiRibbon : IRibbonUI, IZwWpfMsg
	{
		#region layer
		/// <summary>
		/// Only sets LayerStateBeChanging on the sending combo; it carries no layer data, unlike
		/// LayerStateChangeEvent.
		/// </summary>
		private void layer_PreLayerStateChangeEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4Layer tbs = sender as ZwComboBox4Layer;
			tbs.LayerStateBeChanging = true;
		}
		/// <summary>
		/// Writes the edited layer back through ModifyLayer, then reloads it by ObjectId and copies
		/// the five state fields onto the same instance, so the list item shows the stored state
		/// after the change. If the reload returns null, the edited values stay as they were.
		/// </summary>
		private void layer_LayerStateChangeEvent(object sender, ZwWpfEventArgs e)
		{
			LayerInfo li = e.Data as LayerInfo;
			if (li != null)
			{
				LayerNet.ModifyLayer(li);
				LayerInfo b_li = LayerNet.GetLayerInfoByIdObj(li.ObjectId);
				if (b_li != null)
				{
					li.IsSwitchOn = b_li.IsSwitchOn;
					li.IsFrozen = b_li.IsFrozen;
					li.IsLocked = b_li.IsLocked;
					li.IsLayFrozen = b_li.IsLayFrozen;
					li.LayerColor = b_li.LayerColor;
				}
			}
		}
		/// <summary>
		/// Lists every layer and selects the first one whose name matches the displayed layer,
		/// ignoring case, so "Walls" matches "WALLS". If nothing matches or there is no displayed
		/// layer, index stays -1 and nothing is selected.
		/// </summary>
		private void layer_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox4Layer tbs = sender as ZwComboBox4Layer;
			LayerNet.NeedSetValue = false;
			tbs.Items.Clear();
			LayerInfo curLi = LayerNet.GetDisplayLayerInfo();
			int index = -1;
			foreach (LayerInfo li in LayerNet.GetAllLayersFromDb())
			{
				int add = tbs.Items.Add(li);
				if (index == -1 && curLi != null && string.Compare(li.LayerName, curLi.LayerName, true) == 0)
				{
					index = add;
				}
			}
			tbs.SelectedIndex = index;
			LayerNet.NeedSetValue = true;
		}
		/// <summary>
		/// Collapses the list to a single item holding the displayed layer. With no displayed layer
		/// the combo is left empty with SelectedIndex -1.
		/// </summary>
		private void layer_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBox4Layer tbs = sender as ZwComboBox4Layer;
			LayerInfo li = LayerNet.GetDisplayLayerInfo();
			LayerNet.NeedSetValue = false;
			tbs.Items.Clear();
			int index = (li == null) ? -1 : tbs.Items.Add(li);
			tbs.SelectedIndex = index;
			LayerNet.NeedSetValue = true;
		}
		#endregion

		#region color
		/// <summary>
		/// Rebuilds only while the drop-down is closed, because a rebuild would replace the list
		/// the user is picking from. The message is marked handled only when the rebuild runs, and
		/// document destruction just empties the items.
		/// </summary>
		private void color_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4Color tbs = sender as ZwComboBox4Color;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.UpdateColorComboBx:
				case MsgType.Color_RefreshForModelSwitch:
				case MsgType.AC_DOC_ACTIVATED:
				case MsgType.AC_DOC_CHANGED:
					{
						if (tbs.IsDropDownOpen) return;
						ShowDisplayColor(tbs);
						e.Handle = true;
					}
					break;
				case MsgType.AC_DOC_DESTROYED:
					tbs.Items.Clear();
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// The refresh methods clear NeedSetValue while they add and select items, so the
		/// selections they make are not passed to SetColor. Only a LayerMetaInfo selected while the
		/// flag is set reaches SetColor.
		/// </summary>
		private void color_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox4Color tbs = sender as ZwComboBox4Color;
			LayerMetaInfo info = tbs.SelectedItem as LayerMetaInfo;
			if (!(info != null && ColorNet.NeedSetValue)) return;
			ColorNet.SetColor(info);
		}
		/// <summary>
		/// Builds the list from the initial colour list and selects the first entry whose ColorName
		/// matches the displayed colour, ignoring case. If nothing matches, the displayed colour is
		/// appended and selected. For example, with 9 entries and no match, curInfo is added at
		/// index 9, so a colour outside the standard list still shows as current.
		/// </summary>
		private void color_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox4Color tbs = sender as ZwComboBox4Color;
			ColorNet.NeedSetValue = false;
			tbs.Items.Clear();
			LayerMetaInfo curInfo = ColorNet.GetDisplayColorInfo();
			List<LayerMetaInfo> allColors = ColorNet.GetInitColorInfoList();
			LayerMetaInfo byLayer = ColorNet.GetByLayerColorInfo();
			// The first slot of the list is overwritten with the ByLayer entry, but only when one
			// exists and the list is not empty.
			if (byLayer != null && allColors.Count > 0)
			{
				allColors[0] = byLayer;
			}
			int index = -1;
			foreach (LayerMetaInfo info in allColors)
			{
				int add = tbs.Items.Add(info);
				if (index == -1 && curInfo != null && string.Compare(info.ColorName, curInfo.ColorName, true) == 0)
				{
					index = add;
				}
			}
			if (index == -1 && curInfo != null)
			{
				index = tbs.Items.Add(curInfo);
			}
			tbs.SelectedIndex = index;
			ColorNet.NeedSetValue = true;
		}
		private void color_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ShowDisplayColor(sender as ZwComboBox4Color);
		}
		/// <summary>
		/// Applies the colour through SetColorFromColorDialog, then reloads whatever colour is now
		/// displayed.
		/// </summary>
		private void color_DataUpdateEvent(object sender, ZwWpfEventArgs e)
		{
			ColorNet.SetColorFromColorDialog();
			ShowDisplayColor(sender as ZwComboBox4Color);
		}
		/// <summary>
		/// Shared one-item refresh: the displayed colour lands at index 0, or the combo stays empty
		/// with index -1 when there is none.
		/// </summary>
		private void ShowDisplayColor(ZwComboBox4Color tbs)
		{
			LayerMetaInfo info = ColorNet.GetDisplayColorInfo();
			ColorNet.NeedSetValue = false;
			tbs.Items.Clear();
			int index = (info == null) ? -1 : tbs.Items.Add(info);
			tbs.SelectedIndex = index;
			ColorNet.NeedSetValue = true;
		}
		#endregion

		#region lineweight
		/// <summary>
		/// Same refresh rules as the colour combo. On document destruction, ClearLineWeights also
		/// releases each item's bitmap instead of only clearing the list.
		/// </summary>
		private void lineweight_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4LineWeight tbs = sender as ZwComboBox4LineWeight;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.UpdateLWWithCurLW:
				case MsgType.UpDateLWDefaultState:
				case MsgType.UpDateLWUnits:
				case MsgType.UpdataLWDisplayState:
				case MsgType.AC_DOC_ACTIVATED:
				case MsgType.AC_DOC_CHANGED:
					{
						if (tbs.IsDropDownOpen) return;
						ShowDisplayLineWeight(tbs);
						e.Handle = true;
					}
					break;
				case MsgType.AC_DOC_DESTROYED:
					ClearLineWeights(tbs);
					break;
				default:
					break;
			}
		}
		private void lineweight_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox4LineWeight tbs = sender as ZwComboBox4LineWeight;
			LineWeightInfo info = tbs.SelectedItem as LineWeightInfo;
			if (!(info != null && LineWeightNet.NeedSetValue)) return;
			LineWeightNet.SetLineWeight(info);
		}
		/// <summary>
		/// Lists every line weight. Because the loop keeps overwriting index, the last entry whose
		/// LWValue equals the displayed weight is the one selected. Entries with LWValue -1 have
		/// their bitmap released and replaced by GetByLayerLWBitmap before they are added.
		/// </summary>
		private void lineweight_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox4LineWeight tbs = sender as ZwComboBox4LineWeight;
			LineWeightNet.NeedSetValue = false;
			ClearLineWeights(tbs);
			int lw = LineWeightNet.GetDisplayLineWeight();
			int index = -1;
			foreach (LineWeightInfo info in LineWeightNet.GetAllLineWeights())
			{
				if (info.LWValue == -1)
				{
					LineWeightNet.ReleaseBitmap(info);
					info.hBitmap = LineWeightNet.GetByLayerLWBitmap();
				}
				int add = tbs.Items.Add(info);
				if (info.LWValue == lw)
				{
					index = add;
				}
			}
			tbs.SelectedIndex = index;
			LineWeightNet.NeedSetValue = true;
		}
		private void lineweight_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ShowDisplayLineWeight(sender as ZwComboBox4LineWeight);
		}
		private void lineweight_DataUpdateEvent(object sender, ZwWpfEventArgs e)
		{
			// The ^C^C prefix cancels any running command before _lweight starts.
			wrapperObj.ExecuteCommand("^C^C_lweight", -1);
		}
		private void lineweight_DestroyEvent(object sender, ZwWpfEventArgs e)
		{
			ClearLineWeights(sender as ZwComboBox4LineWeight);
		}
		/// <summary>
		/// Keeps only the first line weight matching the displayed value and releases the bitmaps
		/// of all the others, since only one item is added. If the kept entry has LWValue -1, its
		/// bitmap is swapped for the ByLayer bitmap. If no entry matches, the combo is left empty.
		/// </summary>
		private void ShowDisplayLineWeight(ZwComboBox4LineWeight tbs)
		{
			LineWeightNet.NeedSetValue = false;
			ClearLineWeights(tbs);
			int lw = LineWeightNet.GetDisplayLineWeight();
			LineWeightInfo curInfo = null;
			foreach (LineWeightInfo info in LineWeightNet.GetAllLineWeights())
			{
				if (curInfo == null && info.LWValue == lw)
				{
					curInfo = info;
				}
				else
				{
					LineWeightNet.ReleaseBitmap(info);
				}
			}
			if (curInfo != null && curInfo.LWValue == -1)
			{
				LineWeightNet.ReleaseBitmap(curInfo);
				curInfo.hBitmap = LineWeightNet.GetByLayerLWBitmap();
			}
			int index = (curInfo == null) ? -1 : tbs.Items.Add(curInfo);
			tbs.SelectedIndex = index;
			LineWeightNet.NeedSetValue = true;
		}
		/// <summary>
		/// Items are copied out before Clear and released only after they are removed, so the combo
		/// never holds an item whose bitmap is already released. Items that are not LineWeightInfo
		/// are removed without a release call.
		/// </summary>
		private void ClearLineWeights(ZwComboBox4LineWeight tbs)
		{
			List<LineWeightInfo> items = new List<LineWeightInfo>();
			foreach (object item in tbs.Items)
			{
				if (item is LineWeightInfo)
				{
					items.Add(item as LineWeightInfo);
				}
			}
			tbs.Items.Clear();
			foreach (LineWeightInfo info in items)
			{
				LineWeightNet.ReleaseBitmap(info);
			}
		}
		#endregion

		#region linetype
		/// <summary>
		/// Same pattern as the line weight handler: refresh while closed, and release the items
		/// when the document is destroyed.
		/// </summary>
		private void linetype_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4LineType tbs = sender as ZwComboBox4LineType;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.UpdataLinetypeList:
				case MsgType.ReflashLinetypeList:
				case MsgType.AC_DOC_ACTIVATED:
				case MsgType.AC_DOC_CHANGED:
					{
						if (tbs.IsDropDownOpen) return;
						ShowDisplayLineType(tbs);
						e.Handle = true;
					}
					break;
				case MsgType.AC_DOC_DESTROYED:
					ClearLineTypes(tbs);
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// Applies the chosen line type to the selected objects only when NeedSetValue is set, so
		/// the refresh methods' own selections are skipped.
		/// </summary>
		private void linetype_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox4LineType tbs = sender as ZwComboBox4LineType;
			LineTypeInfo info = tbs.SelectedItem as LineTypeInfo;
			if (!(info != null && LineTypeNet.NeedSetValue)) return;
			LineTypeNet.SetLineTypeOfSelectedObjects(info);
		}
		/// <summary>
		/// The displayed line type is stored in LineTypeNet.DisplayLineType and looked up with
		/// IndexOf. If it is null or not found in the list, nothing is selected.
		/// </summary>
		private void linetype_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox4LineType tbs = sender as ZwComboBox4LineType;
			LineTypeNet.NeedSetValue = false;
			ClearLineTypes(tbs);
			List<LineTypeInfo> allLineTypes = LineTypeNet.GetAllLineTypesFromDb();
			LineTypeNet.DisplayLineType = LineTypeNet.GetDisplayLineType();
			foreach (LineTypeInfo info in allLineTypes)
			{
				tbs.Items.Add(info);
			}
			tbs.SelectedIndex = (LineTypeNet.DisplayLineType == null) ? -1 : tbs.Items.IndexOf(LineTypeNet.DisplayLineType);
			LineTypeNet.NeedSetValue = true;
		}
		private void linetype_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ShowDisplayLineType(sender as ZwComboBox4LineType);
		}
		private void linetype_DataUpdateEvent(object sender, ZwWpfEventArgs e)
		{
			wrapperObj.ExecuteCommand("^C^C_linetype", -1);
		}
		private void cbLineType_DestroyEvent(object sender, ZwWpfEventArgs e)
		{
			ClearLineTypes(sender as ZwComboBox4LineType);
		}
		/// <summary>
		/// Leaves at most one item, the displayed line type, and also caches it in
		/// LineTypeNet.DisplayLineType.
		/// </summary>
		private void ShowDisplayLineType(ZwComboBox4LineType tbs)
		{
			LineTypeNet.NeedSetValue = false;
			ClearLineTypes(tbs);
			LineTypeNet.DisplayLineType = LineTypeNet.GetDisplayLineType();
			int index = (LineTypeNet.DisplayLineType == null) ? -1 : tbs.Items.Add(LineTypeNet.DisplayLineType);
			tbs.SelectedIndex = index;
			LineTypeNet.NeedSetValue = true;
		}
		/// <summary>
		/// After releasing each removed item, ReleaseInfoList is called as well, even when the
		/// combo held no items.
		/// </summary>
		private void ClearLineTypes(ZwComboBox4LineType tbs)
		{
			List<LineTypeInfo> items = new List<LineTypeInfo>();
			foreach (object item in tbs.Items)
			{
				if (item is LineTypeInfo)
				{
					items.Add(item as LineTypeInfo);
				}
			}
			tbs.Items.Clear();
			foreach (LineTypeInfo info in items)
			{
				LineTypeNet.ReleaseBitmap(info);
			}
			LineTypeNet.ReleaseInfoList();
		}
		#endregion

		#region textstyle
		/// <summary>
		/// Refreshes on text style messages and document activation or change. There is no
		/// document-destroyed case, so the items stay until the destroy event clears them.
		/// </summary>
		private void textstyle_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox4Font tbs = sender as ZwComboBox4Font;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.TextStyleRefresh:
				case MsgType.UpdateTextStyle:
				case MsgType.AC_DOC_ACTIVATED:
				case MsgType.AC_DOC_CHANGED:
					{
						if (tbs.IsDropDownOpen) return;
						ShowDisplayTextStyle(tbs);
						e.Handle = true;
					}
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// DisplayTextStyle is refreshed before IndexOf is called. A null or unlisted style gives
		/// -1, so nothing is selected.
		/// </summary>
		private void textstyle_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox4Font tbs = sender as ZwComboBox4Font;
			TextStyleNet.NeedSetValue = false;
			ClearTextStyles(tbs);
			List<FontMetaInfo> allStyles = TextStyleNet.GetAllTextStylesFromDb();
			TextStyleNet.DisplayTextStyle = TextStyleNet.GetDisplayTextStyle();
			foreach (FontMetaInfo info in allStyles)
			{
				tbs.Items.Add(info);
			}
			tbs.SelectedIndex = tbs.Items.IndexOf(TextStyleNet.DisplayTextStyle);
			TextStyleNet.NeedSetValue = true;
		}
		private void textstyle_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ShowDisplayTextStyle(sender as ZwComboBox4Font);
		}
		/// <summary>
		/// Needs a style with a non-null ObjectId and the NeedSetValue flag set. The style goes to
		/// the selected objects when any are selected; otherwise it is set as the default through
		/// SetDefaultTextStyleId.
		/// </summary>
		private void textstyle_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox4Font tbs = sender as ZwComboBox4Font;
			FontMetaInfo info = tbs.SelectedItem as FontMetaInfo;
			if (!(info != null && info.ObjectId != null && TextStyleNet.NeedSetValue)) return;
			if (ZwDocNet.IsObjectSelected())
			{
				TextStyleNet.SetTextStyleIdOfSelectedObjects(info.ObjectId);
			}
			else
			{
				TextStyleNet.SetDefaultTextStyleId(info.ObjectId);
			}
		}
		private void cbTextStyle_DataUpdateEvent(object sender, ZwWpfEventArgs e)
		{
			wrapperObj.ExecuteCommand("^C^C_style", -1);
		}
		private void cbTextStyle_DestroyEvent(object sender, ZwWpfEventArgs e)
		{
			ClearTextStyles(sender as ZwComboBox4Font);
		}
		/// <summary>
		/// A style whose ObjectId is null is treated like no style, and the combo is left empty.
		/// </summary>
		private void ShowDisplayTextStyle(ZwComboBox4Font tbs)
		{
			TextStyleNet.NeedSetValue = false;
			ClearTextStyles(tbs);
			TextStyleNet.DisplayTextStyle = TextStyleNet.GetDisplayTextStyle();
			FontMetaInfo info = TextStyleNet.DisplayTextStyle;
			int index = (info == null || info.ObjectId == null) ? -1 : tbs.Items.Add(info);
			tbs.SelectedIndex = index;
			TextStyleNet.NeedSetValue = true;
		}
		private void ClearTextStyles(ZwComboBox4Font tbs)
		{
			List<FontMetaInfo> items = new List<FontMetaInfo>();
			foreach (object item in tbs.Items)
			{
				if (item is FontMetaInfo)
				{
					items.Add(item as FontMetaInfo);
				}
			}
			tbs.Items.Clear();
			foreach (FontMetaInfo info in items)
			{
				TextStyleNet.ReleaseBitmap(info);
			}
			TextStyleNet.ReleaseInfoList();
		}
		#endregion

		#region fontsize
		/// <summary>
		/// Text size is held as a string, and CanSendMsg on the combo plays the role NeedSetValue
		/// plays elsewhere. Only UpdateFontSize and document activation trigger a refresh, and an
		/// empty or null size leaves nothing selected.
		/// </summary>
		private void fontsize_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.UpdateFontSize:
				case MsgType.AC_DOC_ACTIVATED:
					{
						if (tbs.IsDropDownOpen) return;
						tbs.CanSendMsg = false;
						tbs.Items.Clear();
						string s = FontSizeNet.GetDisplayTextSize();
						int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
						tbs.SelectedIndex = index;
						tbs.CanSendMsg = true;
						e.Handle = true;
					}
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// Existing items are kept; the current size is added only when it is non-empty and not
		/// already present. Setting SelectedItem to a null size clears the selection.
		/// </summary>
		private void fontsize_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			string s = FontSizeNet.GetDisplayTextSize();
			if (!string.IsNullOrEmpty(s) && !tbs.Items.Contains(s))
			{
				tbs.Items.Add(s);
			}
			tbs.SelectedItem = s;
			tbs.CanSendMsg = true;
		}
		/// <summary>
		/// The size is committed when the list closes, not when the selection changes. It is sent
		/// only if the selected string is non-empty, differs from the current size, and both flags
		/// are set. The combo then reloads the size from GetDisplayTextSize, so it shows what
		/// FontSizeNet reports after the set.
		/// </summary>
		private void fontsize_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBox tbs = sender as ZwComboBox;
			string s = tbs.SelectedItem as string;
			if (tbs.CanSendMsg && FontSizeNet.NeedSetValue && !string.IsNullOrEmpty(s) && s != FontSizeNet.GetDisplayTextSize())
			{
				FontSizeNet.SetDisplayTextSize(s);
			}
			tbs.CanSendMsg = false;
			s = FontSizeNet.GetDisplayTextSize();
			tbs.Items.Clear();
			int index = (string.IsNullOrEmpty(s)) ? -1 : tbs.Items.Add(s);
			tbs.SelectedIndex = index;
			tbs.CanSendMsg = true;
		}
		#endregion

		#region dimstyle
		/// <summary>
		/// Shows one item, the displayed dimension style; a null style or a null ObjectId leaves
		/// the combo empty.
		/// </summary>
		private void dimstyle_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			ZwWpfMessage msg = (ZwWpfMessage)e.Data;
			switch (msg.type)
			{
				case MsgType.DimStyleListRefresh:
				case MsgType.UpdateDimStyle:
				case MsgType.AC_DOC_ACTIVATED:
				case MsgType.AC_DOC_CHANGED:
					{
						if (tbs.IsDropDownOpen) return;
						tbs.CanSendMsg = false;
						tbs.Items.Clear();
						DimStyleInfo ds = DimStyleNet.GetDisplayDimStyle();
						int index = (ds == null || ds.ObjectId == null) ? -1 : tbs.Items.Add(ds);
						tbs.SelectedIndex = index;
						tbs.CanSendMsg = true;
						e.Handle = true;
					}
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// Lists all dimension styles and selects the first whose sName matches the displayed
		/// style, ignoring case.
		/// </summary>
		private void dimstyle_DropDownOpened(object sender, EventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			tbs.Items.Clear();
			DimStyleInfo curDs = DimStyleNet.GetDisplayDimStyle();
			int index = -1;
			foreach (DimStyleInfo ds in DimStyleNet.GetAllDimStylesFromDb())
			{
				int add = tbs.Items.Add(ds);
				if (index == -1 && curDs != null && string.Compare(ds.sName, curDs.sName, true) == 0)
				{
					index = add;
				}
			}
			tbs.SelectedIndex = index;
			tbs.CanSendMsg = true;
		}
		private void dimstyle_DropDownClosed(object sender, EventArgs e)
		{
			wrapperObj.SetFocusToZcadView();
			ZwComboBox tbs = sender as ZwComboBox;
			tbs.CanSendMsg = false;
			DimStyleInfo ds = DimStyleNet.GetDisplayDimStyle();
			tbs.Items.Clear();
			int index = (ds == null || ds.ObjectId == null) ? -1 : tbs.Items.Add(ds);
			tbs.SelectedIndex = index;
			tbs.CanSendMsg = true;
		}
		/// <summary>
		/// Also requires IsDropDownOpen, so only picks made while the list is open call
		/// SetDimStyle; refreshes done while it is closed never reach it.
		/// </summary>
		private void dimstyle_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBox tbs = sender as ZwComboBox;
			DimStyleInfo ds = tbs.SelectedItem as DimStyleInfo;
			if (tbs.IsDropDownOpen && tbs.CanSendMsg && ds != null && ds.ObjectId != null)
			{
				DimStyleNet.SetDimStyle(ds.ObjectId);
			}
		}
		#endregion

		#region viewList and viewport
		/// <summary>
		/// The view comes from the event data when present, otherwise from the list's SelectedItem;
		/// e may be null. Flag and ViewName are both passed to SetCurView.
		/// </summary>
		private void combo_ItemClickEvent(object sender, ZwWpfEventArgs e)
		{
			ZwListBox4Visual tbs = sender as ZwListBox4Visual;
			ZwViewListInfo vi = ((e == null) ? null : e.Data as ZwViewListInfo) ?? tbs.SelectedItem as ZwViewListInfo;
			if (vi == null) return;
			ViewNet.SetCurView(vi.Flag, vi.ViewName);
			wrapperObj.SetFocusToZcadView();
		}
		/// <summary>
		/// Runs the item's own command string, then hands focus back to the drawing.
		/// </summary>
		private void viewport_ItemClickEvent(object sender, ZwWpfEventArgs e)
		{
			ZwViewportList tbs = sender as ZwViewportList;
			ViewportListInfo item = ((e == null) ? null : e.Data as ViewportListInfo) ?? tbs.SelectedItem as ViewportListInfo;
			if (item == null) return;
			ZwNetBase.ExecuteCommand(item.sCmd);
			wrapperObj.SetFocusToZcadView();
		}
		#endregion

		#region workspace
		/// <summary>
		/// Rebuilds on every message without checking its type, listing only configurations with
		/// bDisplay set. The current workspace is matched by ToString, ignoring case; since the
		/// loop does not stop, the last match wins. The message is always marked handled.
		/// </summary>
		private void Cmbws_MessageProcudureEvent(object sender, ZwWpfEventArgs e)
		{
			ZwComboBoxWorkSpace tbs = sender as ZwComboBoxWorkSpace;
			tbs.CanSendMsg = false;
			tbs.Items.Clear();
			string strCurWS = GetCurrentWorkspaceName();
			int nSelected = -1;
			foreach (ZwWorkSpaceConfig pConfig in mainTree.GetWSConfig())
			{
				if (!pConfig.bDisplay) continue;
				int nIndex = tbs.Items.Add(pConfig);
				if (string.Compare(pConfig.ToString(), strCurWS, true) == 0)
				{
					nSelected = nIndex;
				}
			}
			tbs.SelectedIndex = nSelected;
			tbs.CanSendMsg = true;
			e.Handle = true;
		}
		/// <summary>
		/// Acts only on a pick made while the list is open with CanSendMsg set. Picking the
		/// workspace that is already current does nothing.
		/// </summary>
		private void Cmbws_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			ZwComboBoxWorkSpace tbs = sender as ZwComboBoxWorkSpace;
			ZwWorkSpaceConfig pConfig = tbs.SelectedItem as ZwWorkSpaceConfig;
			if (!(tbs.IsDropDownOpen && tbs.CanSendMsg && pConfig != null)) return;
			string sWsName = pConfig.ToString();
			if (string.Compare(sWsName, GetCurrentWorkspaceName(), true) == 0) return;
			// the ribbon holding this combo is rebuilt: switch once the selection has been handled
			Dispatcher.BeginInvoke(new Action(() =>
			{
				string sNewName = string.Empty;
				// A zero result from NotifyExeWorkspace counts as success. Only then, and only
				// when m_bIsRibbon is set, is the ribbon rebuilt from mainTree's current
				// workspace.
				if (NotifyExeWorkspace(0, ref sWsName, ref sNewName) == 0 && m_bIsRibbon)
				{
					InitRibbon(mainTree.GetCurrentWS(), false);
				}
			}));
		}
		#endregion
	}
}
