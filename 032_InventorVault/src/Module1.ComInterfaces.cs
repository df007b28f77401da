internal unsafe partial class Module1
{
	/// <summary>
	/// Event handler that ignores all its arguments and reports success by returning 0; boh and boi
	/// below do the same for their events.
	/// </summary>
	internal unsafe static int bog(IUtilUserInterfaceEventsHandler* h, ObjectsEnumerator* CommandBars, NameValueMap* Context)
	{
		return 0;
	}

	internal unsafe static int boh(IUtilUserInterfaceEventsHandler* h, ObjectsEnumerator* Environments, NameValueMap* Context)
	{
		return 0;
	}

	internal unsafe static int boi(IUtilUserInterfaceEventsHandler* h, Environment* Environment, EnvironmentStateEnum EnvironmentState, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode)
	{
		return 0;
	}

	/// <summary>
	/// Hands cpf the sub-object that starts at byte offset 4 of h, not h itself.
	/// </summary>
	internal unsafe static void bos(AdminSettings* h)
	{
		cpf((ATL.bp*)((byte*)h + 4));
	}

	/// <summary>
	/// Ignores h; the result comes entirely from bpn.
	/// </summary>
	internal unsafe static AFX_MSGMAP* bpm(CVaultAddInApp* h)
	{
		return bpn();
	}

	/// <summary>
	/// Resets the pair of parallel pointer arrays that bpt grows. Each block at offset 0 or 4 is
	/// freed only if set, then zeroed, and the count at offset 8 is cleared. A second call
	/// therefore frees nothing.
	/// </summary>
	internal unsafe static void bps(ATL.dj* h)
	{
		uint num = (uint)(*(int*)h);
		if (num != 0)
		{
			free(num);
			*(int*)h = 0;
		}
		uint num2 = (uint)(*(int*)((byte*)h + 4));
		if (num2 != 0)
		{
			free(num2);
			*(int*)((byte*)h + 4) = 0;
		}
		*(int*)((byte*)h + 8) = 0;
	}

	/// <summary>
	/// Appends one key/value pair. Both arrays, at offsets 0 and 4, are regrown with _recalloc to
	/// count+1 four-byte slots. bwa then stores the pair at index count, and only after that is the
	/// count at offset 8 raised. For example, with a count of 2 both arrays grow to 3 slots, the
	/// pair goes to index 2, and the count becomes 3. Returns 1 on success and 0 if either
	/// allocation fails.
	/// </summary>
	internal unsafe static int bpt(ATL.dj* h, char** key, char** val)
	{
		char** ptr = (char**)_recalloc(*(int*)h, (uint)(*(int*)((byte*)h + 8) + 1), 4u);
		if (ptr == null)
		{
			return 0;
		}
		*(int*)h = (int)ptr;
		char** ptr2 = (char**)_recalloc(*(int*)((byte*)h + 4), (uint)(*(int*)((byte*)h + 8) + 1), 4u);
		if (ptr2 == null)
		{
			return 0;
		}
		*(int*)((byte*)h + 4) = (int)ptr2;
		// The new pair goes at the old count, which is the first free slot of the just-grown
		// arrays.
		bwa(h, *(int*)((byte*)h + 8), key, val);
		*(int*)((byte*)h + 8) = *(int*)((byte*)h + 8) + 1;
		return 1;
	}

	/// <summary>
	/// Passes the value held at offset 0 to cpr, then zeroes it so a later call passes 0.
	/// </summary>
	internal unsafe static void bpu(ATL.dl* h)
	{
		cpr(*(int*)h);
		*(int*)h = 0;
	}

	/// <summary>
	/// The first word points either at the inline buffer starting at offset 4 or at a heap block.
	/// Only the heap case is released, through bwb.
	/// </summary>
	internal unsafe static void bpv(ATL.dm* h)
	{
		if (*(int*)h != (int)((byte*)h + 4))
		{
			bwb(h);
		}
	}

	/// <summary>
	/// Returns a buffer for nElements two-byte chars. The byte count is computed in 64 bits so an
	/// overflow is detected. Up to 1024 bytes the inline buffer after the pointer is used; anything
	/// larger gets a malloc block through bxh. For example, 512 elements is 1024 bytes and stays
	/// inline, while 513 is 1026 bytes and goes to the heap.
	/// </summary>
	internal unsafe static char* bpw(ATL.dm* h, uint nElements)
	{
		uint nBytes = 0u;
		ulong num = nElements * 2ul;
		if (num <= uint.MaxValue)
		{
			nBytes = (uint)num;
		}
		else
		{
			// On overflow beb receives a failure HRESULT; if it returns, nBytes stays 0 and the
			// inline buffer is chosen.
			beb(-2147024809);
		}
		if (nBytes > 1024)
		{
			bxh(h, nBytes);
		}
		else
		{
			*(int*)h = (int)((byte*)h + 4);
		}
		return (char*)(*(int*)h);
	}

	internal unsafe static void bpx(ATL.dn* h)
	{
		if (*(int*)h != (int)((byte*)h + 4))
		{
			bwc(h);
		}
	}

	/// <summary>
	/// Same scheme as bpw, but with a 256-byte inline limit. For example, 128 chars is 256 bytes
	/// and stays inline; 129 chars is 258 bytes and goes to the heap through bxi.
	/// </summary>
	internal unsafe static char* bpy(ATL.dn* h, uint nElements)
	{
		uint nBytes = 0u;
		ulong num = nElements * 2ul;
		if (num <= uint.MaxValue)
		{
			nBytes = (uint)num;
		}
		else
		{
			beb(-2147024809);
		}
		if (nBytes > 256)
		{
			bxi(h, nBytes);
		}
		else
		{
			*(int*)h = (int)((byte*)h + 4);
		}
		return (char*)(*(int*)h);
	}

	internal unsafe static void bpz(ATL.dp* h)
	{
		if (*(int*)h != (int)((byte*)h + 4))
		{
			bwd(h);
		}
	}

	/// <summary>
	/// Byte version of the same scheme: nBytes equals nElements. Up to 256 bytes the inline buffer
	/// is used; larger requests are allocated by bxj.
	/// </summary>
	internal unsafe static byte* bqa(ATL.dp* h, uint nElements)
	{
		uint nBytes = 0u;
		ulong num = nElements;
		if (num <= uint.MaxValue)
		{
			nBytes = (uint)num;
		}
		else
		{
			beb(-2147024809);
		}
		if (nBytes > 256)
		{
			bxj(h, nBytes);
		}
		else
		{
			*(int*)h = (int)((byte*)h + 4);
		}
		return (byte*)(*(int*)h);
	}

	/// <summary>
	/// The critical section sits at offset 4 of h, and its initialized flag 24 bytes further on.
	/// The flag is cleared before DeleteCriticalSection, so a repeated call deletes nothing.
	/// </summary>
	internal unsafe static void bqb(ATL.dr* h)
	{
		ATL.CComAutoDeleteCriticalSection* ptr = (ATL.CComAutoDeleteCriticalSection*)((byte*)h + 4);
		ATL.CComAutoDeleteCriticalSection* initialized = (ATL.CComAutoDeleteCriticalSection*)((byte*)ptr + 24);
		if (*(byte*)initialized != 0)
		{
			*(sbyte*)initialized = 0;
			DeleteCriticalSection((_RTL_CRITICAL_SECTION*)ptr);
		}
	}

	internal unsafe static void bqd(ATL.ds* h, HWND__* hWnd)
	{
	}

	/// <summary>
	/// Returns the pointer stored in the first word of h unchanged; bqf through bqk below do the
	/// same for their holder types.
	/// </summary>
	internal unsafe static IOleInPlaceActiveObject* bqe(ATL.dt* h)
	{
		return (IOleInPlaceActiveObject*)(*(int*)h);
	}

	internal unsafe static IOleInPlaceFrame* bqf(ATL.du* h)
	{
		return (IOleInPlaceFrame*)(*(int*)h);
	}

	internal unsafe static ATL.dv* bqg(ATL.du* h)
	{
		return (ATL.dv*)(*(int*)h);
	}

	internal unsafe static IOleInPlaceUIWindow* bqh(ATL.dx* h)
	{
		return (IOleInPlaceUIWindow*)(*(int*)h);
	}

	internal unsafe static ATL.dy* bqi(ATL.dx* h)
	{
		return (ATL.dy*)(*(int*)h);
	}

	internal unsafe static ATL.eb* bqk(ATL.ea* h)
	{
		return (ATL.eb*)(*(int*)h);
	}

	internal unsafe static char* bqm()
	{
		return null;
	}

	/// <summary>
	/// Reports a type-info count of 1. A null out pointer gets a negative, failing HRESULT instead
	/// of a write. The same body is repeated in bqr, bqy, brc, brj, brn, bru, bsa, bse and bsk.
	/// </summary>
	internal unsafe static int bqn(ATL.cs* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static int bqr(ATL.ee* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static char* bqx()
	{
		return null;
	}

	internal unsafe static int bqy(ATL.cu* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static int brc(ATL.eg* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static char* bri()
	{
		return null;
	}

	internal unsafe static int brj(ATL.cw* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static int brn(ATL.ei* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static char* brt()
	{
		return null;
	}

	internal unsafe static int bru(ATL.cx* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	/// <summary>
	/// Forwards h to bgg unchanged.
	/// </summary>
	internal unsafe static void bry(std.ek* h)
	{
		bgg(h);
	}

	internal unsafe static char* brz()
	{
		return null;
	}

	internal unsafe static int bsa(ATL.jo* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static int bse(ATL.jp* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	internal unsafe static int bsk(ATL.jr* h, uint* pctinfo)
	{
		if (pctinfo == null)
		{
			return -2147467261;
		}
		*(int*)pctinfo = 1;
		return 0;
	}

	/// <summary>
	/// h lies 4 bytes into its owning object, and the owner's start is recovered by stepping back.
	/// The member at offset 76 of the owner is then passed to bwl along with the parent window and
	/// 0; rcPos is not used.
	/// </summary>
	internal unsafe static HWND__* bsp(js* h, HWND__* hWndParent, tagRECT* rcPos)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 4));
		return bwl((ATL.kf*)(ptr + 76), hWndParent, 0);
	}

	/// <summary>
	/// This interface lies 108 bytes into the object. Returns 1 when bit 128 of the flags word at
	/// offset 72 is clear and 0 when it is set. For example, flags 0x80 gives (0x80 &gt;&gt; 7) =
	/// 1, and 1 &amp; ~1 = 0.
	/// </summary>
	internal unsafe static int bsr(ATL.jt* h)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 108));
		return 1 & ~(*(int*)(ptr + 72) >> 7);
	}

	/// <summary>
	/// Sets the same bit 128 that bsr tests. bwm and bwn clear it again after a successful load or
	/// save.
	/// </summary>
	internal unsafe static int bsv(ATL.jt* h)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 108));
		*(int*)(ptr + 72) |= 128;
		return 0;
	}

	internal unsafe static int bsw(ATL.ju* h, tagCONTROLINFO* pControlInfo)
	{
		return -2147467263;
	}

	internal unsafe static int bsx(ATL.ju* h, tagMSG* pMsg)
	{
		return -2147467263;
	}

	internal unsafe static int bsy(ATL.ju* h, int dispid)
	{
		return 0;
	}

	/// <summary>
	/// Adjusts the counter at offset 68 of the object (112 bytes before h): a nonzero bFreeze adds
	/// one and zero subtracts one. Every freeze must be matched by an unfreeze to bring the count
	/// back, because the code sets no bounds.
	/// </summary>
	internal unsafe static int bsz(ATL.ju* h, int bFreeze)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 112));
		if (bFreeze != 0)
		{
			*(int*)(ptr + 68) = *(int*)(ptr + 68) + 1;
		}
		else
		{
			*(int*)(ptr + 68) = *(int*)(ptr + 68) - 1;
		}
		return 0;
	}

	/// <summary>
	/// The jv interface lies 116 bytes into the object, and the control base sits at offset 4 of
	/// it. bta, btb, btd, bto and btq all forward to that base.
	/// </summary>
	internal unsafe static int bta(ATL.jv* h, IOleClientSite* pClientSite)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		return bmq((ATL.CComControlBase*)(ptr + 4), pClientSite);
	}

	internal unsafe static int btb(ATL.jv* h, IOleClientSite** ppClientSite)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		return bmr((ATL.CComControlBase*)(ptr + 4), ppClientSite);
	}

	internal unsafe static int btc(ATL.jv* h, char* szContainerApp, char* szContainerObj)
	{
		return 0;
	}

	internal unsafe static int btd(ATL.jv* h, uint dwSaveOption)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		return bmt((ATL.CComControlBase*)(ptr + 4), dwSaveOption);
	}

	internal unsafe static int bte(ATL.jv* h, uint dwWhichMoniker, IMoniker* pmk)
	{
		return -2147467263;
	}

	internal unsafe static int btf(ATL.jv* h, uint dwAssign, uint dwWhichMoniker, IMoniker** ppmk)
	{
		return -2147467263;
	}

	internal unsafe static int btg(ATL.jv* h, IDataObject* pDataObject, int fCreation, uint dwReserved)
	{
		return -2147467263;
	}

	internal unsafe static int bth(ATL.jv* h, uint dwReserved, IDataObject** ppDataObject)
	{
		return -2147467263;
	}

	/// <summary>
	/// Runs an OLE verb. It first requires bwe to accept the active site; otherwise it returns a
	/// failing HRESULT. Positive verbs go through bwo and return a fixed positive success code.
	/// </summary>
	internal unsafe static int bti(ATL.jv* h, int iVerb, tagMSG* lpmsg, IOleClientSite* pActiveSite, int lindex, HWND__* hwndParent, tagRECT* lprcPosRect)
	{
		byte* browser = ((h == null) ? null : ((byte*)h - 116));
		if (!bwe((ATL.dz*)(browser + 20), (IUnknown*)pActiveSite))
		{
			return -2147418113;
		}
		int num;
		if (iVerb > 0)
		{
			// browser+116 rebuilds the original h, so bwo receives the same interface pointer.
			bwo((ATL.jv*)(browser + 116), lprcPosRect, hwndParent);
			num = 262528;
		}
		else
		{
			num = -2147467263;
			// iVerb+7 maps -7 to bmj, -6 to success, -5 to bwp, -4 to bwq, -3 to bwr, -2 to
			// success, -1 to bmm, and 0 to bwo. Any other verb keeps the failure code set just
			// above.
			switch (iVerb + 7)
			{
			case 0:
				num = bmj((ATL.CComControlBase*)(browser + 4), lprcPosRect, hwndParent);
				break;
			case 1:
				num = 0;
				break;
			case 2:
				num = bwp((ATL.jv*)(browser + 116), lprcPosRect, hwndParent);
				break;
			case 3:
				num = bwq((ATL.jv*)(browser + 116), lprcPosRect, hwndParent);
				break;
			case 4:
				num = bwr((ATL.jv*)(browser + 116), lprcPosRect, hwndParent);
				break;
			case 5:
				num = 0;
				break;
			case 6:
			{
				ATL.jv* ptr = (ATL.jv*)(browser + 116);
				// Steps back from h to the object start again, so ptr2 equals browser.
				byte* ptr2 = ((ptr == null) ? null : ((byte*)ptr - 116));
				int num2 = bmm((ATL.CComControlBase*)(ptr2 + 4), -1, lprcPosRect);
				if (num2 >= 0)
				{
					// Any success from bmm is folded to 0, so callers never see its positive
					// codes.
					num2 = 0;
				}
				num = num2;
				break;
			}
			case 7:
				num = bwo((ATL.jv*)(browser + 116), lprcPosRect, hwndParent);
				break;
			}
		}
		return num;
	}

	internal unsafe static int btk(ATL.jv* h)
	{
		return 0;
	}

	internal unsafe static int btl(ATL.jv* h)
	{
		return 0;
	}

	internal unsafe static int bto(ATL.jv* h, uint dwDrawAspect, tagSIZE* psizel)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		return bmx((ATL.CComControlBase*)(ptr + 4), dwDrawAspect, psizel);
	}

	internal unsafe static int btq(ATL.jv* h, IAdviseSink* pAdvSink, uint* pdwConnection)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		return bms((ATL.CComControlBase*)(ptr + 4), pAdvSink, pdwConnection);
	}

	internal unsafe static int btu(ATL.jv* h, tagLOGPALETTE* pLogpal)
	{
		return -2147467263;
	}

	/// <summary>
	/// Fails at once if bit 256 of the flags word at offset 72 is set. Otherwise it copies the
	/// window handle at offset 80 into phwnd. A zero handle is still written but returns failure.
	/// bun repeats this with the interface 128 bytes in.
	/// </summary>
	internal unsafe static int btv(ATL.jw* h, HWND__** phwnd)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 120));
		if ((*(int*)(ptr + 72) & 256) != 0)
		{
			return -2147467259;
		}
		int num = -2147467261;
		if (phwnd != null)
		{
			int num2 = *(int*)((byte*)ptr + 80);
			*(int*)phwnd = num2;
			int num3;
			if (num2 != 0)
			{
				num3 = 0;
			}
			else
			{
				num3 = -2147418113;
			}
			num = num3;
		}
		return num;
	}

	internal unsafe static int btw(ATL.jw* h, int fEnterMode)
	{
		return -2147467263;
	}

	internal unsafe static int btx(ATL.jw* h, int fActivate)
	{
		return 0;
	}

	/// <summary>
	/// Only deactivation (fActivate 0) does work, by calling bmv; buq reaches the same routine.
	/// </summary>
	internal unsafe static int bty(ATL.jw* h, int fActivate)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 120));
		if (fActivate == 0)
		{
			bmv((ATL.CComControlBase*)((byte*)ptr + 4));
		}
		return 0;
	}

	internal unsafe static int btz(ATL.jw* h, tagRECT* prcBorder, IOleInPlaceUIWindow* pUIWindow, int fFrameWindow)
	{
		return 0;
	}

	internal unsafe static int bua(ATL.jw* h, int fEnable)
	{
		return 0;
	}

	internal unsafe static int buc(ATL.jx* h, uint dwDrawAspect, int lindex, void* pvAspect, tagDVTARGETDEVICE* ptd, HDC__* hicTargetDev, tagLOGPALETTE** ppColorSet)
	{
		return -2147467263;
	}

	internal unsafe static int bud(ATL.jx* h, uint dwDrawAspect, int lindex, void* pvAspect, uint* pdwFreeze)
	{
		return -2147467263;
	}

	internal unsafe static int bue(ATL.jx* h, uint dwFreeze)
	{
		return -2147467263;
	}

	/// <summary>
	/// Hands the sink to the member at offset 24 through bwf; aspects and advise flags are ignored,
	/// and the result is always success.
	/// </summary>
	internal unsafe static int buf(ATL.jx* h, uint dwAspects, uint dwAdvf, IAdviseSink* pAdvSink)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 124));
		bwf((ATL.cj*)(ptr + 24), pAdvSink);
		return 0;
	}

	internal unsafe static int bui(ATL.jx* h, uint dwAspect, _RECTL* pRect)
	{
		return -2147467263;
	}

	/// <summary>
	/// Writes the fixed status value 3, unless the pointer is null.
	/// </summary>
	internal unsafe static int buj(ATL.jx* h, uint* pdwStatus)
	{
		if (pdwStatus == null)
		{
			return -2147467261;
		}
		*(int*)pdwStatus = 3;
		return 0;
	}

	/// <summary>
	/// Hit-tests only aspect 1: the result is 3 when ptlLoc lies inside pRectBounds and 0
	/// otherwise. Any other aspect writes 0 and returns a failing HRESULT.
	/// </summary>
	internal unsafe static int buk(ATL.jx* h, uint dwAspect, tagRECT* pRectBounds, tagPOINT ptlLoc, int lCloseHint, uint* pHitResult)
	{
		if (pHitResult == null)
		{
			return -2147467261;
		}
		if (dwAspect == 1u)
		{
			int hit;
			if (PtInRect(pRectBounds, ptlLoc) == 0)
			{
				hit = 0;
			}
			else
			{
				hit = 3;
			}
			tagHITRESULT tagHITRESULT = (tagHITRESULT)hit;
			*(int*)pHitResult = (int)tagHITRESULT;
			return 0;
		}
		*(int*)pHitResult = 0;
		return -2147467259;
	}

	internal unsafe static int bun(ATL.jy* h, HWND__** phwnd)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 128));
		if ((*(int*)(ptr + 72) & 256) != 0)
		{
			return -2147467259;
		}
		int num = -2147467261;
		if (phwnd != null)
		{
			int num2 = *(int*)((byte*)ptr + 80);
			*(int*)phwnd = num2;
			int num3;
			if (num2 != 0)
			{
				num3 = 0;
			}
			else
			{
				num3 = -2147418113;
			}
			num = num3;
		}
		return num;
	}

	internal unsafe static int buo(ATL.jy* h, int fEnterMode)
	{
		return -2147467263;
	}

	/// <summary>
	/// The jy interface lies 128 bytes in. bup, buq and bur forward to bmu, bmv and bmw on the
	/// control base at offset 4.
	/// </summary>
	internal unsafe static int bup(ATL.jy* h)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 128));
		return bmu((ATL.CComControlBase*)(ptr + 4));
	}

	internal unsafe static int buq(ATL.jy* h)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 128));
		return bmv((ATL.CComControlBase*)(ptr + 4));
	}

	internal unsafe static int bur(ATL.jy* h, tagRECT* prcPos, tagRECT* prcClip)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 128));
		return bmw((ATL.CComControlBase*)(ptr + 4), prcPos, prcClip);
	}

	internal unsafe static int bus(ATL.jy* h)
	{
		return -2147467263;
	}

	internal unsafe static int buu(ATL.jy* h, IDropTarget** ppDropTarget)
	{
		return -2147467263;
	}

	internal unsafe static int bva(ATL.jz* h, IStorage* pStg)
	{
		return 0;
	}

	internal unsafe static int bvb(ATL.jz* h)
	{
		return 0;
	}

	/// <summary>
	/// The kb interface lies 140 bytes into the object.
	/// </summary>
	internal unsafe static int bvd(ATL.kb* h, tagQACONTAINER* pQACont, tagQACONTROL* pQACtrl)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 140));
		return bmg((ATL.CComControlBase*)(ptr + 4), pQACont, pQACtrl);
	}

	/// <summary>
	/// Converts from the kb interface to the jv interface (140 back, then 116 forward) and then
	/// back to the object start. With h at base+140 this gives base+116 and then base. The size is
	/// then fetched through bmx for aspect 1.
	/// </summary>
	internal unsafe static int bve(ATL.kb* h, tagSIZE* pSize)
	{
		ATL.jv* ptr = ((h == null) ? null : ((ATL.jv*)((byte*)h - 140 + 116)));
		byte* ptr2 = ((ptr == null) ? null : ((byte*)ptr - 116));
		return bmx((ATL.CComControlBase*)(ptr2 + 4), 1u, pSize);
	}

	/// <summary>
	/// The kc interface lies 144 bytes in; only this data method is forwarded, and the others below
	/// return a failing HRESULT.
	/// </summary>
	internal unsafe static int bvg(ATL.kc* h, tagFORMATETC* pformatetcIn, tagSTGMEDIUM* pmedium)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 144));
		return bmz((ATL.CComControlBase*)(ptr + 4), pformatetcIn, pmedium);
	}

	internal unsafe static int bvh(ATL.kc* h, tagFORMATETC* pformatetc, tagSTGMEDIUM* pmedium)
	{
		return -2147467263;
	}

	internal unsafe static int bvi(ATL.kc* h, tagFORMATETC* pformatetc)
	{
		return -2147467263;
	}

	internal unsafe static int bvj(ATL.kc* h, tagFORMATETC* pformatetcIn, tagFORMATETC* pformatetcOut)
	{
		return -2147467263;
	}

	internal unsafe static int bvk(ATL.kc* h, tagFORMATETC* pformatetc, tagSTGMEDIUM* pmedium, int fRelease)
	{
		return -2147467263;
	}

	internal unsafe static int bvl(ATL.kc* h, uint dwDirection, IEnumFORMATETC** ppenumFormatEtc)
	{
		return -2147467263;
	}

	internal unsafe static char* bvr()
	{
		return null;
	}

	/// <summary>
	/// A non-null pv goes to bww and a null pv to bwv. bvu through bvy repeat this split with their
	/// own pairs of routines.
	/// </summary>
	internal unsafe static int bvt(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bww(pv, riid, ppv);
		}
		return bwv(null, riid, ppv);
	}

	internal unsafe static int bvu(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bwy(pv, riid, ppv);
		}
		return bwx(null, riid, ppv);
	}

	internal unsafe static int bvv(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bxa(pv, riid, ppv);
		}
		return bwz(null, riid, ppv);
	}

	internal unsafe static int bvw(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bxc(pv, riid, ppv);
		}
		return bxb(null, riid, ppv);
	}

	internal unsafe static int bvx(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bxe(pv, riid, ppv);
		}
		return bxd(null, riid, ppv);
	}

	internal unsafe static int bvy(void* pv, _GUID* riid, void** ppv)
	{
		if (pv != null)
		{
			return bxg(pv, riid, ppv);
		}
		return bxf(null, riid, ppv);
	}

	/// <summary>
	/// Stores key into slot nIndex of the array at offset 0 and val into the same slot of the array
	/// at offset 4. Only the first word of each is copied. For example, nIndex 2 gives a byte
	/// offset of 8 into each array.
	/// </summary>
	internal unsafe static void bwa(ATL.dj* h, int nIndex, char** key, char** val)
	{
		int num = nIndex * 4;
		ATL.dj.dk* ptr = (ATL.dj.dk*)(num + *(int*)h);
		bool flag = false;
		try
		{
			if (ptr == null)
			{
				flag = true;
			}
			else
			{
				*(int*)ptr = *(int*)key;
				flag = true;
			}
		}
		finally
		{
			// cco runs only if the store did not complete. Its body is empty, so this path has no
			// effect.
			if (!flag)
			{
				int num2 = *(int*)h + nIndex * 4;
				cco(ptr, (char**)num2);
			}
		}
		ATL.dj.dk* ptr2 = (ATL.dj.dk*)(*(int*)((byte*)h + 4) + num);
		bool flag2 = false;
		try
		{
			if (ptr2 == null)
			{
				flag2 = true;
			}
			else
			{
				*(int*)ptr2 = *(int*)val;
				flag2 = true;
			}
		}
		finally
		{
			if (!flag2)
			{
				int num3 = *(int*)((byte*)h + 4) + nIndex * 4;
				cco(ptr2, (char**)num3);
			}
		}
	}

	/// <summary>
	/// Frees the heap block of a buffer holder; bpv reaches it only when the pointer is not the
	/// inline buffer. bwc and bwd do the same.
	/// </summary>
	internal unsafe static void bwb(ATL.dm* h)
	{
		free(*(int*)h);
	}

	internal unsafe static void bwc(ATL.dn* h)
	{
		free(*(int*)h);
	}

	internal unsafe static void bwd(ATL.dp* h)
	{
		free(*(int*)h);
	}

	/// <summary>
	/// Loads properties through blj using the object start (108 bytes before h). On success it
	/// clears bit 128 of the flags at offset 72, since -129 equals ~128.
	/// </summary>
	internal unsafe static int bwm(ATL.jt* h, IStream* pStm, ATL.ATL_PROPMAP_ENTRY* pMap)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 108));
		int num = blj(pStm, pMap, ptr, (IUnknown*)ptr);
		if (num >= 0)
		{
			*(int*)(ptr + 72) &= -129;
		}
		return num;
	}

	/// <summary>
	/// Saves through bll. The bit 128 set by bsv is cleared only when fClearDirty is nonzero and
	/// the save succeeded.
	/// </summary>
	internal unsafe static int bwn(ATL.jt* h, IStream* pStm, int fClearDirty, ATL.ATL_PROPMAP_ENTRY* pMap)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 108));
		int num = bll(pStm, fClearDirty, pMap, ptr, (IUnknown*)ptr);
		if (fClearDirty != 0 && num >= 0)
		{
			*(int*)(ptr + 72) &= -129;
		}
		return num;
	}

	/// <summary>
	/// Passes verb -5 on to bmm. On success it calls bna and returns 0; on failure it returns bmm's
	/// code and skips bna.
	/// </summary>
	internal unsafe static int bwp(ATL.jv* h, tagRECT* prcPosRect, HWND__* hwndParent)
	{
		byte* ptr2 = ((h == null) ? null : ((byte*)h - 116));
		CBrowser* ptr3 = (CBrowser*)(ptr2 + 4);
		int num = bmm((ATL.CComControlBase*)ptr3, -5, prcPosRect);
		if (num >= 0)
		{
			num = 0;
			bna((ATL.CComControlBase*)ptr3);
		}
		return num;
	}

	/// <summary>
	/// Does work only while bit 8 of the flags word at offset 72 is clear; otherwise it returns 0
	/// without calling bmm.
	/// </summary>
	internal unsafe static int bwq(ATL.jv* h, tagRECT* prcPosRect, HWND__* hwndParent)
	{
		byte* ptr = ((h == null) ? null : ((byte*)h - 116));
		int num = 0;
		if ((*(int*)((byte*)ptr + 72) & 8) == 0)
		{
			num = bmm((ATL.CComControlBase*)(ptr + 4), -4, prcPosRect);
			if (num >= 0)
			{
				num = 0;
			}
		}
		return num;
	}

	/// <summary>
	/// Allocates nBytes with malloc. On failure beb gets a failing HRESULT, and if beb returns, a
	/// null pointer is stored. bxi and bxj do the same for their holders.
	/// </summary>
	internal unsafe static void bxh(ATL.dm* h, uint nBytes)
	{
		char* ptr = (char*)malloc(nBytes);
		if (ptr == null)
		{
			beb(-2147024882);
		}
		*(int*)h = (int)ptr;
	}

	internal unsafe static void bxi(ATL.dn* h, uint nBytes)
	{
		char* ptr = (char*)malloc(nBytes);
		if (ptr == null)
		{
			beb(-2147024882);
		}
		*(int*)h = (int)ptr;
	}

	internal unsafe static void bxj(ATL.dp* h, uint nBytes)
	{
		byte* ptr = (byte*)malloc(nBytes);
		if (ptr == null)
		{
			beb(-2147024882);
		}
		*(int*)h = (int)ptr;
	}

	/// <summary>
	/// Returns the address of the link word at offset 0 of a node. bxl and bxm give offsets 4 and
	/// 8, and cbp and cbz walk those same offsets.
	/// </summary>
	internal unsafe static std.ep._Node** bxk(std.ep._Node* _Pnode)
	{
		return (std.ep._Node**)_Pnode;
	}

	internal unsafe static std.ep._Node** bxl(std.ep._Node* _Pnode)
	{
		return (std.ep._Node**)((byte*)_Pnode + 4);
	}

	internal unsafe static std.ep._Node** bxm(std.ep._Node* _Pnode)
	{
		return (std.ep._Node**)((byte*)_Pnode + 8);
	}

	/// <summary>
	/// Deletes a single node; count is ignored. bxv does the same for the other node type.
	/// </summary>
	internal unsafe static void bxo(std.eq* h, std.ep._Node* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	internal unsafe static std.er._Node** bxp(std.er._Node* _Pnode)
	{
		return (std.er._Node**)_Pnode;
	}

	internal unsafe static std.er._Node** bxq(std.er._Node* _Pnode)
	{
		return (std.er._Node**)((byte*)_Pnode + 4);
	}

	internal unsafe static std.er._Node** bxr(std.er._Node* _Pnode)
	{
		return (std.er._Node**)((byte*)_Pnode + 8);
	}

	/// <summary>
	/// Reads the node pointer at offset 4 of h and returns the address 4 bytes into that node; cbm
	/// does the same for std.bh.
	/// </summary>
	internal unsafe static std.er._Node** bxu(std.be* h)
	{
		return (std.er._Node**)(*(int*)((byte*)h + 4) + 4);
	}

	internal unsafe static void bxv(std.es* h, std.er._Node* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	/// <summary>
	/// Increments the counter at offset 188 and returns the new value; for example, 1 becomes 2 and
	/// 2 is returned. The methods through caq repeat this pattern at offsets 4, 48 or 152.
	/// </summary>
	internal unsafe static uint bxy(ATL.kh* h)
	{
		*(int*)((byte*)h + 188) = *(int*)((byte*)h + 188) + 1;
		return (uint)(*(int*)((byte*)h + 188));
	}

	internal unsafe static uint byd(ATL.ki* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	internal unsafe static uint byl(ATL.kk* h)
	{
		*(int*)((byte*)h + 48) = *(int*)((byte*)h + 48) + 1;
		return (uint)(*(int*)((byte*)h + 48));
	}

	internal unsafe static uint byq(ATL.kl* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	internal unsafe static uint byy(ATL.kn* h)
	{
		*(int*)((byte*)h + 48) = *(int*)((byte*)h + 48) + 1;
		return (uint)(*(int*)((byte*)h + 48));
	}

	internal unsafe static uint bzd(ATL.ko* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	internal unsafe static uint bzl(ATL.kq* h)
	{
		*(int*)((byte*)h + 48) = *(int*)((byte*)h + 48) + 1;
		return (uint)(*(int*)((byte*)h + 48));
	}

	internal unsafe static uint bzq(ATL.kr* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	internal unsafe static uint bzy(ATL.kt* h)
	{
		*(int*)((byte*)h + 48) = *(int*)((byte*)h + 48) + 1;
		return (uint)(*(int*)((byte*)h + 48));
	}

	internal unsafe static uint cad(ATL.ku* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	internal unsafe static uint cal(ATL.kw* h)
	{
		*(int*)((byte*)h + 152) = *(int*)((byte*)h + 152) + 1;
		return (uint)(*(int*)((byte*)h + 152));
	}

	internal unsafe static uint caq(ATL.kx* h)
	{
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + 1;
		return (uint)(*(int*)((byte*)h + 4));
	}

	/// <summary>
	/// Forwards h, viewed as CInventorVault, to crs; cbl does the same with CBrowser and cqw.
	/// </summary>
	internal unsafe static void cay(ATL.kj* h)
	{
		crs((CInventorVault*)h);
	}

	/// <summary>
	/// Passes the member at offset 56 to cpf; cbe does the same for ATL.kp.
	/// </summary>
	internal unsafe static void cbc(CVaultApplicationEventsSink* h)
	{
		cpf((ATL.bp*)((byte*)h + 56));
	}

	internal unsafe static void cbe(ATL.kp* h)
	{
		cpf((ATL.bp*)((byte*)h + 56));
	}

	internal unsafe static void cbl(ATL.ky* h)
	{
		cqw((CBrowser*)h);
	}

	internal unsafe static std.ep._Node** cbm(std.bh* h)
	{
		return (std.ep._Node**)(*(int*)((byte*)h + 4) + 4);
	}

	/// <summary>
	/// Returns the address of the byte at offset 20 of the node; cby does the same for the other
	/// node type.
	/// </summary>
	internal unsafe static sbyte* cbo(std.er._Node* _Pnode)
	{
		return (sbyte*)((byte*)_Pnode + 20);
	}

	/// <summary>
	/// Frees a subtree. While the node's byte at offset 21 is zero, the code recurses into the
	/// child at offset 8, steps to the node at offset 0, lets cbt act on the node, and deletes it.
	/// Recursion only ever follows the offset-8 side; the offset-0 side is walked by the loop. A
	/// node whose byte 21 is nonzero ends the walk and is not freed here.
	/// </summary>
	internal unsafe static void cbp(std.be* h, std.er._Node* _Rootnode)
	{
		std.er._Node* ptr = _Rootnode;
		if (*(sbyte*)((byte*)_Rootnode + 21) == 0)
		{
			std.be* ptr2 = (std.be*)((byte*)h + 1);
			do
			{
				cbp(h, (std.er._Node*)(*(int*)((byte*)ptr + 8)));
				ptr = (std.er._Node*)(*(int*)ptr);
				cbt((std.es*)ptr2, _Rootnode);
				delete(_Rootnode);
				_Rootnode = ptr;
			}
			while (*(sbyte*)((byte*)ptr + 21) == 0);
		}
	}

	internal unsafe static sbyte* cby(std.ep._Node* _Pnode)
	{
		return (sbyte*)((byte*)_Pnode + 20);
	}

	/// <summary>
	/// Same walk as cbp for the other node type, with cce cleaning each node before it is deleted.
	/// </summary>
	internal unsafe static void cbz(std.bh* h, std.ep._Node* _Rootnode)
	{
		std.ep._Node* ptr = _Rootnode;
		if (*(sbyte*)((byte*)_Rootnode + 21) == 0)
		{
			std.bh* ptr2 = (std.bh*)((byte*)h + 1);
			do
			{
				cbz(h, (std.ep._Node*)(*(int*)((byte*)ptr + 8)));
				ptr = (std.ep._Node*)(*(int*)ptr);
				cce((std.eq*)ptr2, _Rootnode);
				delete(_Rootnode);
				_Rootnode = ptr;
			}
			while (*(sbyte*)((byte*)ptr + 21) == 0);
		}
	}

	/// <summary>
	/// The node's stored value begins at offset 12; cpf receives the member 4 bytes into it. The
	/// node itself is freed afterwards by cbz.
	/// </summary>
	internal unsafe static void cce(std.eq* h, std.ep._Node* _Ptr)
	{
		std.ey* ptr = (std.ey*)((byte*)_Ptr + 12);
		cpf((ATL.bp*)((byte*)ptr + 4));
	}

	/// <summary>
	/// Leaves the critical section pointed to by the first word, but only while the flag byte at
	/// offset 4 is set. Clearing the flag makes a repeated call leave nothing.
	/// </summary>
	internal unsafe static void cch(ATL.ex* h)
	{
		if (*(byte*)((byte*)h + 4) != 0)
		{
			LeaveCriticalSection((_RTL_CRITICAL_SECTION*)(*(int*)h));
			*(sbyte*)((byte*)h + 4) = 0;
		}
	}

	/// <summary>
	/// Resets the static wk to GUID_NULL; ccm does the same for ty.
	/// </summary>
	internal static void ccl()
	{
		wk = GUID_NULL;
	}

	internal static void ccm()
	{
		ty = GUID_NULL;
	}

	internal unsafe static void cco(void* h, char** location)
	{
	}

	internal unsafe static DWFPublishUtil* cge(DWFPublishUtil* h)
	{
		DWFPublishUtil.DWFImplement* ptr = (DWFPublishUtil.DWFImplement*)@new(4u);
		bool flag = false;
		DWFPublishUtil.DWFImplement* value;
		try
		{
			if (ptr != null)
			{
				value = cga((DWFPublishUtil.DWFImplement*)ptr);
				flag = true;
			}
			else
			{
				value = null;
				flag = true;
			}
		}
		finally
		{
			if (!flag)
			{
				delete(ptr);
			}
		}
		*(int*)h = (int)value;
		return h;
	}
}
