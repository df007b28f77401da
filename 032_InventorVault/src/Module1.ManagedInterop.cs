/*
 * Bridges native-layout objects and managed .NET objects for the vault search and browsing UI.
 * Native objects are addressed through raw 32-bit pointers at fixed byte offsets, and managed
 * objects are reached through GCHandle values stored in int slots, which the Free and Destroy
 * helpers release and zero. The vector helpers treat a buffer as three pointers at offsets 4, 8
 * and 12 (first, last, end of capacity) and derive counts by dividing byte spans by the element
 * size. The dialog and shortcut helpers pair native implementation blocks with Windows Forms
 * controls and event sinks through those handles.
 */
using Connectivity.Common;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Utils;
using Connectivity.Web.Services.Unmanaged.Proxy;
using Microsoft.VisualC.MFC;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Windows.Forms;

internal partial class Module1
{
	/// <summary>
	/// The first slot of h holds the implementation block, and that block's own first slot holds a
	/// GCHandle; the handle is freed before the block is deleted, and both slots are zeroed so a
	/// repeated call on the same h finds null and does nothing further.
	/// </summary>
	internal unsafe static void DestroyDWFPublishUtil(DWFPublishUtil* h)
	{
		DWFPublishUtil.DWFImplement* ptr = (DWFPublishUtil.DWFImplement*)*(int*)h;
		if (ptr != null)
		{
			GCHandle gchandle = (GCHandle)new IntPtr(*(int*)ptr);
			gchandle.Free();
			*(int*)ptr = 0;
			@delete((void*)ptr);
		}
		*(int*)h = 0;
	}

