internal partial class Module1 {
    /// <summary>
    /// Placement-delete form with an empty body; ConstructPointer calls it only when construction
    /// throws, so that path releases nothing.
    /// </summary>
    internal static unsafe void delete(void* pointer, void* place) {
    }
    /// <summary>
    /// Turns a failing HRESULT into an exception and never returns normally: the one code
    /// -2147024882 becomes a memory exception and every other value goes to AfxThrowOleException.
    /// </summary>
    internal static void ThrowHResult(int hr) {
        if (hr == -2147024882) {
            AfxThrowMemoryException();
        }
        AfxThrowOleException(hr);
    }
    internal static unsafe void FreeComBstr(ATL.CComBSTR* self) {
        // The BSTR is the first 32-bit field of the holder; it is freed but the field is not
        // cleared.
        SysFreeString(*(int*)self);
    }
    internal static unsafe void RegisterExitHandler() {
        // Registers beh to run when the module's exit handlers run.
        _atexit_m((delegate*<void>)(&beh));
    }
    internal static unsafe void FreeDispIdName(ATL.CComTypeInfoHolder.stringdispid* self) {
        SysFreeString(*(int*)self);
    }
    internal static unsafe void ReleaseBstr(_bstr_t* self) {
        // A _bstr_t holds only a pointer to its shared Data_t block; zero means no string, and
        // then nothing is released.
        uint data = (uint)(*(int*)self);
        if (data != 0u) {
            ReleaseBstrData((_bstr_t.Data_t*)data);
            *(int*)self = 0;
        }
    }
    /// <summary>
    /// Data_t layout used here: offset 0 wide string, offset 4 narrow string, offset 8 reference
    /// count. Returns the count after the decrement, so 0 means this call freed the block.
    /// </summary>
    internal static unsafe uint ReleaseBstrData(_bstr_t.Data_t* self) {
        uint narrowString, wideString;
        // The atomic decrement lets several _bstr_t objects on different threads share one block;
        // only the caller that takes the count from 1 to 0 frees it.
        uint refCount = (uint)InterlockedDecrement((int*)((nint)self + 8));
        if (refCount == 0u && self != null) {
            // Both string forms are freed before the block itself, since the block holds the only
            // pointers to them.
            wideString = (uint)(*(int*)self);
            if (wideString != 0u) {
                SysFreeString(wideString);
            }
            narrowString = (uint)(*(int*)((nint)self + 4));
            if (narrowString != 0u) {
                cpr(narrowString);
            }
            delete((void*)self);
        }
        return refCount;
    }
    internal static unsafe sbyte* LogicErrorWhat(std.logic_error* self) {
        // Both what() accessors hand the member at offset 12 to cpi and return its character
        // pointer.
        return cpi((std.bz*)((nint)self + 12));
    }
    internal static unsafe sbyte* RuntimeErrorWhat(std.runtime_error* self) {
        return cpi((std.bz*)((nint)self + 12));
    }
    internal static unsafe void OnImplFirstEvent(EdmSecurityWrapper.Impl* self) {
        // The Impl keeps a pointer back to its wrapper at offset 4; each event is forwarded to the
        // matching wrapper method.
        OnWrapperFirstEvent((EdmSecurityWrapper*)*(int*)((nint)self + 4));
    }
    internal static unsafe void OnImplSecondEvent(EdmSecurityWrapper.Impl* self) {
        OnWrapperSecondEvent((EdmSecurityWrapper*)*(int*)((nint)self + 4));
    }
    internal static unsafe void DestroySecurityWrapper(EdmSecurityWrapper* self) {
        // The wrapper's first field points to its Impl, whose first field stores a GCHandle as a
        // 32-bit value.
        EdmSecurityWrapper.Impl* impl = (EdmSecurityWrapper.Impl*)*(int*)self;
        if (impl != null) {
            nint handlePointer = new System.IntPtr(*(int*)impl);
            System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePointer;
            // The handle is freed and zeroed before the Impl memory is deleted, so the managed
            // object it pins or roots can be collected.
            handle.Free();
            *(int*)impl = 0;
            delete((void*)impl);
        }
    }
    internal static unsafe void ReleaseSecurityWrapperInstance() {
        // oz is the single static wrapper instance; nulling it at the end makes repeated calls do
        // nothing.
        if (oz != null) {
            // The pointer is saved first because the wrapper's contents are torn down before its
            // storage is deleted.
            EdmSecurityWrapper* wrapper = oz;
            DestroySecurityWrapper(oz);
            delete((void*)wrapper);
            oz = null;
        }
    }
    internal static unsafe void ExecuteLogin(EdmSecurityWrapper* self) {
        // self is ignored; the command goes straight to the managed EdmSecurity singleton.
        Connectivity.InventorAddin.EdmAddin.EdmSecurity.Instance.OnLoginButtonExecute();
    }
    internal static unsafe void ExecuteLogout(EdmSecurityWrapper* self) {
        Connectivity.InventorAddin.EdmAddin.EdmSecurity.Instance.OnLogoutButtonExecute();
    }
    internal static unsafe void OnWrapperFirstEvent(EdmSecurityWrapper* self) {
        bfd(self);
    }
    internal static unsafe void OnWrapperSecondEvent(EdmSecurityWrapper* self) {
        bfe(self);
    }
    internal static unsafe void DestroyImplHolder(std.ec* self) {
        // Same teardown as DestroySecurityWrapper, applied to a holder whose first field is the
        // Impl pointer.
        EdmSecurityWrapper.Impl* impl = (EdmSecurityWrapper.Impl*)*(int*)self;
        if (impl != null) {
            nint handlePointer = new System.IntPtr(*(int*)impl);
            System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePointer;
            handle.Free();
            *(int*)impl = 0;
            delete((void*)impl);
        }
    }
    internal static unsafe void DestroyPointerVector(std.ed* self) {
        TidyPointerVector(self);
    }
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void FreeGcHandle(el* self) {
        // The stored 32-bit value is turned back into a GCHandle, freed, then zeroed.
        nint handlePointer = new System.IntPtr(*(int*)self);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePointer;
        handle.Free();
        *(int*)self = 0;
    }
    internal static unsafe void DeallocatePointer(std.em* self, ATL.bp* _Ptr, uint count) {
        // Only the storage is released; count is not used and no element destructors run here.
        delete((void*)_Ptr);
    }
    /// <summary>
    /// Vector layout: offset 4 first element, offset 8 one past the last, offset 12 end of
    /// capacity.
    /// </summary>
    internal static unsafe uint PointerVectorSize(std.ed* self) {
        uint first = (uint)(*(int*)((nint)self + 4));
        int size;
        if (first == 0u) {
            size = 0;
        } else {
            // Elements are 4-byte pointers, so the byte distance is shifted right by 2; for
            // example first 0x1000 and last 0x100C give 12 >> 2 = 3.
            size = *(int*)((nint)self + 8) - (int)first >> 2;
        }
        return (uint)size;
    }
    /// <summary>
    /// Calls cpf on each 4-byte slot from _First up to, but not including, _Last; _Last must be
    /// reachable from _First in 4-byte steps, or the loop runs past it.
    /// </summary>
    internal static unsafe void DestroyPointerRange(std.ed* self, ATL.bp* _First, ATL.bp* _Last) {
        ATL.bp* current = _First;
        if ((nint)_First != (nint)_Last) {
            do {
                cpf(current);
                current = (ATL.bp*)((nint)current + 4);
            } while ((nint)current != (nint)_Last);
        }
    }
    /// <summary>
    /// Destroys every element, frees the storage and zeroes all three pointers, leaving an empty
    /// vector; when first is already zero it only zeroes the fields.
    /// </summary>
    internal static unsafe void TidyPointerVector(std.ed* self) {
        ATL.bp* current, last;
        uint first = (uint)(*(int*)((nint)self + 4));
        if (first != 0u) {
            last = (ATL.bp*)*(int*)((nint)self + 8);
            current = (ATL.bp*)first;
            if ((nint)current != (nint)last) {
                do {
                    cpf(current);
                    current = (ATL.bp*)((nint)current + 4);
                } while ((nint)current != (nint)last);
            }
            delete((void*)*(int*)((nint)self + 4));
        }
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        *(int*)((nint)self + 12) = 0;
    }
    /// <summary>
    /// Same teardown as TidyPointerVector, but each element is a 40-byte Permis record destroyed by
    /// cpo.
    /// </summary>
    internal static unsafe void TidyPermissionVector(std.ek* self) {
        Connectivity.Web.Services.Unmanaged.Proxy.Permis* current, last;
        uint first = (uint)(*(int*)((nint)self + 4));
        if (first != 0u) {
            last = (Connectivity.Web.Services.Unmanaged.Proxy.Permis*)*(int*)((nint)self + 8);
            current = (Connectivity.Web.Services.Unmanaged.Proxy.Permis*)first;
            if ((nint)current != (nint)last) {
                do {
                    cpo(current);
                    // The step must match the 40-byte element size, or cpo would be called on
                    // addresses inside records.
                    current = (Connectivity.Web.Services.Unmanaged.Proxy.Permis*)((nint)current + 40);
                } while ((nint)current != (nint)last);
            }
            delete((void*)*(int*)((nint)self + 4));
        }
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        *(int*)((nint)self + 12) = 0;
    }
    /// <summary>
    /// Tree node layout used below: left child at offset 0, parent at 4, right child at 8, colour
    /// byte at 20, and at 21 a byte that is nonzero on the sentinel node.
    /// </summary>
    internal static unsafe std.en._Node** NodeLeft(std.en._Node* _Pnode) {
        return (std.en._Node**)_Pnode;
    }
    internal static unsafe std.en._Node** NodeParent(std.en._Node* _Pnode) {
        return (std.en._Node**)((nint)_Pnode + 4);
    }
    internal static unsafe std.en._Node** NodeRight(std.en._Node* _Pnode) {
        return (std.en._Node**)((nint)_Pnode + 8);
    }
    internal static unsafe std.en._Node** RootNodeRef(std.bg* self) {
        // Reads the head node pointer stored at offset 4 of the tree and returns the address of
        // that node's parent slot, offset 4 as in NodeParent.
        return (std.en._Node**)(*(int*)((nint)self + 4) + 4);
    }
    internal static unsafe void DeallocateNode(std.eo* self, std.en._Node* _Ptr, uint count) {
        delete((void*)_Ptr);
    }
    internal static unsafe sbyte* NodeColor(std.en._Node* _Pnode) {
        return (sbyte*)((nint)_Pnode + 20);
    }
    /// <summary>
    /// Frees every node below _Rootnode by recursing only into right subtrees and looping down left
    /// children, so recursion depth follows right links only; the sentinel, whose byte at 21 is
    /// nonzero, stops both and is never deleted.
    /// </summary>
    internal static unsafe void EraseSubtree(std.bg* self, std.en._Node* _Rootnode) {
        std.en._Node* node = _Rootnode;
        if (*(sbyte*)((nint)_Rootnode + 21) == 0) {
            do {
                EraseSubtree(self, (std.en._Node*)*(int*)((nint)node + 8));
                // The left child is read before the current node is deleted, because it cannot be
                // read afterwards.
                node = (std.en._Node*)*(int*)node;
                delete((void*)_Rootnode);
                _Rootnode = node;
            } while (*(sbyte*)((nint)node + 21) == 0);
        }
    }
    /// <summary>
    /// Each ResetGuid method sets one static GUID field back to GUID_NULL.
    /// </summary>
    internal static void ResetGuid1() {
        rm = GUID_NULL;
    }
    internal static void ResetGuid2() {
        pb = GUID_NULL;
    }
    internal static void ResetGuid3() {
        qs = GUID_NULL;
    }
    internal static void ResetGuid4() {
        pt = GUID_NULL;
    }
    internal static void ResetGuid5() {
        om = GUID_NULL;
    }
    internal static void ResetGuid6() {
        rt = GUID_NULL;
    }
    internal static void ResetGuid7() {
        rd = GUID_NULL;
    }
    internal static void ResetGuid8() {
        qk = GUID_NULL;
    }
    internal static void ResetGuid9() {
        oq = GUID_NULL;
    }
    internal static void ResetGuid10() {
        rf = GUID_NULL;
    }
    internal static void ResetGuid11() {
        pi = GUID_NULL;
    }
    internal static void ResetGuid12() {
        qw = GUID_NULL;
    }
    internal static void ResetGuid13() {
        rh = GUID_NULL;
    }
    internal static void ResetGuid14() {
        pw = GUID_NULL;
    }
    /// <summary>
    /// Builds a copy of _Val in place at _Ptr via cpe; a null _Ptr skips construction.
    /// </summary>
    internal static unsafe void ConstructPointer(std.em* self, ATL.bp* _Ptr, ATL.bp* _Val) {
        ATL.bp* target;
        void* place = (void*)_Ptr;
        target = _Ptr;
        // The flag stays false only when cpe throws, so the finally block calls placement delete
        // on the failure path alone and lets the exception continue.
        bool constructed = false;
        try {
            if (_Ptr != null) {
                cpe(_Ptr, _Val);
            }
            constructed = true;
        } finally {
            if (!constructed) {
                delete((void*)target, place);
            }
        }
    }
    /// <summary>
    /// Compares the two 16-byte GUIDs as four 32-bit words; returns 1 when all match, otherwise 0.
    /// </summary>
    internal static unsafe int InlineIsEqualGUID(_GUID* rguid1, _GUID* rguid2) {
        int result;
        if (*(int*)rguid1 == *(int*)rguid2 && *(int*)((nint)rguid1 + 4) == *(int*)((nint)rguid2 + 4) && *(int*)((nint)rguid1 + 8) == *(int*)((nint)rguid2 + 8) && *(int*)((nint)rguid1 + 12) == *(int*)((nint)rguid2 + 12)) {
            result = 1;
        } else {
            result = 0;
        }
        return result;
    }
    /// <summary>
    /// Same result as InlineIsEqualGUID, found byte by byte and stopping at the first difference.
    /// </summary>
    internal static unsafe int IsEqualGUID(_GUID* rguid1, _GUID* rguid2) {
        sbyte* left = (sbyte*)rguid1;
        sbyte* right = (sbyte*)rguid2;
        for (uint index = 0u; index < 16u; index++) {
            if (left[index] != right[index]) {
                return 0;
            }
        }
        return 1;
    }
    internal static unsafe void* CoTaskMemReallocArray(void* pvMemory, uint nCount, uint nSize) {
        // The product is computed in 64 bits so an overflow is caught: 65536 * 65536 = 4294967296
        // exceeds the 32-bit limit, so null is returned and pvMemory is left untouched.
        ulong total = (ulong)nCount * (ulong)nSize;
        uint size;
        if (total <= 4294967295ul) {
            size = (uint)total;
        } else {
            return null;
        }
        return CoTaskMemRealloc(pvMemory, size);
    }
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool ocscpy_s(char* dest, uint maxSize, char* src) {
        // maxSize counts characters, so it is shifted to bytes; the copy length adds 2 bytes for
        // the terminator, for example "abc" copies 8 bytes. Returns true only when memcpy_s
        // reports 0.
        int length = lstrlenW(src);
        return (byte)(0 == memcpy_s((void*)dest, maxSize << 1, (void*)src, (uint)(length * 2 + 2)) ? 1 : 0) != 0;
    }
    internal static unsafe void CheckedMemcpy(void* _S1, uint _S1max, void* _S2, uint _N) {
        int error = memcpy_s(_S1, _S1max, _S2, _N);
        // Return code 80 is accepted like success, 12 raises a memory exception, and any other
        // nonzero code raises an invalid-argument exception.
        if (error == 0 || error == 80) {
            return;
        }
        if (error == 12) {
            AfxThrowMemoryException();
        }
        AfxThrowInvalidArgException();
    }
    internal static unsafe void CheckedWcscpy(char* _S1, uint _S1max, char* _S2) {
        int error = wcscpy_s(_S1, _S1max, _S2);
        if (error == 0 || error == 80) {
            return;
        }
        if (error == 12) {
            AfxThrowMemoryException();
        }
        AfxThrowInvalidArgException();
    }
    /// <summary>
    /// Returns 0 on success; a structured exception with code -1073741801 is caught and reported as
    /// -2147024882, the code ThrowHResult maps to a memory exception. Other exceptions pass the
    /// filter and propagate.
    /// </summary>
    internal static unsafe int InitCriticalSection(ATL.CComCriticalSection* self) {
        int result = -2147467259;
        try {
            InitializeCriticalSection((_RTL_CRITICAL_SECTION*)self);
            result = 0;
        } catch when (-1073741801 == System.Runtime.InteropServices.Marshal.GetExceptionCode()) {
            result = -2147024882;
        }
        return result;
    }
    /// <summary>
    /// Applies the same mapping as HResultFromWin32 to GetLastError.
    /// </summary>
    internal static int HResultFromLastError() {
        uint error = GetLastError();
        uint result;
        if ((int)error <= 0) {
            result = error;
        } else {
            result = error & 65535u | 2147942400u;
        }
        return (int)result;
    }
    internal static int HResultFromWin32(uint nError) {
        uint result;
        // Values that are zero or negative as an int pass through unchanged, so 0 stays 0 and a
        // code already shaped as an HRESULT is kept.
        if ((int)nError <= 0) {
            result = nError;
        } else {
            // Otherwise the low 16 bits are placed under the Win32 facility with the failure bit
            // set: error 5 becomes 0x80070005.
            result = nError & 65535u | 2147942400u;
        }
        return (int)result;
    }
    internal static unsafe void ClearVariant(ATL.CComVariant* self) {
        VariantClear((tagVARIANT*)self);
    }
    internal static unsafe void SerializeObject(CObject* self, CArchive* ar) {
    }
    internal static unsafe void AssertObjectValid(CObject* self) {
    }
    internal static unsafe void DumpObject(CObject* self, CDumpContext* dc) {
    }
    internal static unsafe int IsIUnknownGuid(_GUID* rguid1) {
        int result;
        // Compares the GUID's four 32-bit words against fixed constants; returns 1 on a full
        // match, otherwise 0.
        if (*(int*)rguid1 == 0 && *(int*)((nint)rguid1 + 4) == 0 && *(int*)((nint)rguid1 + 8) == 192 && *(int*)((nint)rguid1 + 12) == 1174405120) {
            result = 1;
        } else {
            result = 0;
        }
        return result;
    }
    internal static unsafe int ModuleLock(ATL.CAtlModule* self) {
        // The module lock count lives at offset 8; the lock and unlock methods change it
        // atomically and return the new value, while ModuleLockCount does a plain read.
        return InterlockedIncrement((int*)((nint)self + 8));
    }
    internal static unsafe int ModuleUnlock(ATL.CAtlModule* self) {
        return InterlockedDecrement((int*)((nint)self + 8));
    }
    internal static unsafe int ModuleLockCount(ATL.CAtlModule* self) {
        return *(int*)((nint)self + 8);
    }
    internal static unsafe int UpdateRegistryFromResourceD(ATL.CComModule* self, char* lpszRes, int bRegister, ATL._ATL_REGMAP_ENTRY* pMapEntries) {
        // Both D overloads return the same fixed negative code without touching the registry; the
        // S overloads forward to bjz.
        return -2147467259;
    }
    internal static unsafe int UpdateRegistryFromResourceD(ATL.CComModule* self, uint nResID, int bRegister, ATL._ATL_REGMAP_ENTRY* pMapEntries) {
        return -2147467259;
    }
    internal static unsafe int UpdateRegistryFromResourceS(ATL.CComModule* self, char* lpszRes, int bRegister, ATL._ATL_REGMAP_ENTRY* pMapEntries) {
        return bjz((ATL.CAtlModule*)self, lpszRes, bRegister, pMapEntries);
    }
    internal static unsafe int UpdateRegistryFromResourceS(ATL.CComModule* self, uint nResID, int bRegister, ATL._ATL_REGMAP_ENTRY* pMapEntries) {
        return bjz((ATL.CAtlModule*)self, nResID, bRegister, pMapEntries);
    }
    internal static unsafe void CloseRegKey(ATL.CRegKey* self) {
        // The CRegKey's first field is the key handle; it is closed only when nonzero and then
        // zeroed, so closing twice does nothing.
        uint key = (uint)(*(int*)self);
        if (key != 0u) {
            RegCloseKey(key);
            *(int*)self = 0;
        }
    }
    internal static unsafe int CloseRegKeyResult(ATL.CRegKey* self) {
        int result = 0;
        uint key = (uint)(*(int*)self);
        if (key != 0u) {
            // Returns RegCloseKey's status, or 0 when no key was open.
            result = RegCloseKey(key);
            *(int*)self = 0;
        }
        return result;
    }
    internal static unsafe int SetRegStringValue(ATL.CRegKey* self, char* pszValueName, char* pszValue, uint dwType) {
        // A null value is rejected by throwing through ThrowHResult before the registry is called.
        if (pszValue == null) {
            ThrowHResult(-2147467259);
        }
        // The byte count includes the terminator: "abc" is stored as 8 bytes.
        return RegSetValueExW(*(int*)self, pszValueName, 0u, dwType, (byte*)pszValue, (uint)(lstrlenW(pszValue) * 2 + 2));
    }
    internal static unsafe int SetRegMultiStringValue(ATL.CRegKey* self, char* pszValueName, char* pszValue) {
        if (pszValue == null) {
            ThrowHResult(-2147467259);
        }
        // Walks the list of terminated strings until it finds the empty one and sums the bytes
        // including it: "ab", "c", then empty gives 6 + 4 + 2 = 12 bytes, stored as type 7.
        uint length;
        char* current;
        uint totalBytes = 0u;
        current = pszValue;
        do {
            length = (uint)(lstrlenW(current) + 1);
            current = (char*)((int)(length * 2u) + (nint)current);
            totalBytes = length * 2u + totalBytes;
        } while (length != 1u);
        return RegSetValueExW(*(int*)self, pszValueName, 0u, 7u, (byte*)pszValue, totalBytes);
    }
    internal static unsafe ATL.CRegParser.CParseBuffer* InitParseBuffer(ATL.CRegParser.CParseBuffer* self, int nInitial) {
        // Requests under 100 characters are raised to 1000, so nInitial 50 allocates 2000 bytes.
        if (nInitial < 100) {
            nInitial = 1000;
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = nInitial;
        void* buffer;
        ulong size = (uint)nInitial * 2ul;
        // A byte size beyond 32 bits leaves the buffer null instead of allocating a truncated
        // size.
        if (size <= 4294967295ul) {
            buffer = CoTaskMemAlloc((uint)size);
        } else {
            buffer = null;
        }
        *(int*)((nint)self + 8) = (int)buffer;
        if (buffer != null) {
            *(short*)buffer = 0;
        }
        return self;
    }
    internal static unsafe void FreeParseBuffer(ATL.CRegParser.CParseBuffer* self) {
        CoTaskMemFree((void*)*(int*)((nint)self + 8));
    }
    /// <summary>
    /// Maps '0'-'9' to 0-9 and both 'A'-'F' (offsets 17-22) and 'a'-'f' (offsets 49-54) to 10-15;
    /// for example 'c' is 99 - 87 = 12. Any other character returns 0, the same value as '0'.
    /// </summary>
    internal static byte HexDigitValue([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U2)] char ch) {
        int offset = ch - 48;
        if (offset >= 0 && offset <= 9) {
            return (byte)offset;
        }
        if (offset >= 17 && offset <= 22) {
            return (byte)(ch - 55);
        }
        if (offset >= 49 && offset <= 54) {
            return (byte)(ch - 87);
        }
        return 0;
    }
    /// <summary>
    /// Steps with CharNextW and returns a pointer to the first match, or null when the input is
    /// null or the character does not occur; searching for 0 returns null because the loop stops at
    /// the terminator.
    /// </summary>
    internal static unsafe char* FindChar(char* lpsz, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U2)] char ch) {
        if (lpsz == null) {
            return null;
        }
        ushort current = *(ushort*)lpsz;
        while (current != 0) {
            if (current == ch) {
                return lpsz;
            }
            lpsz = CharNextW(lpsz);
            current = *(ushort*)lpsz;
        }
        return null;
    }
    /// <summary>
    /// Returns the number of characters up to and including the last backslash, slash or colon:
    /// "C:\a\b.txt" gives 5 and a name with none gives 0.
    /// </summary>
    internal static unsafe uint DirectoryLength(char* lpszPathName) {
        if (lpszPathName == null) {
            return 0u;
        }
        ushort current;
        char* next, position;
        char* lastSeparatorEnd = lpszPathName;
        position = lpszPathName;
        if (*(ushort*)lpszPathName != 0) {
            do {
                next = CharNextW(position);
                current = *(ushort*)position;
                if (current == 92 || current == 47 || current == 58) {
                    lastSeparatorEnd = next;
                }
                position = next;
            } while (*(ushort*)next != 0);
        }
        // The byte distance is halved because each character is 2 bytes.
        return (uint)(int)((nint)lastSeparatorEnd - (nint)lpszPathName >> 1);
    }
    /// <summary>
    /// Returns a pointer to the last '.' after the last backslash; with none it returns the
    /// terminator, an empty string, rather than null. Only a backslash, not '/', discards an
    /// earlier dot.
    /// </summary>
    internal static unsafe char* FindExtension(char* psz) {
        if (psz == null) {
            return null;
        }
        char* extension = null;
        ushort current = *(ushort*)psz;
        while (current != 0) {
            if (current == 46) {
                extension = psz;
            } else if (current == 92) {
                extension = null;
            }
            psz = CharNextW(psz);
            current = *(ushort*)psz;
        }
        return extension != null ? extension : psz;
    }
    /// <summary>
    /// Returns null, so this module declares no category map.
    /// </summary>
    internal static unsafe ATL._ATL_CATMAP_ENTRY* GetCategoryMap() {
        return null;
    }
    internal static unsafe void HiMetricToPixel(tagSIZE* lpSizeInHiMetric, tagSIZE* lpSizeInPix) {
        if (lpSizeInHiMetric == null) {
            // Both pointers are checked first; a null one throws through ThrowHResult.
            ThrowHResult(-2147467261);
        }
        if (lpSizeInPix == null) {
            ThrowHResult(-2147467261);
        }
        HDC__* deviceContext = GetDC(null);
        int pixelsPerInchY;
        // GetDeviceCaps indexes 88 and 90 give the pixels per inch horizontally and vertically;
        // the screen DC is released right after reading them.
        int pixelsPerInchX = GetDeviceCaps(deviceContext, 88);
        pixelsPerInchY = GetDeviceCaps(deviceContext, 90);
        ReleaseDC(null, deviceContext);
        *(int*)lpSizeInPix = MulDiv(pixelsPerInchX, *(int*)lpSizeInHiMetric, 2540);
        *(int*)((nint)lpSizeInPix + 4) = MulDiv(pixelsPerInchY, *(int*)((nint)lpSizeInHiMetric + 4), 2540);
    }
    /// <summary>
    /// Verbs -4 and 0 always give 1; the switch, shifted by 5, also covers verbs -5, -4, -1 and 0,
    /// which give 1 when the field at offset 24 is zero. For example verb -1 gives 1 only when that
    /// field is zero, and verb 3 always gives 0.
    /// </summary>
    internal static unsafe int DoesVerbActivate(ATL.CComControlBase* self, int iVerb) {
        int result = 0;
        if (iVerb == -4 || iVerb == 0) {
            result = 1;
        }
        switch (iVerb + 5) {
        case 0:
        case 1:
        case 4:
        case 5:
            if (*(int*)((nint)self + 24) == 0) {
                result = 1;
            }
            break;
        }
        return result;
    }
    /// <summary>
    /// Each Handle event method returns 0 without reading its arguments.
    /// </summary>
    internal static unsafe int HandleApplicationEvent(IUtilApplicationEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleContextMenu(IUtilApplicationEventHandler* self, IDispatch* ContextEntity, SelectionDeviceEnum SelectionDevice, NameValueMap* AdditionalInfo, CommandBar* CommandBar) {
        return 0;
    }
    internal static unsafe int HandleDocumentFileEventA(IUtilApplicationEventHandler* self, Document* DocumentObject, char* FullFileName, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentEventA(IUtilApplicationEventHandler* self, Document* DocumentObject, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentEventB(IUtilApplicationEventHandler* self, Document* DocumentObject, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentEventC(IUtilApplicationEventHandler* self, Document* DocumentObject, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentEventD(IUtilApplicationEventHandler* self, Document* DocumentObject, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentFileEventB(IUtilApplicationEventHandler* self, Document* DocumentObject, char* FullFileName, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleEditObjectEvent(IUtilApplicationEventHandler* self, IDispatch* EditObject, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleTranslateEvent(IUtilApplicationEventHandler* self, short TranslatingIn, Document* DocumentObject, _bstr_t* FullFileName, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        // Drops this call's reference to the file name string the same way ReleaseBstr does, then
        // returns 0 like the other handlers.
        uint data = (uint)(*(int*)FullFileName);
        if (data != 0u) {
            ReleaseBstrData((_bstr_t.Data_t*)data);
            *(int*)FullFileName = 0;
        }
        return 0;
    }
    internal static unsafe int HandleDocumentChange(IUtilApplicationEventHandler* self, Document* DocumentObject, EventTimingEnum BeforeOrAfter, CommandTypesEnum ReasonsForChange, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    /// <summary>
    /// Empty body; the tool name is ignored.
    /// </summary>
    internal static unsafe void HandleToolEvent(CHSAddIn* self, char* bstrToolInternalName) {
    }
    internal static unsafe int HandleDragEvent(CHSAddIn* self, DragStateEnum DragState, ShiftStateEnum ShiftKeys, Point* ModelPosition, Point2d* ViewPosition, View* View, NameValueMap* AdditionalInfo, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleCommandEventA(CHSAddIn* self, CommandIDEnum CommandID) {
        return 0;
    }
    internal static unsafe int HandleCommandEventB(CHSAddIn* self, CommandIDEnum CommandID) {
        return 0;
    }
    internal static unsafe int HandleBrowserNodeEvent(IUtilBrowserPanesHandler* self, IDispatch* BrowserNodeDefinition, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleBrowserNodeObjects(IUtilBrowserPanesHandler* self, IDispatch* BrowserNodeDefinition, ObjectCollection** Objects, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleBrowserNodeLabel(IUtilBrowserPanesHandler* self, IDispatch* BrowserNodeDefinition, char* NewLabel, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleTransactionEventA(IUtilTransactionEventHandler* self, Transaction* TransactionObject, TransactionEventContext* Context, EventTimingEnum BeforeOrAfter, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleTransactionEventB(IUtilTransactionEventHandler* self, Transaction* TransactionObject, TransactionEventContext* Context, EventTimingEnum BeforeOrAfter, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleTransactionEventC(IUtilTransactionEventHandler* self, Transaction* TransactionObject, TransactionEventContext* Context, EventTimingEnum BeforeOrAfter, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleTransactionEventD(IUtilTransactionEventHandler* self, Transaction* TransactionObject, TransactionEventContext* Context, EventTimingEnum BeforeOrAfter) {
        return 0;
    }
    internal static unsafe int HandleDocumentNotifyA(IUtilDocumentEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentNotifyB(IUtilDocumentEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentNotifyC(IUtilDocumentEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentNotifyD(IUtilDocumentEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleDocumentNotifyE(IUtilDocumentEventHandler* self, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
    internal static unsafe int HandleEntityEvent(IUtilDocumentEventHandler* self, IDispatch* Entity, EventTimingEnum BeforeOrAfter, NameValueMap* Context, HandlingCodeEnum* HandlingCode) {
        return 0;
    }
}
