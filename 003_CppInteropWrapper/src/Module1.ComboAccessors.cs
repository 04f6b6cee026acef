/*
 * Reads and writes fields of native combo-box execution contexts at fixed byte offsets. It also
 * forwards calls from native wrapper structs to managed info-context objects reached through
 * GCHandle values, walks native element vectors by their begin and end addresses, and manages
 * GCHandle lifetimes for a CWpfMessageCenter. The exec-context accessors touch memory directly.
 * Each Info accessor instead takes the handle value stored at wrapper offset 4, resolves it with
 * the matching Get...Ctx helper, and calls one method on the managed object. Item getters return
 * embedded vectors, which the Count and At helpers then index. A handle holder needs a Create or
 * Copy call before SetMessageCenter or GetMessageCenter can use it, and it must be freed once.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using nmZwExchangeData;
using ZwRibbonBase;

internal partial class Module1
{
	/// <summary>
	/// Native single-argument delete imported with the Cdecl convention; it is distinct from the
	/// two-argument managed delete overload further down, which does nothing.
	/// </summary>
	[DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void delete(void* p0);

	/// <summary>
	/// The table-style execution context keeps its current selection as an int at byte offset 12.
	/// The oper value sits at 0, the index at 16, the enabled byte at 21, the text pointer at 24
	/// and the item vector at 28, so every accessor for this type must use these same offsets.
	/// </summary>
	internal static unsafe void SetTblStyleComboCurSel(CZwTblStyleComboExecCtx* h, int nCurSel)
	{
		*(int*)((int)h + 12) = nCurSel;
	}

	/// <summary>
	/// Reads the first int of the context and casts it to eOper with no range check, so a value
	/// outside the enum's defined members comes back as an unnamed enum value rather than an error.
	/// </summary>
	internal static unsafe CZwTblStyleComboExecCtx.eOper GetTblStyleComboOper(CZwTblStyleComboExecCtx* h)
	{
		return (CZwTblStyleComboExecCtx.eOper)(*(int*)h);
	}

	/// <summary>
	/// Writes one byte at offset 21; IsTblStyleComboEnabled reads that same byte back.
	/// </summary>
	internal static unsafe void SetTblStyleComboEnabled(CZwTblStyleComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 21) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTblStyleComboEnabled(CZwTblStyleComboExecCtx* h)
	{
		// Any nonzero byte counts as enabled, so a byte of 2 written by native code still yields
		// true.
		return *(byte*)((int)h + 21) != 0;
	}

	internal static unsafe TableStyleVector* GetTblStyleComboItems(CZwTblStyleComboExecCtx* h)
	{
		// Returns the address of the vector embedded at offset 28, not a pointer stored there, so
		// the result is usable only while the context itself lives. Pass it to
		// GetTblStyleComboCount and GetTblStyleComboAt to walk the items.
		return (TableStyleVector*)((int)h + 28);
	}

	internal static unsafe void SetTblStyleComboIndex(CZwTblStyleComboExecCtx* h, int nIndex)
	{
		*(int*)((int)h + 16) = nIndex;
	}

	internal static unsafe int GetTblStyleComboIndex(CZwTblStyleComboExecCtx* h)
	{
		return *(int*)((int)h + 16);
	}

	/// <summary>
	/// Stores the pointer as given and overwrites the previous one without releasing it. Because
	/// FreeTblStyleComboText releases this slot with free, call it before replacing text the
	/// context owns, and store only memory that free can release.
	/// </summary>
	internal static unsafe void SetTblStyleComboText(CZwTblStyleComboExecCtx* h, char* pText)
	{
		*(char**)((int)h + 24) = pText;
	}

	internal static unsafe char* GetTblStyleComboText(CZwTblStyleComboExecCtx* h)
	{
		return *(char**)((int)h + 24);
	}

	internal static unsafe void FreeTblStyleComboText(CZwTblStyleComboExecCtx* h)
	{
		// The slot is read as a raw address; zero means no text is held.
		uint num = (uint)(*(int*)((int)h + 24));
		if (num != 0)
		{
			// Zeroing the slot after free means a second call sees zero and does nothing, and
			// GetTblStyleComboText then returns null rather than the released address.
			Module1.free((void*)num);
			*(int*)((int)h + 24) = 0;
		}
	}

	/// <summary>
	/// Each wrapper holds a GCHandle value at byte offset 4. GetTblStyleInfoCtx turns it back into
	/// the managed ZwTblStyleComboInfoCtx, and this accessor forwards one call to that object, so
	/// the handle must still be allocated.
	/// </summary>
	internal static unsafe int GetTblStyleInfoCurSel(ZwTblStyleComboInfoCtxWrapper* h)
	{
		return Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetTblStyleInfoCurSel(ZwTblStyleComboInfoCtxWrapper* h, int nCurSel)
	{
		Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).setCurSel(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTblStyleInfoEnabled(ZwTblStyleComboInfoCtxWrapper* h)
	{
		return Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetTblStyleInfoEnabled(ZwTblStyleComboInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).setEnabled(bEnable);
	}

	internal static unsafe int GetTblStyleInfoIndex(ZwTblStyleComboInfoCtxWrapper* h)
	{
		return Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).getIndex();
	}

	internal static unsafe void SetTblStyleInfoIndex(ZwTblStyleComboInfoCtxWrapper* h, int nIndex)
	{
		Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).setIndex(nIndex);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTblStyleInfoFocused(ZwTblStyleComboInfoCtxWrapper* h)
	{
		return Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).isFocused();
	}

	internal static unsafe void SetTblStyleInfoLbText(ZwTblStyleComboInfoCtxWrapper* h, char* pStr)
	{
		// new string(char*) copies characters up to the first null terminator, so the native
		// buffer is not referenced after this line; a null pointer gives an empty string.
		string str = new string(pStr);
		Module1.GetTblStyleInfoCtx((TableStyleComboHandle*)((int)h + 4)).setLBText(str);
	}

	/// <summary>
	/// The layer-state context uses its own layout: oper at 0, text pointer at 12, selection at 16,
	/// index at 20, focus byte at 24 and enabled byte at 25. Offsets therefore cannot be copied
	/// from the table-style accessors.
	/// </summary>
	internal static unsafe void SetLayerStateComboFocus(CZwLayerStateComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 24) = bFocus;
	}

	internal static unsafe int GetLayerStateComboCurSel(CZwLayerStateComboExecCtx* h)
	{
		return *(int*)((int)h + 16);
	}

	internal static unsafe void SetLayerStateComboCurSel(CZwLayerStateComboExecCtx* h, int nCurSel)
	{
		*(int*)((int)h + 16) = nCurSel;
	}

	internal static unsafe CZwLayerStateComboExecCtx.eOper GetLayerStateComboOper(CZwLayerStateComboExecCtx* h)
	{
		return (CZwLayerStateComboExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetLayerStateComboEnabled(CZwLayerStateComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 25) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsLayerStateComboEnabled(CZwLayerStateComboExecCtx* h)
	{
		return *(byte*)((int)h + 25) != 0;
	}

	internal static unsafe void SetLayerStateComboIndex(CZwLayerStateComboExecCtx* h, int nIndex)
	{
		*(int*)((int)h + 20) = nIndex;
	}

	internal static unsafe int GetLayerStateComboIndex(CZwLayerStateComboExecCtx* h)
	{
		return *(int*)((int)h + 20);
	}

	/// <summary>
	/// Same ownership rule as the table-style text: the old pointer at offset 12 is overwritten,
	/// not freed, and FreeLayerStateComboText releases this slot with free and then zeroes it.
	/// </summary>
	internal static unsafe void SetLayerStateComboText(CZwLayerStateComboExecCtx* h, char* pText)
	{
		*(char**)((int)h + 12) = pText;
	}

	internal static unsafe char* GetLayerStateComboText(CZwLayerStateComboExecCtx* h)
	{
		return *(char**)((int)h + 12);
	}

	internal static unsafe void FreeLayerStateComboText(CZwLayerStateComboExecCtx* h)
	{
		uint num = (uint)(*(int*)((int)h + 12));
		if (num != 0)
		{
			Module1.free((void*)num);
			*(int*)((int)h + 12) = 0;
		}
	}

	/// <summary>
	/// Forwards through the LayerStateHandle at wrapper offset 4, resolved by GetLayerStateInfoCtx.
	/// </summary>
	internal static unsafe int GetLayerStateInfoCurSel(CZwLayerStateInfoCtxWrapper* h)
	{
		return Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetLayerStateInfoCurSel(CZwLayerStateInfoCtxWrapper* h, int nCurSel)
	{
		Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).setCurSel(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsLayerStateInfoEnabled(CZwLayerStateInfoCtxWrapper* h)
	{
		return Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetLayerStateInfoEnabled(CZwLayerStateInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).setEnabled(bEnable);
	}

	internal static unsafe int GetLayerStateInfoIndex(CZwLayerStateInfoCtxWrapper* h)
	{
		return Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).getIndex();
	}

	internal static unsafe void SetLayerStateInfoIndex(CZwLayerStateInfoCtxWrapper* h, int nIndex)
	{
		Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).setIndex(nIndex);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsLayerStateInfoFocused(CZwLayerStateInfoCtxWrapper* h)
	{
		return Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).isFocused();
	}

	internal static unsafe void SetLayerStateInfoLbText(CZwLayerStateInfoCtxWrapper* h, char* pStr)
	{
		string str = new string(pStr);
		Module1.GetLayerStateInfoCtx((LayerStateHandle*)((int)h + 4)).setLBText(str);
	}

	/// <summary>
	/// The text-size context shares the layer-state offsets (text 12, selection 16, index 20, focus
	/// 24, enabled 25). Only a getter exists for its text pointer, so nothing here writes or frees
	/// that slot.
	/// </summary>
	internal static unsafe void SetTextSizeComboFocus(CZwTextSizeComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 24) = bFocus;
	}

	internal static unsafe int GetTextSizeComboCurSel(CZwTextSizeComboExecCtx* h)
	{
		return *(int*)((int)h + 16);
	}

	internal static unsafe void SetTextSizeComboCurSel(CZwTextSizeComboExecCtx* h, int nCurSel)
	{
		*(int*)((int)h + 16) = nCurSel;
	}

	internal static unsafe CZwTextSizeComboExecCtx.eOper GetTextSizeComboOper(CZwTextSizeComboExecCtx* h)
	{
		return (CZwTextSizeComboExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetTextSizeComboEnabled(CZwTextSizeComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 25) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTextSizeComboEnabled(CZwTextSizeComboExecCtx* h)
	{
		return *(byte*)((int)h + 25) != 0;
	}

	internal static unsafe void SetTextSizeComboIndex(CZwTextSizeComboExecCtx* h, int nIndex)
	{
		*(int*)((int)h + 20) = nIndex;
	}

	internal static unsafe int GetTextSizeComboIndex(CZwTextSizeComboExecCtx* h)
	{
		return *(int*)((int)h + 20);
	}

	internal static unsafe char* GetTextSizeComboText(CZwTextSizeComboExecCtx* h)
	{
		return *(char**)((int)h + 12);
	}

	internal static unsafe int GetTextSizeInfoCurSel(CZwTextSizeInfoCtxWrapper* h)
	{
		return Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetTextSizeInfoCurSel(CZwTextSizeInfoCtxWrapper* h, int nCurSel)
	{
		Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).setCurSel(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTextSizeInfoEnabled(CZwTextSizeInfoCtxWrapper* h)
	{
		return Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetTextSizeInfoEnabled(CZwTextSizeInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).setEnabled(bEnable);
	}

	internal static unsafe int GetTextSizeInfoIndex(CZwTextSizeInfoCtxWrapper* h)
	{
		return Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).getIndex();
	}

	internal static unsafe void SetTextSizeInfoIndex(CZwTextSizeInfoCtxWrapper* h, int nIndex)
	{
		Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).setIndex(nIndex);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTextSizeInfoFocused(CZwTextSizeInfoCtxWrapper* h)
	{
		return Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).isFocused();
	}

	/// <summary>
	/// Unlike the other Info wrappers, this one passes a double to setTextSize instead of a
	/// list-box string.
	/// </summary>
	internal static unsafe void SetTextSizeInfoValue(CZwTextSizeInfoCtxWrapper* h, double rVal)
	{
		Module1.GetTextSizeInfoCtx((TextSizeHandle*)((int)h + 4)).setTextSize(rVal);
	}

	/// <summary>
	/// The view-list context keeps its selection at 16, index at 20, focus byte at 24, enabled byte
	/// at 25, text pointer at 28 and embedded item vector at 32.
	/// </summary>
	internal static unsafe void SetViewListFocus(CZwViewListExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 24) = bFocus;
	}

	internal static unsafe int GetViewListCurSel(CZwViewListExecCtx* h)
	{
		return *(int*)((int)h + 16);
	}

	internal static unsafe void SetViewListCurSel(CZwViewListExecCtx* h, int nCurSel)
	{
		*(int*)((int)h + 16) = nCurSel;
	}

	internal static unsafe CZwViewListExecCtx.eOper GetViewListOper(CZwViewListExecCtx* h)
	{
		return (CZwViewListExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetViewListEnabled(CZwViewListExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 25) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsViewListEnabled(CZwViewListExecCtx* h)
	{
		return *(byte*)((int)h + 25) != 0;
	}

	internal static unsafe ViewListInfoVector* GetViewListItems(CZwViewListExecCtx* h)
	{
		// Returns the address of the vector embedded at offset 32; GetViewListCount and
		// GetViewListAt then read its begin and end addresses.
		return (ViewListInfoVector*)((int)h + 32);
	}

	internal static unsafe void SetViewListIndex(CZwViewListExecCtx* h, int nIndex)
	{
		*(int*)((int)h + 20) = nIndex;
	}

	internal static unsafe int GetViewListIndex(CZwViewListExecCtx* h)
	{
		return *(int*)((int)h + 20);
	}

	/// <summary>
	/// Only read access exists for the view-list text; no accessor here frees or clears offset 28.
	/// </summary>
	internal static unsafe char* GetViewListText(CZwViewListExecCtx* h)
	{
		return *(char**)((int)h + 28);
	}

	/// <summary>
	/// Resolved through GetViewListInfoCtx, which reads the GcHandleCell at wrapper offset 4.
	/// </summary>
	internal static unsafe int GetViewListInfoCurSel(ZwViewListInfoCtxWrapper* h)
	{
		return Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetViewListInfoCurSel(ZwViewListInfoCtxWrapper* h, int nCurSel)
	{
		Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).setCurSel(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsViewListInfoEnabled(ZwViewListInfoCtxWrapper* h)
	{
		return Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetViewListInfoEnabled(ZwViewListInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).setEnabled(bEnable);
	}

	internal static unsafe int GetViewListInfoIndex(ZwViewListInfoCtxWrapper* h)
	{
		return Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).getIndex();
	}

	internal static unsafe void SetViewListInfoIndex(ZwViewListInfoCtxWrapper* h, int nIndex)
	{
		Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).setIndex(nIndex);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsViewListInfoFocused(ZwViewListInfoCtxWrapper* h)
	{
		return Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).isFocused();
	}

	internal static unsafe void SetViewListInfoLbText(ZwViewListInfoCtxWrapper* h, char* pStr)
	{
		string str = new string(pStr);
		Module1.GetViewListInfoCtx((GcHandleCell*)((int)h + 4)).setLBText(str);
	}

	/// <summary>
	/// The circle-sides context is smaller: oper at 0, selection int at 12, focus byte at 16 and
	/// enabled byte at 17.
	/// </summary>
	internal static unsafe void SetCircSidesListFocus(CZwCircSidesListExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 16) = bFocus;
	}

	internal static unsafe short GetCircSidesListCurSel(CZwCircSidesListExecCtx* h)
	{
		// Narrows the stored int to short by dropping the upper 16 bits. For example, 70000 comes
		// back as 4464 (70000 minus 65536), while values from -32768 to 32767 pass through
		// unchanged.
		return (short)(*(int*)((int)h + 12));
	}

	internal static unsafe CZwCircSidesListExecCtx.eOper GetCircSidesListOper(CZwCircSidesListExecCtx* h)
	{
		return (CZwCircSidesListExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetCircSidesListEnabled(CZwCircSidesListExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 17) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsCircSidesListEnabled(CZwCircSidesListExecCtx* h)
	{
		return *(byte*)((int)h + 17) != 0;
	}

	internal static unsafe void SetShadeModeFocus(CZwShadeModeExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 16) = bFocus;
	}

	internal static unsafe short GetShadeModeCurSel(CZwShadeModeExecCtx* h)
	{
		return (short)(*(int*)((int)h + 12));
	}

	/// <summary>
	/// Widens the short with sign extension, so -1 is stored as the int -1 and GetShadeModeCurSel
	/// reads it back as -1.
	/// </summary>
	internal static unsafe void SetShadeModeCurSel(CZwShadeModeExecCtx* h, short nCurSel)
	{
		*(int*)((int)h + 12) = nCurSel;
	}

	internal static unsafe CZwShadeModeExecCtx.eOper GetShadeModeOper(CZwShadeModeExecCtx* h)
	{
		return (CZwShadeModeExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetShadeModeEnabled(CZwShadeModeExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 17) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsShadeModeEnabled(CZwShadeModeExecCtx* h)
	{
		return *(byte*)((int)h + 17) != 0;
	}

	internal static unsafe ShadeModeComboInfoVector* GetShadeModeItems(CZwShadeModeExecCtx* h)
	{
		// The shade-mode item vector is embedded at offset 20, after the enabled byte at 17, and
		// its elements are 12 bytes wide as GetShadeModeComboAt steps them.
		return (ShadeModeComboInfoVector*)((int)h + 20);
	}

	/// <summary>
	/// The value is passed to setCircSides on the managed context resolved from the CircSidesHandle
	/// at wrapper offset 4.
	/// </summary>
	internal static unsafe void SetCircSidesInfoValue(ZwCircSidesInfoCtxWrapper* h, short nCurSel)
	{
		Module1.GetCircSidesInfoContext((CircSidesHandle*)((int)h + 4)).setCircSides(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsCircSidesInfoEnabled(ZwCircSidesInfoCtxWrapper* h)
	{
		return Module1.GetCircSidesInfoContext((CircSidesHandle*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetCircSidesInfoEnabled(ZwCircSidesInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetCircSidesInfoContext((CircSidesHandle*)((int)h + 4)).setEnabled(bEnable);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsCircSidesInfoFocused(ZwCircSidesInfoCtxWrapper* h)
	{
		return Module1.GetCircSidesInfoContext((CircSidesHandle*)((int)h + 4)).isFocused();
	}

	internal static unsafe short GetShadeModeInfoCurSel(ZwShadeModeInfoCtxWrapper* h)
	{
		// curSel returns an int, which is narrowed here to short, so values above 32767 wrap the
		// same way as in GetCircSidesListCurSel.
		return (short)Module1.GetShadeModeInfoCtx((GcHandleRef*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetShadeModeInfoCurSel(ZwShadeModeInfoCtxWrapper* h, short nCurSel)
	{
		Module1.GetShadeModeInfoCtx((GcHandleRef*)((int)h + 4)).setCurSel((int)nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsShadeModeInfoEnabled(ZwShadeModeInfoCtxWrapper* h)
	{
		return Module1.GetShadeModeInfoCtx((GcHandleRef*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetShadeModeInfoEnabled(ZwShadeModeInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetShadeModeInfoCtx((GcHandleRef*)((int)h + 4)).setEnabled(bEnable);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsShadeModeInfoFocused(ZwShadeModeInfoCtxWrapper* h)
	{
		return Module1.GetShadeModeInfoCtx((GcHandleRef*)((int)h + 4)).isFocused();
	}

	/// <summary>
	/// The MLeader-style context places its selection at 12, index at 16, focus byte at 20, enabled
	/// byte at 21, text pointer at 24 and item vector at 28.
	/// </summary>
	internal static unsafe void SetMLeaderStyleComboFocus(CZwMLeaderStyleComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
	{
		*(bool*)((int)h + 20) = bFocus;
	}

	internal static unsafe int GetMLeaderStyleComboCurSel(CZwMLeaderStyleComboExecCtx* h)
	{
		return *(int*)((int)h + 12);
	}

	internal static unsafe void SetMLeaderStyleComboCurSel(CZwMLeaderStyleComboExecCtx* h, int nCurSel)
	{
		*(int*)((int)h + 12) = nCurSel;
	}

	internal static unsafe CZwMLeaderStyleComboExecCtx.eOper GetMLeaderStyleComboOper(CZwMLeaderStyleComboExecCtx* h)
	{
		return (CZwMLeaderStyleComboExecCtx.eOper)(*(int*)h);
	}

	internal static unsafe void SetMLeaderStyleComboEnabled(CZwMLeaderStyleComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
	{
		*(bool*)((int)h + 21) = bEnabled;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsMLeaderStyleComboEnabled(CZwMLeaderStyleComboExecCtx* h)
	{
		return *(byte*)((int)h + 21) != 0;
	}

	internal static unsafe MLeaderStyleComboInfoVector* GetMLeaderStyleComboItems(CZwMLeaderStyleComboExecCtx* h)
	{
		return (MLeaderStyleComboInfoVector*)((int)h + 28);
	}

	internal static unsafe void SetMLeaderStyleComboIndex(CZwMLeaderStyleComboExecCtx* h, int nIndex)
	{
		*(int*)((int)h + 16) = nIndex;
	}

	internal static unsafe int GetMLeaderStyleComboIndex(CZwMLeaderStyleComboExecCtx* h)
	{
		return *(int*)((int)h + 16);
	}

	/// <summary>
	/// Same ownership rule as the other text setters: the old pointer is overwritten, and
	/// FreeMLeaderStyleComboText releases this slot with free and then zeroes it.
	/// </summary>
	internal static unsafe void SetMLeaderStyleComboText(CZwMLeaderStyleComboExecCtx* h, char* pText)
	{
		*(char**)((int)h + 24) = pText;
	}

	internal static unsafe char* GetMLeaderStyleComboText(CZwMLeaderStyleComboExecCtx* h)
	{
		return *(char**)((int)h + 24);
	}

	internal static unsafe void FreeMLeaderStyleComboText(CZwMLeaderStyleComboExecCtx* h)
	{
		uint num = (uint)(*(int*)((int)h + 24));
		if (num != 0)
		{
			Module1.free((void*)num);
			*(int*)((int)h + 24) = 0;
		}
	}

	/// <summary>
	/// Forwards through the GcHandleTag at wrapper offset 4, resolved by GetMLeaderStyleInfoCtx.
	/// </summary>
	internal static unsafe int GetMLeaderStyleInfoCurSel(ZwMLeaderStyleInfoCtxWrapper* h)
	{
		return Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).curSel();
	}

	internal static unsafe void SetMLeaderStyleInfoCurSel(ZwMLeaderStyleInfoCtxWrapper* h, int nCurSel)
	{
		Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).setCurSel(nCurSel);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsMLeaderStyleInfoEnabled(ZwMLeaderStyleInfoCtxWrapper* h)
	{
		return Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).isEnabled();
	}

	internal static unsafe void SetMLeaderStyleInfoEnabled(ZwMLeaderStyleInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
	{
		Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).setEnabled(bEnable);
	}

	internal static unsafe int GetMLeaderStyleInfoIndex(ZwMLeaderStyleInfoCtxWrapper* h)
	{
		return Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).getIndex();
	}

	internal static unsafe void SetMLeaderStyleInfoIndex(ZwMLeaderStyleInfoCtxWrapper* h, int nIndex)
	{
		Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).setIndex(nIndex);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsMLeaderStyleInfoFocused(ZwMLeaderStyleInfoCtxWrapper* h)
	{
		return Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).isFocused();
	}

	internal static unsafe void SetMLeaderStyleInfoLbText(ZwMLeaderStyleInfoCtxWrapper* h, char* pStr)
	{
		string str = new string(pStr);
		Module1.GetMLeaderStyleInfoCtx((GcHandleTag*)((int)h + 4)).setLBText(str);
	}

	internal static unsafe void DisposeMessageCenter(ZwMessageCenterWrapper* h)
	{
		// Frees the GCHandle held at the start of the wrapper and zeroes it. A second call passes
		// a zero value to FreeMessageCenterHandle, whose GCHandle conversion then throws
		// InvalidOperationException.
		Module1.FreeMessageCenterHandle((GcHandleHolder*)h);
	}

	internal static unsafe uint GetLayerInfoCount(LayerInfoVector* h)
	{
		// The vector's first int is its begin address and the int at offset 4 is its end address.
		// The byte distance divided by the 20-byte element size gives the count, so begin 0x1000
		// and end 0x1064 (100 bytes) yield 5, and begin equal to end yields 0.
		return (uint)((*(int*)((int)h + 4) - *(int*)h) / 20);
	}

	internal static unsafe CZwLayerInfo* GetLayerInfoAt(LayerInfoVector* h, uint _Pos)
	{
		// Adds pos times 20 to the begin address without checking pos against GetLayerInfoCount,
		// so callers keep pos below the count; pos 2 with begin 0x1000 gives 0x1028.
		return (CZwLayerInfo*)((int)(_Pos * 20) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwLayerInfoCtx GetLayerInfoCtx(LayerInfoCtxHandle* h)
	{
		// The handle struct's first int holds the GCHandle value. The explicit conversion rebuilds
		// the GCHandle and throws InvalidOperationException when the value is zero, and the cast
		// of Target throws InvalidCastException if the handle refers to another type.
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwLayerInfoCtx)gchandle.Target;
	}

	[DebuggerStepThrough]
	[SecuritySafeCritical]
	internal static unsafe GcHandleHolder* CreateMessageCenterHandle(GcHandleHolder* h)
	{
		// Allocates a normal handle with a null target, so the holder owns a live handle before
		// any message center exists; SetMessageCenter can later fill in the target without
		// allocating.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(void**)h = intPtr.ToPointer();
		return h;
	}

	internal static unsafe GcHandleHolder* CreateMessageCenterHandleFor(GcHandleHolder* h, CWpfMessageCenter t)
	{
		// Allocating a normal handle for t keeps that object reachable until
		// FreeMessageCenterHandle releases the handle.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(t);
		*(void**)h = intPtr.ToPointer();
		return h;
	}

	[SpecialName]
	internal static unsafe GcHandleHolder* CopyMessageCenterHandle(GcHandleHolder* h, GcHandleHolder* r)
	{
		// Allocates a second, independent handle to the same target instead of sharing r's handle
		// value. Each of h and r must then be freed once, and freeing one leaves the other usable.
		IntPtr value = new IntPtr(*(int*)r);
		GCHandle gchandle = (GCHandle)value;
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(gchandle.Target);
		*(void**)h = intPtr.ToPointer();
		return h;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeMessageCenterHandle(GcHandleHolder* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		// After Free the slot is zeroed, so a later GetMessageCenter or Free on this holder throws
		// rather than reusing the released handle value.
		gchandle.Free();
		*(int*)h = 0;
	}

	internal static unsafe GcHandleHolder* SetMessageCenter(GcHandleHolder* h, GcHandleHolder* r)
	{
		// Moves r's target into h's existing handle without allocating or freeing anything. h must
		// already hold a live handle, for example from CreateMessageCenterHandle; afterwards both
		// handles point at one object but stay separate.
		CWpfMessageCenter target = Module1.GetMessageCenter(r);
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Target = target;
		return h;
	}

	internal static unsafe uint GetTxtStyleComboCount(TextStyleVector* h)
	{
		// Subtraction binds tighter than the shift, so this is (end minus begin) shifted right by
		// 3 for 8-byte elements. For example, begin 0x2000 and end 0x2018 give 24 bytes and a
		// count of 3.
		return (uint)(*(int*)((int)h + 4) - *(int*)h >> 3);
	}

	internal static unsafe CZwTxtStyleComboInfo* GetTxtStyleComboAt(TextStyleVector* h, uint _Pos)
	{
		// Steps by 8 bytes, matching the shift in GetTxtStyleComboCount; pos is not checked
		// against that count.
		return (CZwTxtStyleComboInfo*)((int)(_Pos * 8) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwTxtStyleComboInfoCtx GetTxtStyleComboInfoCtx(TextStyleComboHandle* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwTxtStyleComboInfoCtx)gchandle.Target;
	}

	/// <summary>
	/// Same 8-byte element arithmetic as the text-style vector, applied to the vector returned by
	/// GetTblStyleComboItems.
	/// </summary>
	internal static unsafe uint GetTblStyleComboCount(TableStyleVector* h)
	{
		return (uint)(*(int*)((int)h + 4) - *(int*)h >> 3);
	}

	internal static unsafe CZwTblStyleComboInfo* GetTblStyleComboAt(TableStyleVector* h, uint _Pos)
	{
		return (CZwTblStyleComboInfo*)((int)(_Pos * 8) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwTblStyleComboInfoCtx GetTblStyleInfoCtx(TableStyleComboHandle* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwTblStyleComboInfoCtx)gchandle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ZwLayerStateInfoCtx GetLayerStateInfoCtx(LayerStateHandle* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwLayerStateInfoCtx)gchandle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ZwTextSizeInfoCtx GetTextSizeInfoCtx(TextSizeHandle* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwTextSizeInfoCtx)gchandle.Target;
	}

	internal static unsafe uint GetViewListCount(ViewListInfoVector* h)
	{
		return (uint)(*(int*)((int)h + 4) - *(int*)h >> 3);
	}

	internal static unsafe CZwViewListInfo* GetViewListAt(ViewListInfoVector* h, uint _Pos)
	{
		// Element stride of 8 matches the shift in GetViewListCount; pos must stay below that
		// count.
		return (CZwViewListInfo*)((int)(_Pos * 8) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwViewListInfoCtx GetViewListInfoCtx(GcHandleCell* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwViewListInfoCtx)gchandle.Target;
	}

	internal static unsafe uint GetShadeModeComboCount(ShadeModeComboInfoVector* h)
	{
		// Twelve-byte elements use a division rather than a shift: begin 0x3000 and end 0x3024
		// span 36 bytes, giving 3 entries.
		return (uint)((*(int*)((int)h + 4) - *(int*)h) / 12);
	}

	internal static unsafe CZwShadeModeComboInfo* GetShadeModeComboAt(ShadeModeComboInfoVector* h, uint _Pos)
	{
		return (CZwShadeModeComboInfo*)((int)(_Pos * 12) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwShadeModeComboInfoCtx GetShadeModeInfoCtx(GcHandleRef* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwShadeModeComboInfoCtx)gchandle.Target;
	}

	internal static unsafe uint GetMLeaderStyleComboCount(MLeaderStyleComboInfoVector* h)
	{
		return (uint)(*(int*)((int)h + 4) - *(int*)h >> 3);
	}

	internal static unsafe CZwMLeaderStyleComboInfo* GetMLeaderStyleComboAt(MLeaderStyleComboInfoVector* h, uint _Pos)
	{
		return (CZwMLeaderStyleComboInfo*)((int)(_Pos * 8) + *(int*)h);
	}

	[SecuritySafeCritical]
	internal static unsafe ZwMLeaderStyleComboInfoCtx GetMLeaderStyleInfoCtx(GcHandleTag* h)
	{
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (ZwMLeaderStyleComboInfoCtx)gchandle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe CWpfMessageCenter GetMessageCenter(GcHandleHolder* h)
	{
		// Used by SetMessageCenter to read the source target; it throws for a holder whose slot
		// was zeroed by FreeMessageCenterHandle.
		IntPtr value = new IntPtr(*(int*)h);
		GCHandle gchandle = (GCHandle)value;
		return (CWpfMessageCenter)gchandle.Target;
	}

	internal static unsafe void* @new(uint __unnamed000, void* _Where)
	{
		// This placement form returns the given address without allocating and ignores the size
		// argument, so the caller supplies storage large enough for the object.
		return _Where;
	}

	internal static unsafe void delete(void* h, void* r)
	{
	}

	internal static unsafe void RegisterAtExit()
	{
		// Registers bqp through _atexit_m so that it runs when the exit handlers run.
		_atexit_m((delegate*<void>)(&bqp));
	}

	internal static unsafe void ReleaseIteratorBase(std._Iterator_base0* h, void* r)
	{
	}

	internal static unsafe CZwLayerInfo* ResetLayerInfo(CZwLayerInfo* h)
	{
		*(short*)h = 0;
		*(short*)((int)h + 2) = 0;
		*(short*)((int)h + 4) = 0;
		*(short*)((int)h + 6) = 0;
		*(short*)((int)h + 8) = 0;
		*(sbyte*)((int)h + 10) = 0;
		*(sbyte*)((int)h + 11) = 0;
		*(sbyte*)((int)h + 12) = 0;
		*(sbyte*)((int)h + 13) = 0;
		*(int*)((int)h + 16) = 0;
		return h;
	}

	internal static unsafe void ReleaseLayerInfoName(CZwLayerInfo* h)
	{
		// Releases the pointer at offset 16 when it is nonzero but leaves the slot unchanged, so
		// the entry must be reset or discarded before another release or read of that slot.
		uint num = (uint)(*(int*)((int)h + 16));
		if (num != 0)
		{
			Module1.free((void*)num);
		}
	}
}