	/// <summary>
	/// The slot stores a GCHandle as an int; it is zeroed after freeing so a later read of h does
	/// not rebuild a handle that has already been released.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static void FreeCookie(lz* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Free();
		*(int*)h = 0;
	}

	/// <summary>
	/// Passes the member at byte offset 8 of the status to crx; the first 8 bytes are left
	/// untouched.
	/// </summary>
	internal unsafe static void DestroyErrorStatus(VaultFileSystem.ErrorStatus* h)
	{
		crx((Connectivity.Web.Services.Unmanaged.Proxy.Exception*)((byte*)h + 8));
	}

	internal static int GetMaxMimeParts()
	{
		return ResourcePartsUtils.MaxMimeParts;
	}

	internal static void SaveGlobalPreferences()
	{
		ExplorerApp.GlobalPreferences.Save();
	}

	/// <summary>
	/// Values 0 to 3 pass through unchanged; any other value maps to 0, so an unknown instruction
	/// becomes the same native value as instruction 0.
	/// </summary>
	internal static int ToNativeInstruction(EPromptInstruction mInstruction)
	{
		switch ((int)mInstruction)
		{
		case 0:
			return 0;
		case 1:
			return 1;
		case 2:
			return 2;
		case 3:
			return 3;
		}
		return 0;
	}

	/// <summary>
	/// Values 0 to 6 pass through unchanged; anything outside that range falls back to 0.
	/// </summary>
	internal static int ToNativeResponse(EPromptResponse mResponse)
	{
		switch ((int)mResponse)
		{
		case 0:
			return 0;
		case 1:
			return 1;
		case 2:
			return 2;
		case 3:
			return 3;
		case 4:
			return 4;
		case 5:
			return 5;
		case 6:
			return 6;
		}
		return 0;
	}

	/// <summary>
	/// While azg is true, the first call initializes the prompt manager and then clears azg, so
	/// InitializePromptManager runs once and later calls only fetch the instance. The two branches
	/// cover both values of azg, so a result is always assigned.
	/// </summary>
	internal static c.PrefPrMgr GetPromptManagerInstance()
	{
		bool flag = true;
		c.PrefPrMgr result = null;
		if (!azg)
		{
			result = c.PrefPrMgr.Instance();
		}
		else if (azg == flag)
		{
			result = c.PrefPrMgr.Instance();
			result.InitializePromptManager();
			azg = false;
		}
		return result;
	}

	/// <summary>
	/// Called only for its side effect: the first call performs the one-time initialization in
	/// GetPromptManagerInstance.
	/// </summary>
	internal static void SetupPromptItems()
	{
		Module1.GetPromptManagerInstance();
	}

	internal static void SavePromptItems()
	{
		Module1.GetPromptManagerInstance().SavePromptItems();
	}

	internal unsafe static void ClearSearchConditionVector(std.ml* h)
	{
		Module1.TidySearchConditionVector(h);
	}

	/// <summary>
	/// Vector assignment in five cases: self-assignment does nothing; an empty source goes to chs;
	/// a source no larger than the current size is copied over existing elements; a source that
	/// fits the capacity is copied over and then appended; otherwise the buffer is rebuilt.
	/// </summary>
	internal unsafe static std.ml* AssignSearchConditionVector(std.ml* h, std.ml* _Right)
	{
		if (h != _Right)
		{
			int rightFirst = *(int*)((byte*)_Right + 4);
			int rightLast = 0;
			int rightCount = 0;
			if (rightFirst != 0)
			{
				rightLast = *(int*)((byte*)_Right + 8);
				// Elements are 136 bytes, so a span from 0x1000 to 0x1110 is 272 bytes, or 2
				// elements.
				rightCount = (rightLast - rightFirst) / 136;
			}
			if (rightCount == 0)
			{
				Module1.chs(h);
				return h;
			}
			int value = *(int*)((byte*)h + 4);
			int size;
			if (value != 0)
			{
				size = (*(int*)((byte*)h + 8) - value) / 136;
			}
			else
			{
				size = 0;
			}
			// Example: h holds 5 elements and the source holds 3, so 3 are copied over the front,
			// csq runs on the 2 left over, and last becomes first + 408.
			if ((uint)rightCount <= (uint)size)
			{
				SearchCondition* searchConditionPtr = Module1.CopySearchConditions((SearchCondition*)rightFirst, (SearchCondition*)rightLast, (SearchCondition*)value);
				SearchCondition* value1 = (SearchCondition*)*(int*)((byte*)h + 8);
				for (SearchCondition* i = searchConditionPtr; i != value1; i = (SearchCondition*)((byte*)i + 136))
				{
					Module1.csq(i);
				}
				int num4 = *(int*)((byte*)_Right + 4);
				int num5;
				if (num4 != 0)
				{
					num5 = (*(int*)((byte*)_Right + 8) - num4) / 136;
				}
				else
				{
					num5 = 0;
				}
				*(int*)((byte*)h + 8) = num5 * 136 + *(int*)((byte*)h + 4);
				return h;
			}
			int capacity;
			if (value != 0)
			{
				capacity = (*(int*)((byte*)h + 12) - value) / 136;
			}
			else
			{
				capacity = 0;
			}
			// Here the source is longer than h but fits its capacity: the first size source
			// elements overwrite the existing ones, and cjd builds the rest into the raw space
			// after last.
			if ((uint)rightCount <= (uint)capacity)
			{
				// This is the point in the source that lines up with h's current end; source
				// elements before it overwrite live elements, and those from it onward are
				// appended.
				SearchCondition* searchConditionPtr1 = (SearchCondition*)(Module1.SearchConditionVectorSize(h) * 136u + (uint)rightFirst);
				Module1.CopySearchConditions((SearchCondition*)rightFirst, searchConditionPtr1, (SearchCondition*)value);
				*(int*)((byte*)h + 8) = (int)Module1.cjd(h, searchConditionPtr1, (SearchCondition*)*(int*)((byte*)_Right + 8), (SearchCondition*)*(int*)((byte*)h + 8));
				return h;
			}
			// The source does not fit, so every live element goes through csq and the buffer is
			// released before a new one is allocated.
			if (value != 0)
			{
				SearchCondition* value3 = (SearchCondition*)*(int*)((byte*)h + 8);
				for (SearchCondition* i1 = (SearchCondition*)value; i1 != value3; i1 = (SearchCondition*)((byte*)i1 + 136))
				{
					Module1.csq(i1);
				}
				Module1.@delete((void*)*(int*)((byte*)h + 4));
			}
			// rightCount is nonzero here, so BuySearchConditionVector does not take its
			// zero-capacity path; it zeroes the three pointers before allocating.
			if (Module1.BuySearchConditionVector(h, Module1.SearchConditionVectorSize(_Right)))
			{
				*(int*)((byte*)h + 8) = (int)Module1.cjd(h, (SearchCondition*)*(int*)((byte*)_Right + 4), (SearchCondition*)*(int*)((byte*)_Right + 8), (SearchCondition*)*(int*)((byte*)h + 4));
			}
		}
		return h;
	}

	internal unsafe static void TidyInt64Vector(std.mm* h)
	{
		int value = *(int*)((byte*)h + 4);
		if (value != 0)
		{
			Module1.@delete((void*)value);
		}
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
	}

	/// <summary>
	/// Same five-case assignment as for search conditions, but with 8-byte elements copied by
	/// memmove_s, and with no per-element call before the buffer is overwritten or freed.
	/// </summary>
	internal unsafe static std.mm* AssignInt64Vector(std.mm* h, std.mm* _Right)
	{
		if (h != _Right)
		{
			int rightFirst = *(int*)((byte*)_Right + 4);
			int rightLast = 0;
			int rightCount = 0;
			if (rightFirst != 0)
			{
				rightLast = *(int*)((byte*)_Right + 8);
				rightCount = (rightLast - rightFirst) >> 3;
			}
			if (rightCount == 0)
			{
				Module1.chw(h);
				return h;
			}
			int value = *(int*)((byte*)h + 4);
			int num4;
			if (value != 0)
			{
				num4 = (*(int*)((byte*)h + 8) - value) >> 3;
			}
			else
			{
				num4 = 0;
			}
			// When h already holds at least as many values, the source bytes overwrite the front
			// and last is moved down to first + count * 8.
			if ((uint)rightCount <= (uint)num4)
			{
				Module1.CopyInt64((long*)rightFirst, (long*)rightLast, (long*)value);
				int num5 = *(int*)((byte*)_Right + 4);
				int num6;
				if (num5 != 0)
				{
					num6 = (*(int*)((byte*)_Right + 8) - num5) >> 3;
				}
				else
				{
					num6 = 0;
				}
				*(int*)((byte*)h + 8) = num6 * 8 + *(int*)((byte*)h + 4);
				return h;
			}
			int num8;
			if (value != 0)
			{
				num8 = (*(int*)((byte*)h + 12) - value) >> 3;
			}
			else
			{
				num8 = 0;
			}
			// Example: h holds 2 values with room for 6 and the source holds 5, so 2 are
			// overwritten and 3 are appended after the old last.
			if ((uint)rightCount <= (uint)num8)
			{
				long* num9 = (long*)(Module1.Int64VectorSize(h) * 8u + (uint)rightFirst);
				Module1.CopyInt64((long*)rightFirst, num9, (long*)value);
				*(int*)((byte*)h + 8) = (int)Module1.UninitializedCopyInt64(h, num9, (long*)*(int*)((byte*)_Right + 8), (long*)*(int*)((byte*)h + 8));
				return h;
			}
			if (value != 0)
			{
				Module1.@delete((void*)value);
			}
			if (Module1.BuyInt64Vector(h, Module1.Int64VectorSize(_Right)))
			{
				*(int*)((byte*)h + 8) = (int)Module1.UninitializedCopyInt64(h, (long*)*(int*)((byte*)_Right + 4), (long*)*(int*)((byte*)_Right + 8), (long*)*(int*)((byte*)h + 4));
			}
		}
		return h;
	}

	internal unsafe static void ClearPropertyDefinitionVector(std.mk* h)
	{
		Module1.TidyPropertyDefinitionVector(h);
	}

	/// <summary>
	/// Builds a checked iterator in o: word 0 holds the owning container and word 4 the position. A
	/// first pointer above last is reported through _invalid_parameter_noinfo before o is filled.
	/// </summary>
	internal unsafe static std.mn* PropertyDefinitionVectorBegin(std.mk* h, std.mn* o)
	{
		PropertyDefinition* num = (PropertyDefinition*)*(int*)((byte*)h + 4);
		*(int*)o = 0;
		if (!((uint)num <= (uint)*(int*)((byte*)h + 8)))
		{
			Module1._invalid_parameter_noinfo();
		}
		*(int*)o = (int)h;
		*(int*)((byte*)o + 4) = (int)num;
		return o;
	}

	/// <summary>
	/// Like PropertyDefinitionVectorBegin, but positions the iterator at last, the one-past-end
	/// element.
	/// </summary>
	internal unsafe static std.mn* PropertyDefinitionVectorEnd(std.mk* h, std.mn* o)
	{
		PropertyDefinition* value = (PropertyDefinition*)*(int*)((byte*)h + 8);
		*(int*)o = 0;
		if ((uint)*(int*)((byte*)h + 4) > (uint)value)
		{
			Module1._invalid_parameter_noinfo();
		}
		*(int*)o = (int)h;
		*(int*)((byte*)o + 4) = (int)value;
		return o;
	}

	/// <summary>
	/// Both iterators must be bound to the same non-null container; otherwise
	/// _invalid_parameter_noinfo is called before the positions in word 4 are compared.
	/// </summary>
	internal unsafe static bool IteratorsDiffer(std.mo* h, std.mo* _Right)
	{
		uint num = (uint)*(int*)h;
		if (num == 0u || (int)num != *(int*)_Right)
		{
			Module1._invalid_parameter_noinfo();
		}
		return !(*(int*)((byte*)h + 4) == *(int*)((byte*)_Right + 4));
	}

	/// <summary>
	/// A null first pointer means no buffer, so the count is 0 without reading last.
	/// </summary>
	internal unsafe static uint SearchConditionVectorSize(std.ml* h)
	{
		uint value = (uint)*(int*)((byte*)h + 4);
		int num;
		if (value != 0u)
		{
			num = (*(int*)((byte*)h + 8) - (int)value) / 136;
		}
		else
		{
			num = 0;
		}
		return (uint)num;
	}

	/// <summary>
	/// The three pointers are cleared first, so h is left empty when capacity is 0. On success,
	/// first and last both point at the new block and the end pointer is capacity * 136 bytes past
	/// it.
	/// </summary>
	internal unsafe static bool BuySearchConditionVector(std.ml* h, uint _Capacity)
	{
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
		if (_Capacity == 0u)
		{
			return false;
		}
		// Counts above this limit call ciw before the allocation is attempted.
		if (31580641u < _Capacity)
		{
			Module1.ciw();
		}
		SearchCondition* searchConditionPtr = Module1.cix((std.mp*)h, _Capacity);
		*(int*)((byte*)h + 4) = (int)searchConditionPtr;
		*(int*)((byte*)h + 8) = (int)searchConditionPtr;
		*(int*)((byte*)h + 12) = (int)_Capacity * 136 + (int)searchConditionPtr;
		return true;
	}

	/// <summary>
	/// Walks the half-open range [_First, _Last) in 136-byte steps, calling csq on each element; an
	/// empty range makes no calls.
	/// </summary>
	internal unsafe static void DestroySearchConditionRange(std.ml* h, SearchCondition* _First, SearchCondition* _Last)
	{
		SearchCondition* searchConditionPtr = _First;
		if (_First != _Last)
		{
			do
			{
				Module1.csq(searchConditionPtr);
				searchConditionPtr = (SearchCondition*)((byte*)searchConditionPtr + 136);
			}
			while (searchConditionPtr != _Last);
		}
	}

	/// <summary>
	/// Calls csq on every live element, frees the buffer, and zeroes all three pointers so the
	/// vector reads as empty afterwards; a vector that is already empty is only zeroed.
	/// </summary>
	internal unsafe static void TidySearchConditionVector(std.ml* h)
	{
		SearchCondition* searchConditionPtr1;
		uint value = (uint)*(int*)((byte*)h + 4);
		if (value != 0u)
		{
			searchConditionPtr1 = (SearchCondition*)*(int*)((byte*)h + 8);
			SearchCondition* searchConditionPtr = (SearchCondition*)value;
			if (searchConditionPtr != searchConditionPtr1)
			{
				do
				{
					Module1.csq(searchConditionPtr);
					searchConditionPtr = (SearchCondition*)((byte*)searchConditionPtr + 136);
				}
				while (searchConditionPtr != searchConditionPtr1);
			}
			Module1.@delete((void*)*(int*)((byte*)h + 4));
		}
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
	}

	internal unsafe static void DeallocateSearchConditions(std.mp* h, SearchCondition* _Ptr, uint __unnamed001)
	{
		Module1.@delete((void*)_Ptr);
	}

	internal unsafe static uint Int64VectorSize(std.mm* h)
	{
		uint value = (uint)*(int*)((byte*)h + 4);
		int num;
		if (value != 0u)
		{
			num = (*(int*)((byte*)h + 8) - (int)value) >> 3;
		}
		else
		{
			num = 0;
		}
		return (uint)num;
	}

	/// <summary>
	/// Same pattern as BuySearchConditionVector with 8-byte elements: on success the end pointer is
	/// capacity * 8 bytes past first, and a zero capacity leaves h empty and returns false.
	/// </summary>
	internal unsafe static bool BuyInt64Vector(std.mm* h, uint _Capacity)
	{
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
		if (_Capacity == 0u)
		{
			return false;
		}
		// Counts above this limit call ciz before the allocation is attempted.
		if (536870911u < _Capacity)
		{
			Module1.ciz();
		}
		long* num = Module1.cja((std.mq*)h, _Capacity);
		*(int*)((byte*)h + 4) = (int)num;
		*(int*)((byte*)h + 8) = (int)num;
		*(int*)((byte*)h + 12) = (int)_Capacity * 8 + (int)num;
		return true;
	}

	/// <summary>
	/// Writes the single value *_Val into _Count consecutive slots and returns the slot after the
	/// last one written; for a count of 3 that is _Ptr + 24.
	/// </summary>
	internal unsafe static long* FillInt64(std.mm* h, long* _Ptr, uint _Count, long* _Val)
	{
		long* num = _Ptr;
		for (uint num1 = _Count; num1 > 0u; num1--)
		{
			*num = *_Val;
			num = (long*)((byte*)num + 8);
		}
		return (long*)((byte*)_Ptr + (int)(_Count * 8u));
	}

	internal unsafe static void DeallocateInt64(std.mq* h, long* _Ptr, uint __unnamed001)
	{
		Module1.@delete((void*)_Ptr);
	}

	/// <summary>
	/// Mirrors TidySearchConditionVector with 152-byte elements, calling cst on each one instead of
	/// csq.
	/// </summary>
	internal unsafe static void TidyPropertyDefinitionVector(std.mk* h)
	{
		PropertyDefinition* propertyDefinitionPtr1;
		uint value = (uint)*(int*)((byte*)h + 4);
		if (value != 0u)
		{
			propertyDefinitionPtr1 = (PropertyDefinition*)*(int*)((byte*)h + 8);
			PropertyDefinition* propertyDefinitionPtr = (PropertyDefinition*)value;
			if (propertyDefinitionPtr != propertyDefinitionPtr1)
			{
				do
				{
					Module1.cst(propertyDefinitionPtr);
					propertyDefinitionPtr = (PropertyDefinition*)((byte*)propertyDefinitionPtr + 152);
				}
				while (propertyDefinitionPtr != propertyDefinitionPtr1);
			}
			Module1.@delete((void*)*(int*)((byte*)h + 4));
		}
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
	}

	/// <summary>
	/// Copies forward, one element at a time, through css(dest, source), keeping dest and source a
	/// fixed byte distance apart. Returns the end of the written range, _Dest + count * 136.
	/// </summary>
	internal unsafe static SearchCondition* CopySearchConditions(SearchCondition* _First, SearchCondition* _Last, SearchCondition* _Dest)
	{
		SearchCondition* intPtr;
		SearchCondition* intPtr1 = (SearchCondition*)((byte*)_Dest + ((byte*)_Last - (byte*)_First) / 136 * 136);
		intPtr = _First;
		if (_First != _Last)
		{
			int intPtr2 = (int)((byte*)_Dest - (byte*)_First);
			do
			{
				Module1.css((SearchCondition*)((byte*)intPtr + intPtr2), intPtr);
				intPtr = (SearchCondition*)((byte*)intPtr + 136);
			}
			while (intPtr != _Last);
		}
		return intPtr1;
	}

	/// <summary>
	/// Copies whole 8-byte values with memmove_s, which tolerates overlapping ranges; an empty or
	/// reversed range copies nothing and returns _Dest.
	/// </summary>
	internal unsafe static long* CopyInt64(long* _First, long* _Last, long* _Dest)
	{
		int num = (int)(((byte*)_Last - (byte*)_First) >> 3);
		int num1 = num * 8;
		long* num2 = (long*)((byte*)_Dest + num1);
		if (num > 0)
		{
			Module1.memmove_s(_Dest, (uint)num1, _First, (uint)num1);
		}
		return num2;
	}

	/// <summary>
	/// Same byte copy as CopyInt64, used to fill raw space past a vector's last pointer; the
	/// returned end becomes the vector's new last.
	/// </summary>
	internal unsafe static long* UninitializedCopyInt64(std.mm* h, long* _First, long* _Last, long* _Ptr)
	{
		int num;
		uint num1 = (uint)(int)(((byte*)_Last - (byte*)_First) >> 3);
		num = (int)num1 * 8;
		long* num2 = (long*)((byte*)_Ptr + num);
		if (num1 > 0u)
		{
			Module1.memmove_s(_Ptr, (uint)num, _First, (uint)num);
		}
		return num2;
	}

	/// <summary>
	/// Walks from _Last down to _First so that an overlapping copy to a higher address reads each
	/// element before it is overwritten. _Dest is the end of the target range, and the returned
	/// value is its start.
	/// </summary>
	internal unsafe static SearchCondition* CopySearchConditionsBackward(SearchCondition* _First, SearchCondition* _Last, SearchCondition* _Dest)
	{
		SearchCondition* num1;
		SearchCondition* num = (SearchCondition*)((byte*)_Dest - ((byte*)_Last - (byte*)_First) / 136 * 136);
		num1 = _Last;
		if (_First != _Last)
		{
			int num2 = (int)((byte*)_Dest - (byte*)_Last);
			do
			{
				num1 = (SearchCondition*)((byte*)num1 - 136);
				Module1.css((SearchCondition*)((byte*)num1 + num2), num1);
			}
			while (num1 != _First);
		}
		return num;
	}

	internal unsafe static long* UninitializedMoveInt64(std.mm* h, long* _First, long* _Last, long* _Ptr)
	{
		int num;
		uint num1 = (uint)(int)(((byte*)_Last - (byte*)_First) >> 3);
		num = (int)num1 * 8;
		long* num2 = (long*)((byte*)_Ptr + num);
		if (num1 > 0u)
		{
			Module1.memmove_s(_Ptr, (uint)num, _First, (uint)num);
		}
		return num2;
	}

	/// <summary>
	/// _Dest marks the end of the target; the values land in [_Dest - n * 8, _Dest), and that start
	/// address is returned.
	/// </summary>
	internal unsafe static long* CopyInt64Backward(long* _First, long* _Last, long* _Dest)
	{
		int num = (int)(((byte*)_Last - (byte*)_First) >> 3);
		int num1 = num * 8;
		long* num2 = (long*)((byte*)_Dest - num1);
		if (num > 0)
		{
			Module1.memmove_s(num2, (uint)num1, _First, (uint)num1);
		}
		return num2;
	}

	/// <summary>
	/// Backward copy of 4-byte elements using cru for each assignment; the highest element is
	/// copied first, as in CopySearchConditionsBackward.
	/// </summary>
	internal unsafe static ATL.bp* CopyBstrBackward(ATL.bp* _First, ATL.bp* _Last, ATL.bp* _Dest)
	{
		ATL.bp* bPtr;
		ATL.bp* bPtr1 = (ATL.bp*)((byte*)_Dest - (((byte*)_Last - (byte*)_First) >> 2 << 2));
		bPtr = _Last;
		if (_First != _Last)
		{
			int num = (int)((byte*)_Dest - (byte*)_Last);
			do
			{
				bPtr = (ATL.bp*)((byte*)bPtr - 4);
				Module1.cru((ATL.bp*)((byte*)bPtr + num), bPtr);
			}
			while (bPtr != _First);
		}
		return bPtr1;
	}

	/// <summary>
	/// Copy-constructs into _Ptr through csr, skipping a null _Ptr. If csr throws, the finally
	/// block calls the two-argument delete on the same address before the exception continues.
	/// </summary>
	internal unsafe static void ConstructSearchCondition(std.mp* h, SearchCondition* _Ptr, SearchCondition* _Val)
	{
		SearchCondition* searchConditionPtr;
		void* voidPtr = _Ptr;
		searchConditionPtr = _Ptr;
		bool constructed = false;
		try
		{
			if (_Ptr != null)
			{
				Module1.csr(_Ptr, _Val);
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				Module1.@delete(searchConditionPtr, voidPtr);
			}
		}
	}

	internal unsafe static void DestroyServerFile(VaultFileSystem.CServerFile* h)
	{
		Module1.cpb((Connectivity.Web.Services.Unmanaged.Proxy.File*)h);
	}

	internal unsafe static void DestroyServerFolder(VaultFileSystem.CServerFolder* h)
	{
		Module1.coy((Connectivity.Web.Services.Unmanaged.Proxy.Folder*)h);
	}

	/// <summary>
	/// Word 0 of the implementation block holds a handle to the form and word 4 a handle to the
	/// event sink. Each call adds one more AcceptClosing subscription, so a second call would
	/// deliver the event to the sink twice.
	/// </summary>
	internal unsafe static void InitAdvancedSearchDlg(CAdvancedSearchDlg.Imp* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)((byte*)h + 4));
		e.CAdvancedSearchEventSink cAdvancedSearchEventSink = (e.CAdvancedSearchEventSink)gchandle.Target;
		GCHandle gchandle1 = (GCHandle)new IntPtr(*(int*)h);
		((AdvancedSearchForm)gchandle1.Target).AcceptClosing += new CancelEventHandler(cAdvancedSearchEventSink.OnAcceptClosing);
	}

	/// <summary>
	/// Allocates a 12-byte implementation block and builds it through cjt. If cjt throws, the raw
	/// block is deleted. A failed allocation stores null in h instead of a block.
	/// </summary>
	internal unsafe static CAdvancedSearchDlg* CreateAdvancedSearchDlg(CAdvancedSearchDlg* h, CSelectVaultFileDialog* pParent)
	{
		CAdvancedSearchDlg.Imp* ptr = (CAdvancedSearchDlg.Imp*)Module1.@new(12u);
		bool flag = false;
		CAdvancedSearchDlg.Imp* impPtr;
		try
		{
			if (ptr != null)
			{
				impPtr = Module1.cjt(ptr, pParent);
			}
			else
			{
				impPtr = null;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				Module1.@delete((void*)ptr);
			}
		}
		*(int*)h = (int)impPtr;
		return h;
	}

	/// <summary>
	/// Runs cju on the block, then frees it, and zeroes h's slot so that
	/// IsAdvancedSearchDlgInitialized and a second destroy see null.
	/// </summary>
	internal unsafe static void DestroyAdvancedSearchDlg(CAdvancedSearchDlg* h)
	{
		CAdvancedSearchDlg.Imp* value = (CAdvancedSearchDlg.Imp*)*(int*)h;
		if (value != null)
		{
			Module1.cju(value);
			Module1.@delete((void*)value);
		}
		*(int*)h = 0;
	}

	internal unsafe static bool IsAdvancedSearchDlgInitialized(CAdvancedSearchDlg* h)
	{
		return Module1.cjv((CAdvancedSearchDlg.Imp*)*(int*)h);
	}

	internal static void CloseAllAdvancedSearchForms()
	{
		AdvancedSearchForm.CloseAllInstances();
	}

	internal unsafe static void ClearServerFolderVector(std.ms* h)
	{
		Module1.TidyServerFolderVector(h);
	}

	/// <summary>
	/// Elements are 192 bytes, so position 2 is at first + 384. A null buffer or a position at or
	/// past the count calls _invalid_parameter_noinfo.
	/// </summary>
	internal unsafe static VaultFileSystem.CServerFolder* GetServerFolderAt(std.ms* h, uint _Pos)
	{
		uint num = (uint)*(int*)((byte*)h + 4);
		if (num == 0u || _Pos >= (uint)((*(int*)((byte*)h + 8) - (int)num) / 192))
		{
			Module1._invalid_parameter_noinfo();
		}
		return (VaultFileSystem.CServerFolder*)((int)(_Pos * 192u) + *(int*)((byte*)h + 4));
	}

	[DebuggerStepThrough]
	internal unsafe static void FreeCookie(mt* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Free();
		*(int*)h = 0;
	}

	/// <summary>
	/// Replaces what an existing handle points at without allocating a new handle, so the int slot
	/// in h stays valid.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static mt* SetCookieTarget(mt* h, AdvancedSearchForm pObject)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Target = (object)pObject;
		return h;
	}

	internal unsafe static AdvancedSearchForm GetAdvancedSearchForm(mt* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		return (AdvancedSearchForm)gchandle.Target;
	}

	[DebuggerStepThrough]
	internal unsafe static void FreeCookie(mu* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Free();
		*(int*)h = 0;
	}

	[DebuggerStepThrough]
	internal unsafe static mu* SetCookieTarget(mu* h, e.CAdvancedSearchEventSink pObject)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Target = (object)pObject;
		return h;
	}

	/// <summary>
	/// Calls coy on each 192-byte folder, frees the buffer, and zeroes all three pointers.
	/// </summary>
	internal unsafe static void TidyServerFolderVector(std.ms* h)
	{
		VaultFileSystem.CServerFolder* intPtr1;
		uint value = (uint)*(int*)((byte*)h + 4);
		if (value != 0u)
		{
			intPtr1 = (VaultFileSystem.CServerFolder*)*(int*)((byte*)h + 8);
			VaultFileSystem.CServerFolder* intPtr = (VaultFileSystem.CServerFolder*)value;
			if (intPtr != intPtr1)
			{
				do
				{
					Module1.coy((Connectivity.Web.Services.Unmanaged.Proxy.Folder*)intPtr);
					intPtr = (VaultFileSystem.CServerFolder*)((byte*)intPtr + 192);
				}
				while (intPtr != intPtr1);
			}
			Module1.@delete((void*)*(int*)((byte*)h + 4));
		}
		*(int*)((byte*)h + 4) = 0;
		*(int*)((byte*)h + 8) = 0;
		*(int*)((byte*)h + 12) = 0;
	}

	/// <summary>
	/// Builds a 4-byte implementation block through ckj and deletes the raw block if ckj throws;
	/// h's first slot receives the result.
	/// </summary>
	internal unsafe static COptionDialog* CreateOptionDialog(COptionDialog* h)
	{
		COptionDialog.Implement* ptr = (COptionDialog.Implement*)Module1.@new(4u);
		bool flag = false;
		COptionDialog.Implement* implementPtr;
		try
		{
			if (ptr != null)
			{
				implementPtr = Module1.ckj(ptr);
			}
			else
			{
				implementPtr = null;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				Module1.@delete((void*)ptr);
			}
		}
		*(int*)h = (int)implementPtr;
		return h;
	}

	/// <summary>
	/// The block's only word is a GCHandle, which is freed before the block is deleted; h is zeroed
	/// so a repeated destroy does nothing.
	/// </summary>
	internal unsafe static void DestroyOptionDialog(COptionDialog* h)
	{
		COptionDialog.Implement* value = (COptionDialog.Implement*)*(int*)h;
		if (value != null)
		{
			GCHandle gchandle = (GCHandle)new IntPtr(*(int*)value);
			gchandle.Free();
			*(int*)value = 0;
			Module1.@delete((void*)value);
		}
		*(int*)h = 0;
	}

	[DebuggerStepThrough]
	internal unsafe static void FreeCookie(mv* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)h);
		gchandle.Free();
		*(int*)h = 0;
	}

	internal unsafe static void DoDataExchange(CWnd* h, CDataExchange* pDX)
	{
	}

	/// <summary>
	/// The int at byte offset 32 of the window object is passed to the Win32 EnableWindow as the
	/// window handle; 0 disables it.
	/// </summary>
	internal unsafe static void DisableWindow(CWnd* h)
	{
		Module1.EnableWindow(*(int*)((byte*)h + 32), 0);
	}

	internal unsafe static void EnableWindowControl(CWnd* h)
	{
		Module1.EnableWindow(*(int*)((byte*)h + 32), 1);
	}

	/// <summary>
	/// The handle at byte offset 240 points to the events helper that owns the hosted control. A
	/// missing control raises through AfxThrowInvalidArgException instead of returning null.
	/// </summary>
	internal unsafe static global::System.Windows.Forms.Control GetWindowsFormsControl(CWinFormsControlSite* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)((byte*)h + 240));
		global::System.Windows.Forms.Control pControl = ((CWinFormsEventsHelper)gchandle.Target).m_pControl;
		GCHandle gchandle1 = (GCHandle)new IntPtr(*(int*)((byte*)h + 240));
		if (gchandle1.Target == null || pControl == null)
		{
			Module1.AfxThrowInvalidArgException();
		}
		return pControl;
	}

	/// <summary>
	/// Only the handle in word 4 is released and zeroed; the rest of the structure is left as it
	/// is.
	/// </summary>
	internal unsafe static void DestroyControlCreationInfo(CControlCreationInfoEx* h)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)((byte*)h + 4));
		gchandle.Free();
		*(int*)((byte*)h + 4) = 0;
	}

	/// <summary>
	/// The master id is read from byte offset 152; a negative id such as -1 returns null without a
	/// lookup.
	/// </summary>
	internal unsafe static Connectivity.Services.Document.File GetMarshalObjectFromUnmanagedFile(VaultFileSystem.CServerFile* unmanagedFile)
	{
		Connectivity.Services.Document.File fileByMasterId = null;
		long num = *(long*)((byte*)unmanagedFile + 152);
		if (num >= 0L)
		{
			fileByMasterId = Files.GetFileByMasterId(num);
		}
		return fileByMasterId;
	}

	/// <summary>
	/// The folder id is the first 8 bytes of the native folder; negative ids yield null.
	/// </summary>
	internal unsafe static Connectivity.Services.Document.Folder GetMarshalObjectFromUnmanagedFolder(VaultFileSystem.CServerFolder* unmanagedFolder)
	{
		Connectivity.Services.Document.Folder folder = null;
		long num = *(long*)unmanagedFolder;
		if (num >= 0L)
		{
			folder = Folders.GetFolder(num);
		}
		return folder;
	}

	internal unsafe static void DestroyShortcut(Microsoft.VisualC.MFC.mx* h)
	{
		Module1.ctn((CWnd*)h);
	}

	/// <summary>
	/// Creates the native window through cms, wires the selection callback, then sets the hosted
	/// control to navigate DocFolder items and hides its add-group button. The control site is at
	/// offset 80 and must be present, because the casts that follow dereference the control.
	/// Returns cms's result unchanged.
	/// </summary>
	internal unsafe static int CreateShortcutImp(CShortcut.Imp* h, uint dwStyle, int nPlaceHolderID, CWnd* pParentWnd)
	{
		int num = Module1.cms((Microsoft.VisualC.MFC.mx*)h, dwStyle, nPlaceHolderID, pParentWnd);
		Module1.RegisterShortcutEvents(h);
		Type type = typeof(DocFolder);
		CWinFormsControlSite* valuePtr = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control = null;
		if (valuePtr != null)
		{
			control = Module1.GetWindowsFormsControl(valuePtr);
		}
		((ExplorerShortcutControl)control).NavigationType = type;
		CWinFormsControlSite* valuePtr1 = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control1 = null;
		if (valuePtr1 != null)
		{
			control1 = Module1.GetWindowsFormsControl(valuePtr1);
		}
		((ExplorerShortcutControl)control1).ShowAddGroupButton = false;
		return num;
	}

	/// <summary>
	/// Control.Invoke runs the sink's handler synchronously on the control's UI thread, so this can
	/// be called from another thread. Nothing happens when no control is hosted.
	/// </summary>
	internal unsafe static void OnShortcutExternalChanged(CShortcut.Imp* h)
	{
		CWinFormsControlSite* valuePtr;
		CWinFormsControlSite* valuePtr1 = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control = null;
		if (valuePtr1 != null)
		{
			control = Module1.GetWindowsFormsControl(valuePtr1);
		}
		if (control != null)
		{
			GCHandle gchandle = (GCHandle)new IntPtr(*(int*)((byte*)h + 84));
			d.CShortcutEventSink target = (d.CShortcutEventSink)gchandle.Target;
			valuePtr = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
			global::System.Windows.Forms.Control control1 = null;
			if (valuePtr != null)
			{
				control1 = Module1.GetWindowsFormsControl(valuePtr);
			}
			control1.Invoke(new MethodInvoker(target.OnShortcutExternalChanged), null);
		}
	}

	/// <summary>
	/// The event sink's handle is at offset 84; its OnSelectShortcut becomes the control's
	/// SelectShortcut delegate and replaces any delegate set before.
	/// </summary>
	internal unsafe static void RegisterShortcutEvents(CShortcut.Imp* h)
	{
		CWinFormsControlSite* valuePtr;
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)((byte*)h + 84));
		d.CShortcutEventSink target = (d.CShortcutEventSink)gchandle.Target;
		valuePtr = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control = null;
		if (valuePtr != null)
		{
			control = Module1.GetWindowsFormsControl(valuePtr);
		}
		((ExplorerShortcutControl)control).SelectShortcut = new ExplorerShortcutControl.SelectShortcutDelegate(target.OnSelectShortcut);
	}

	/// <summary>
	/// Returns the visibility from before the change, so a caller can restore the previous state by
	/// passing it back.
	/// </summary>
	internal unsafe static bool VisibleShortcutControl(CShortcut.Imp* h, bool bVisible)
	{
		CWinFormsControlSite* valuePtr;
		CWinFormsControlSite* valuePtr1 = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control = null;
		if (valuePtr1 != null)
		{
			control = Module1.GetWindowsFormsControl(valuePtr1);
		}
		bool visible = control.Visible;
		valuePtr = (CWinFormsControlSite*)*(int*)((byte*)h + 80);
		global::System.Windows.Forms.Control control1 = null;
		if (valuePtr != null)
		{
			control1 = Module1.GetWindowsFormsControl(valuePtr);
		}
		control1.Visible = bVisible;
		return visible;
	}

	/// <summary>
	/// Word 4 of the shortcut holds its implementation block, to which creation is delegated.
	/// </summary>
	internal unsafe static int CreateShortcut(CShortcut* h, uint dwStyle, int nPlaceHolderID, CWnd* pParentWnd)
	{
		return Module1.CreateShortcutImp((CShortcut.Imp*)*(int*)((byte*)h + 4), dwStyle, nPlaceHolderID, pParentWnd);
	}
}
