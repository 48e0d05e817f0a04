/* Stand-in for the test tool's tcClrHook.dll (a Windows DLL): CreateWrapper hands the object back.
   Mono passes a DllImport with PreserveSig = false as it is written (no HRESULT and no out
   argument), so the wrapper is the return value; the caller owns the reference it gets. */
typedef struct { unsigned (**vtbl)(void *); } Unknown;

Unknown *CreateWrapper(Unknown *obj)
{
    if (obj)
        obj->vtbl[1](obj); /* IUnknown::AddRef */
    return obj;
}
