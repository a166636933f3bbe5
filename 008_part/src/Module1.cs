/*
 * Gathers the native bindings and small pointer-level helpers behind a leveldb port that runs as a
 * mixed managed and native module. Extern declarations bind C runtime, Win32 and C++ runtime
 * routines. Static wrappers destroy, assign or build native leveldb and std objects through raw
 * pointers, and each factory allocates a fixed byte count with @new and frees it with the sized
 * delete if construction throws. The lifecycle code has InitializeModule take a reference on alm
 * and run bwr, while DomainUnload and CleanupModule drop that reference, run the exit callbacks
 * and call bwu once the count reaches zero. A reference-counted Monitor lock, created on demand,
 * must exist before either exit-function table is allocated.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using g;
using msclr.interop;

internal partial class Module1
{
    /// <summary>
    /// Set to 1 through Interlocked.Exchange by the first DomainUnload call that passes its check,
    /// so later calls skip teardown; ResetUninitializeStarted sets it back to 0.
    /// FixedAddressValueType keeps the static at one address for its whole lifetime, so a ref or
    /// native pointer to it stays valid.
    /// </summary>
    [FixedAddressValueType]
    internal static int uninitializeStarted;

    /// <summary>
    /// Written here only by ResetNativeProgress, which sets it to NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static g.Progress nativeProgress;

    /// <summary>
    /// Set back to NotStarted by ResetPerAppDomainProgress; the other progress fields follow the
    /// same reset pattern.
    /// </summary>
    [FixedAddressValueType]
    internal static g.Progress perAppDomainProgress;

    /// <summary>
    /// DomainUnload does nothing while this is 0, so teardown runs only after something has set it
    /// to a nonzero value.
    /// </summary>
    [FixedAddressValueType]
    internal static int moduleInitialized;

    /// <summary>
    /// Cleared by ResetStartupFlag; no other method here reads or writes it.
    /// </summary>
    [FixedAddressValueType]
    internal static bool startupFlag;

    [FixedAddressValueType]
    internal static g.Progress vtablesProgress;

    [FixedAddressValueType]
    internal static g.Progress perProcessProgress;

    /// <summary>
    /// End cursor of the per-appdomain exit list. _initatexit_app_domain sets it equal to the begin
    /// pointer, so a freshly built list holds no entries.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitend_app_domain;

    /// <summary>
    /// Raw value of a GCHandle, or null when no handle is stored. GetLockHandle turns it back into
    /// a GCHandle, and SetLockObject clears it before passing the new object to bxh.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe void* lockHandle;

    /// <summary>
    /// Counts outstanding lock users. AddLockReference resets it to 0 when it creates a new lock
    /// object and then adds one, and RemoveLockReference calls bxj when it falls back to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int lockRefCount;

    /// <summary>
    /// Capacity of the per-appdomain exit list in entries. It is set to 32 for a 256-byte block,
    /// which gives each entry 8 bytes.
    /// </summary>
    [FixedAddressValueType]
    internal static ulong __exit_list_size_app_domain;

    /// <summary>
    /// Start of the per-appdomain exit list, stored in the form EncodePointer returns. It has to go
    /// through DecodePointer before it can be dereferenced.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitbegin_app_domain;

    /// <summary>
    /// Reverses EncodePointer. The reliability contract declares that the call will not corrupt
    /// state, which allows it inside constrained execution regions.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint="DecodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public static extern unsafe void* DecodePointer(void* _Ptr);

    /// <summary>
    /// Returns an encoded form of _Ptr that cannot be used as an address until DecodePointer
    /// restores it. The exit-list setup methods store their block pointers this way.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint="EncodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public static extern unsafe void* EncodePointer(void* _Ptr);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void _invalid_parameter_noinfo_noreturn();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int __CxxQueryExceptionSize();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int __CxxDetectRethrow(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void __CxxUnregisterExceptionObject(void* p0, int p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void delete(void* p0, ulong p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void delete(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void __std_exception_copy(__std_exception_data* p0, __std_exception_data* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ThrowLengthError(sbyte* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ThrowOutOfRange(sbyte* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowBadAlloc();

    /// <summary>
    /// Allocates the given number of bytes. The factories test the result for null before they
    /// construct into it, and a null result makes them return null.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* @new(ulong p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int __CxxRegisterExceptionObject(void* p0, void* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* memmove(void* p0, void* p1, ulong p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void DeleteArray(void* p0, ulong p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void DeleteArray(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void __std_exception_destroy(__std_exception_data* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* NewArray(ulong p0);

    /// <summary>
    /// Ordered read of an AtomicPointer. NoBarrierLoad is the plain-field counterpart and gives no
    /// ordering.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* AcquireLoad(leveldb.port.AtomicPointer* p0);

    /// <summary>
    /// Ordered write of an AtomicPointer. ConstructAtomicPointer uses it for the initial value,
    /// while NoBarrierStore writes the field without any barrier.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void ReleaseStore(leveldb.port.AtomicPointer* p0, void* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* CreateSemaphoreA(_SECURITY_ATTRIBUTES* p0, int p1, int p2, sbyte* p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int CloseHandle(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe uint WaitForSingleObject(void* p0, uint p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int ReleaseSemaphore(void* p0, int p1, int* p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* malloc(ulong p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void free(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ulong GetLocaleId(std.locale.id* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CodecvtAlwaysNoconv(std.codecvt_base* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool IosBaseQuery(std.ios_base* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.bt* OstreamFlush(std.bt* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.bt* OstreamWrite(std.bt* p0, sbyte* p1, long p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void DestroyOstream(std.bt* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void DestroyStreamBuffer(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void DestroyIos(std.bv* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CodecvtIn(std.bs* p0, _Mbstatet* p1, sbyte* p2, sbyte* p3, sbyte** p4, sbyte* p5, sbyte* p6, sbyte** p7);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CodecvtOut(std.bs* p0, _Mbstatet* p1, sbyte* p2, sbyte* p3, sbyte** p4, sbyte* p5, sbyte* p6, sbyte** p7);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.bt* ConstructOstream(std.bt* p0, std.bu* p1, [MarshalAs(UnmanagedType.U1)] bool p2, int p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer0(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer1(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer2(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer3(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer4(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer5(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer6(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StreamBufferPointer7(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.bv* ConstructIos(std.bv* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void IosClear(std.bv* p0, int p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CodecvtUnshift(std.bs* p0, _Mbstatet* p1, sbyte* p2, sbyte* p3, sbyte** p4);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StreamBufferInit(std.bu* p0, sbyte** p1, sbyte** p2, int* p3, sbyte** p4, sbyte** p5, int* p6);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StreamBufferInit(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StreamBufferSetGet(std.bu* p0, sbyte* p1, sbyte* p2, sbyte* p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.locale* StreamBufferGetLocale(std.bu* p0, std.locale* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.bu* ConstructStreamBuffer(std.bu* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void IosSetState(std.bv* p0, int p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ulong GetFacetCategory(std.locale.facet** p0, std.locale* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int _get_stream_buffer_pointers(_iobuf* p0, sbyte*** p1, sbyte*** p2, int** p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe sbyte* strerror(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int _fseeki64(_iobuf* p0, long p1, int p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int fsetpos(_iobuf* p0, long* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void GetSystemTimeAsFileTime(_FILETIME* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int strcat_s(sbyte* p0, ulong p1, sbyte* p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int feof(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int ungetc(int p0, _iobuf* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int setvbuf(_iobuf* p0, sbyte* p1, int p2, ulong p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int fgetpos(_iobuf* p0, long* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe ulong _fread_nolock(void* p0, ulong p1, ulong p2, _iobuf* p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int* _errno();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe ulong fwrite(void* p0, ulong p1, ulong p2, _iobuf* p3);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int strcpy_s(sbyte* p0, ulong p1, sbyte* p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void _lock_file(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void _unlock_file(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern int _close(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void Sleep(uint p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _invalid_parameter_noinfo();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int fgetc(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int __std_type_info_compare(__std_type_info_data* p0, __std_type_info_data* p1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int _sopen_dispatch(sbyte* p0, int p1, int p2, int p3, int* p4, int p5);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    internal static extern unsafe int fseek(_iobuf* p0, int p1, int p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int ReleaseMutex(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int _read(int p0, void* p1, uint p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* CreateMutexA(_SECURITY_ATTRIBUTES* p0, int p1, sbyte* p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    internal static extern unsafe sbyte* SystemErrorMessage(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe _iobuf* OpenFileStream(sbyte* p0, int p1, int p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    internal static extern int MapWindowsError(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe uint FormatWindowsError(uint p0, sbyte* p1, uint p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ThrowRuntimeError(sbyte* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe std.locale._Locimp* InitLocaleImpl([MarshalAs(UnmanagedType.U1)] bool p0);

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.locale._Locimp* GetGlobalLocale();

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int _Equivalent(char* p0, char* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    internal static extern unsafe int _To_byte(char* p0, sbyte* p1);

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.experimental.filesystem.v1.file_type _Stat(char* p0, std.experimental.filesystem.v1.perms* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe char* _Read_dir(d.ia* p0, void* p1, std.experimental.filesystem.v1.file_type* p2);

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int _Make_dir(char* p0, char* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    internal static extern unsafe std.experimental.filesystem.v1.file_type _Lstat(char* p0, std.experimental.filesystem.v1.perms* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* _Open_dir(d.ia* p0, char* p1, int* p2, std.experimental.filesystem.v1.file_type* p3);

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void _Close_dir(void* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int _To_wide(sbyte* p0, char* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool _Remove_dir(char* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int _Rename(char* p0, char* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int _Unlink(char* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe ulong _File_size(char* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowCError(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowCppError(int p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void InitializeConditionVariable(_RTL_CONDITION_VARIABLE* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int fclose(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int fflush(_iobuf* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe _iobuf* __acrt_iob_func(uint p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void WakeConditionVariable(_RTL_CONDITION_VARIABLE* p0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe _iobuf* fopen(sbyte* p0, sbyte* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int fputc(int p0, _iobuf* p1);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern long _lseeki64(int p0, long p1, int p2);

    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void exit(int p0);

    /// <summary>
    /// Win32 wait on a condition variable. The caller must already have entered the critical
    /// section, which is released during the wait and entered again before the call returns.
    /// </summary>
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int SleepConditionVariableCS(_RTL_CONDITION_VARIABLE* p0, _RTL_CRITICAL_SECTION* p1, uint p2);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int WideCharToMultiByte(uint p0, uint p1, char* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

    /// <summary>
    /// CountWideChars calls this with a null output buffer and a size of 0, so it only measures the
    /// required length.
    /// </summary>
    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int MultiByteToWideChar(uint p0, uint p1, sbyte* p2, int p3, char* p4, int p5);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* _getFiberPtrId();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _cexit();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void abort();

    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void __security_init_cookie();

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    [DllImport("", CallingConvention=CallingConvention.Cdecl, SetLastError=true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void terminate();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool _Init_thread_wait(uint p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    internal static extern void _Init_thread_notify();

    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _Init_thread_unlock();

    [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _Init_thread_lock();

    /// <summary>
    /// Frees state_ with DeleteArray but leaves the field pointing at freed memory, so the Status
    /// must not be used again after this call.
    /// </summary>
    internal static unsafe void DestroyStatus(leveldb.Status* self)
    {
        DeleteArray(self->state_);
    }

    /// <summary>
    /// Replaces self's state_ with a copy of s's state_. The copy comes from bvh, and a null state
    /// on s leaves self with a null state.
    /// </summary>
    internal static unsafe void AssignStatus(leveldb.Status* self, leveldb.Status* s)
    {
        sbyte* copy;

        var state = self->state_;
        // Equal pointers cover self-assignment and two null states. Without this check the buffer
        // would be freed and then passed to bvh as the copy source.
        if (state != s->state_)
        {
            // The old buffer is released first. The new value is taken from s afterwards, so
            // freeing self's state cannot affect the source.
            DeleteArray(state);
            var source = s->state_;
            // A null source stays null and bvh is never called with it. For example, assigning an
            // OK status whose state_ is null to an error status frees the error text and leaves
            // state_ null.
            if (source == null)
            {
                copy = null;
            }
            else
            {
                copy = bvh(source);
            }
            self->state_ = copy;
        }
    }

    /// <summary>
    /// Casts the key pointer to std.bi* and runs ano with true and 0, which is the same call
    /// DestroyString makes.
    /// </summary>
    internal static unsafe void DestroyInternalKey(leveldb.InternalKey* self)
    {
        ano((std.bi*)self, true, 0L);
    }

    internal static unsafe void DestroyString(std.bi* self)
    {
        ano(self, true, 0L);
    }

    /// <summary>
    /// Move assignment runs ano on self and then aop with _Right. The self check matters because,
    /// if both pointers were equal, ano would run on the object that aop reads next.
    /// </summary>
    internal static unsafe std.bi* MoveAssignString(std.bi* self, std.bi* _Right)
    {
        if (self != _Right)
        {
            ano(self, true, 0L);
            aop(self, _Right);
        }
        return self;
    }

    /// <summary>
    /// Skips self-assignment. Otherwise it passes 0 and ulong.MaxValue to anl together with both
    /// objects, and it returns self so the result can be chained.
    /// </summary>
    internal static unsafe std.bi* CopyAssignString(std.bi* self, std.bi* _Right)
    {
        if (self != _Right)
        {
            anl(self, _Right, 0L, ulong.MaxValue);
        }
        return self;
    }

    /// <summary>
    /// Does nothing and frees nothing, so memory passed here remains owned by whoever allocated it.
    /// </summary>
    internal static unsafe void delete(void* memory, void* place)
    {
    }

    /// <summary>
    /// Empty. Destroying this object releases no resources.
    /// </summary>
    internal static unsafe void DestroyContainerBase(std._Container_base12* self)
    {
    }

    /// <summary>
    /// Empty, like DestroyContainerBase.
    /// </summary>
    internal static unsafe void DestroyIteratorBase(std._Iterator_base12* self)
    {
    }

    /// <summary>
    /// Runs bmt through a Comparator* view of the object, which is the same step
    /// DestroyKeyComparator uses.
    /// </summary>
    internal static unsafe void DestroyInternalKeyComparator(leveldb.InternalKeyComparator* self)
    {
        bmt((leveldb.Comparator*)self);
    }

    /// <summary>
    /// Runs bva through a FilterPolicy* view. DestroyBloomFilterPolicy calls the same routine.
    /// </summary>
    internal static unsafe void DestroyInternalFilterPolicy(leveldb.InternalFilterPolicy* self)
    {
        bva((leveldb.FilterPolicy*)self);
    }

    /// <summary>
    /// Unlocks mu_, so the mutex must be held by the current thread when the lock object is
    /// destroyed.
    /// </summary>
    internal static unsafe void DestroyMutexLock(leveldb.MutexLock* self)
    {
        Unlock(self->mu_);
    }

    /// <summary>
    /// Takes an untyped argument so it fits a void* callback shape, then treats it as a DBImpl* and
    /// hands it to aqm. Passing any other object is invalid.
    /// </summary>
    internal static unsafe void BackgroundWork(void* db)
    {
        aqm((leveldb.DBImpl*)db);
    }

    internal static unsafe void DestroyLogReporter(leveldb.ae.__l2.LogReporter* self)
    {
        awv((leveldb.log.Reader.Reporter*)self);
    }

    /// <summary>
    /// Empty. No resources are released.
    /// </summary>
    internal static unsafe void DestroyEm(std.em* self)
    {
    }

    /// <summary>
    /// Copies only _Mysize into result and leaves every other field of result as it was. It returns
    /// result so the call can be nested.
    /// </summary>
    internal static unsafe std.dy* CopyHeadEo(std.eo* source, std.dy* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    /// <summary>
    /// Forwards to asu. DestroyEp, DestroyEq, DestroyBm, DestroyBo and DestroyDt follow the same
    /// one-call pattern with their own routines.
    /// </summary>
    internal static unsafe void DestroyEo(std.eo* self)
    {
        asu(self);
    }

    internal static unsafe void DestroyEp(std.ep* self)
    {
        asw(self);
    }

    internal static unsafe void DestroyEq(std.eq* self)
    {
        asy(self);
    }

    internal static unsafe void DestroyBm(std.bm* self)
    {
        ata(self);
    }

    internal static unsafe void DestroyBo(std.bo* self)
    {
        ate(self);
    }

    /// <summary>
    /// Copies only _Mysize from source into result, the same as CopyHeadEo.
    /// </summary>
    internal static unsafe std.ei* CopyHeadEj(std.ej* source, std.ei* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    internal static unsafe void DestroyDt(std.dt* self)
    {
        atm(self);
    }

    /// <summary>
    /// Passes _Myfirst with 1 and 48 to amr. _Myfirst keeps its value afterwards, so self must not
    /// be released a second time.
    /// </summary>
    internal static unsafe void ReleaseBx(std.bx* self)
    {
        amr(self->_Myfirst, 1uL, 48uL);
    }

    /// <summary>
    /// Same as ReleaseBx, but with 40 as the third argument.
    /// </summary>
    internal static unsafe void ReleaseEy(std.ey* self)
    {
        amr(self->_Myfirst, 1uL, 40uL);
    }

    internal static unsafe void DestroyFe(std.fe* self)
    {
    }

    /// <summary>
    /// Copies only _Mysize. CopyHeadBnAlternate has an identical body.
    /// </summary>
    internal static unsafe std.bc* CopyHeadBn(std.bn* source, std.bc* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    /// <summary>
    /// Releases _Myfirst through amr with 1 and 16, then sets it to null so later code sees no
    /// buffer instead of a freed one.
    /// </summary>
    internal static unsafe void ReleaseFb(std.fb* self)
    {
        amr(self->_Myfirst, 1uL, 16uL);
        self->_Myfirst = null;
    }

    /// <summary>
    /// Sorts the three values in place into ascending order using plain integer comparison. For
    /// example, 5, 3, 1 first becomes 3, 5, 1. Since 1 is less than 5, the last two swap to give 3,
    /// 1, 5. Since 1 is also less than 3, the first two swap to give 1, 3, 5.
    /// </summary>
    internal static unsafe void SortThree(ulong* _First, ulong* _Mid, ulong* _Last, std.ek _Pred)
    {
        // First pass: makes *_First no greater than *_Mid.
        var mid = *_Mid;
        var first = *_First;
        if (mid < first)
        {
            *_Mid = first;
            *_First = mid;
        }
        // Second pass: moves a smaller last value down into the middle. It is then compared once
        // more with the first value.
        var last = *_Last;
        if (last < *_Mid)
        {
            *_Last = *_Mid;
            *_Mid = last;
            // *_First is read again because the first pass may have swapped it, and the displaced
            // value may need to move to the front. For 2, 4, 1 this gives 2, 1, 4 and then 1, 2,
            // 4.
            first = *_First;
            if (last < first)
            {
                *_Mid = first;
                *_First = last;
            }
        }
    }

    internal static unsafe leveldb.Iterator* NewDBIterator(leveldb.DBImpl* db, leveldb.Comparator* user_key_comparator, leveldb.Iterator* internal_iter, ulong sequence, uint seed)
    {
        leveldb.ab.DBIter* iterator;

        // Reserves 168 bytes up front. Construction happens inside that block, and the same count
        // is passed to delete if construction fails.
        var memory = (leveldb.ab.DBIter*)@new(168uL);
        // Set only after avp returns normally, so the finally block can tell a completed
        // construction from one that threw.
        var constructed = false;
        try
        {
            if (memory != null)
            {
                iterator = avp(memory, db, user_key_comparator, internal_iter, sequence, seed);
            }
            else
            {
                iterator = null;
            }
            constructed = true;
        }
        finally
        {
            // A throw from avp leaves the block allocated but not constructed. Deleting it here
            // stops the leak and lets the exception continue to the caller.
            if (!constructed)
            {
                delete(memory, 168uL);
            }
        }
        return (leveldb.Iterator*)iterator;
    }

    /// <summary>
    /// Empty. Destroying the writer releases nothing here.
    /// </summary>
    internal static unsafe void DestroyLogWriter(leveldb.log.Writer* self)
    {
    }

    /// <summary>
    /// Uses the same bmt step as DestroyInternalKeyComparator, through a Comparator* view.
    /// </summary>
    internal static unsafe void DestroyKeyComparator(leveldb.MemTable.KeyComparator* self)
    {
        bmt((leveldb.Comparator*)self);
    }

    internal static unsafe std.bc* CopyHeadBnAlternate(std.bn* source, std.bc* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    /// <summary>
    /// Runs awv through the Reporter* view, like the other LogReporter destructor.
    /// </summary>
    internal static unsafe void DestroyLogReporter(leveldb.ad.__l2.LogReporter* self)
    {
        awv((leveldb.log.Reader.Reporter*)self);
    }

    /// <summary>
    /// Copies only _Mysize. The overload below does the same for a different result type.
    /// </summary>
    internal static unsafe std.fy* CopyHeadEr(std.er* source, std.fy* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    internal static unsafe std.fx* CopyHeadEr(std.er* source, std.fx* result)
    {
        result->_Mysize = source->_Mysize;
        return result;
    }

    internal static unsafe void DestroyEr(std.er* self)
    {
        bcr(self);
    }

    /// <summary>
    /// Releases the node through amr with 1 and 40, and ignores the container argument.
    /// </summary>
    internal static unsafe void FreeNode(std.gh* self, std.gg* _Pnode)
    {
        amr(_Pnode, 1uL, 40uL);
    }

    /// <summary>
    /// Casts the batch to std.bi* and runs ano with true and 0, the same call DestroyInternalKey
    /// makes.
    /// </summary>
    internal static unsafe void DestroyWriteBatch(leveldb.WriteBatch* self)
    {
        ano((std.bi*)self, true, 0L);
    }

    internal static unsafe void DestroyGn(std.gn* self)
    {
        bew(self);
    }

    /// <summary>
    /// The critical section is deleted before the 40-byte block holding it is freed, because
    /// freeing first would leave DeleteCriticalSection working on released memory. The field is
    /// then set to null.
    /// </summary>
    internal static unsafe void DestroyMutex(leveldb.port.Mutex* self)
    {
        DeleteCriticalSection((_RTL_CRITICAL_SECTION*)self->mutex_);
        delete((void*)self->mutex_, 40uL);
        self->mutex_ = null;
    }

    /// <summary>
    /// Blocks until the critical section in mutex_ is entered. Unlock must later run on the same
    /// thread.
    /// </summary>
    internal static unsafe void Lock(leveldb.port.Mutex* self)
    {
        EnterCriticalSection((_RTL_CRITICAL_SECTION*)self->mutex_);
    }

    internal static unsafe void Unlock(leveldb.port.Mutex* self)
    {
        LeaveCriticalSection((_RTL_CRITICAL_SECTION*)self->mutex_);
    }

    /// <summary>
    /// Performs no check and returns immediately, so calling it does not confirm that the mutex is
    /// held.
    /// </summary>
    internal static unsafe void AssertHeld(leveldb.port.Mutex* self)
    {
    }

    /// <summary>
    /// Writes the initial value with ReleaseStore, so that value is published with ordering rather
    /// than as a plain store.
    /// </summary>
    internal static unsafe leveldb.port.AtomicPointer* ConstructAtomicPointer(leveldb.port.AtomicPointer* self, void* v)
    {
        ReleaseStore(self, v);
        return self;
    }

    /// <summary>
    /// Plain field read with no barrier. Ordering against other threads has to come from elsewhere,
    /// such as AcquireLoad or a held mutex.
    /// </summary>
    internal static unsafe void* NoBarrierLoad(leveldb.port.AtomicPointer* self)
    {
        return (void*)self->rep_;
    }

    /// <summary>
    /// Plain field write with no barrier, the counterpart to NoBarrierLoad.
    /// </summary>
    internal static unsafe void NoBarrierStore(leveldb.port.AtomicPointer* self, void* v)
    {
        self->rep_ = v;
    }

    internal static unsafe void DestroyBlockIter(leveldb.Block.Iter* self)
    {
        bgb(self);
    }

    /// <summary>
    /// Calls bfp with 0 before bgb. DestroyBlockIter calls bgb alone.
    /// </summary>
    internal static unsafe void DestroyBlockIterWithCleanup(leveldb.Block.Iter* self)
    {
        bfp(self, 0u);
        bgb(self);
    }

    internal static unsafe void DestroyGo(std.go* self)
    {
        bgm(self);
    }

    internal static unsafe void DestroyGp(std.gp* self)
    {
        bha(self);
    }

    /// <summary>
    /// Always reports false, so callers that check validity before reading a key or value never
    /// read from an empty iterator.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool EmptyIteratorValid(leveldb.o.EmptyIterator* self)
    {
        return false;
    }

    /// <summary>
    /// Seeking does nothing, so the iterator stays invalid. The other positioning methods below are
    /// no-ops for the same reason.
    /// </summary>
    internal static unsafe void EmptyIteratorSeek(leveldb.o.EmptyIterator* self, leveldb.Slice* target)
    {
    }

    internal static unsafe void EmptyIteratorSeekToFirst(leveldb.o.EmptyIterator* self)
    {
    }

    internal static unsafe void EmptyIteratorSeekToLast(leveldb.o.EmptyIterator* self)
    {
    }

    internal static unsafe void EmptyIteratorNext(leveldb.o.EmptyIterator* self)
    {
    }

    internal static unsafe void EmptyIteratorPrev(leveldb.o.EmptyIterator* self)
    {
    }

    /// <summary>
    /// Combines n child iterators under cmp. No children yields whatever bhz returns, and a single
    /// child is returned as it is with no wrapper.
    /// </summary>
    internal static unsafe leveldb.Iterator* NewMergingIterator(leveldb.Comparator* cmp, leveldb.Iterator** list, int n)
    {
        leveldb.u.MergingIterator* iterator;

        if (n == 0)
        {
            return bhz();
        }
        // With exactly one child the merge is skipped and list[0] is returned directly, so the
        // caller receives that iterator rather than a new object.
        if (n == 1)
        {
            return *list;
        }
        // Same allocate, construct and free-on-throw pattern as NewDBIterator, with 80 bytes.
        var memory = (leveldb.u.MergingIterator*)@new(80uL);
        var constructed = false;
        try
        {
            if (memory != null)
            {
                iterator = big(memory, cmp, list, n);
            }
            else
            {
                iterator = null;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete(memory, 80uL);
            }
        }
        return (leveldb.Iterator*)iterator;
    }

    /// <summary>
    /// A null rep_ means there is nothing to release. Otherwise biw runs on rep_ before its
    /// 152-byte block is freed.
    /// </summary>
    internal static unsafe void DestroyTable(leveldb.Table* self)
    {
        var rep = self->rep_;
        if (rep != null)
        {
            biw(rep);
            delete(rep, 152uL);
        }
    }

    /// <summary>
    /// Cleanup callback with two arguments that ignores the second. A non-null block runs bfn and
    /// then has its 24 bytes freed, while a null block is skipped.
    /// </summary>
    internal static unsafe void DeleteBlock(void* arg, void* ignored)
    {
        if (arg != null)
        {
            bfn((leveldb.Block*)arg);
            delete(arg, 24uL);
        }
    }

    /// <summary>
    /// Same release as DeleteBlock, but shaped to receive a key Slice and a value, and it frees the
    /// value.
    /// </summary>
    internal static unsafe void DeleteCachedBlock(leveldb.Slice* key, void* value)
    {
        if (value != null)
        {
            bfn((leveldb.Block*)value);
            delete(value, 24uL);
        }
    }

    internal static unsafe void DestroyBloomFilterPolicy(leveldb.aa.BloomFilterPolicy* self)
    {
        bva((leveldb.FilterPolicy*)self);
    }

    /// <summary>
    /// Passes bits_per_key unchanged to bkx. No range check happens here, and the 24-byte block is
    /// freed if construction throws.
    /// </summary>
    internal static unsafe leveldb.FilterPolicy* NewBloomFilterPolicy(int bits_per_key)
    {
        leveldb.aa.BloomFilterPolicy* policy;

        var memory = (leveldb.aa.BloomFilterPolicy*)@new(24uL);
        var constructed = false;
        try
        {
            if (memory != null)
            {
                policy = bkx(memory, bits_per_key);
            }
            else
            {
                policy = null;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete(memory, 24uL);
            }
        }
        return (leveldb.FilterPolicy*)policy;
    }

    internal static unsafe void DestroyCache(leveldb.Cache* self)
    {
    }

    /// <summary>
    /// Reinterprets the handle as an LRUHandle and reads its value, so the handle must have come
    /// from this cache.
    /// </summary>
    internal static unsafe void* CacheValue(leveldb.r.ShardedLRUCache* self, leveldb.Cache.Handle* handle)
    {
        return ((leveldb.r.LRUHandle*)handle)->value;
    }

    /// <summary>
    /// Passes capacity unchanged to bls inside a 1824-byte block, using the same cleanup-on-throw
    /// pattern as the other factories.
    /// </summary>
    internal static unsafe leveldb.Cache* NewLRUCache(ulong capacity)
    {
        leveldb.r.ShardedLRUCache* cache;

        var memory = (leveldb.r.ShardedLRUCache*)@new(1824uL);
        var constructed = false;
        try
        {
            if (memory != null)
            {
                cache = bls(memory, capacity);
            }
            else
            {
                cache = null;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete(memory, 1824uL);
            }
        }
        return (leveldb.Cache*)cache;
    }

    /// <summary>
    /// Counts 7-bit groups. For example, 0 and 127 give 1. 128 gives 2. 300 becomes 2 after one
    /// shift, so it gives 2. 16384 becomes 128 and then 1, so it gives 3. The largest ulong gives
    /// 10.
    /// </summary>
    internal static int VarintLength(ulong v)
    {
        var len = 1;
        if (v >= 128uL)
        {
            do
            {
                v = v >> 7;
                len = len + 1;
            }
            while (v >= 128uL);
        }
        return len;
    }

    /// <summary>
    /// Returns whatever bjy gives for a and b. The comparator instance itself supplies no state.
    /// </summary>
    internal static unsafe int BytewiseCompare(leveldb.z.BytewiseComparatorImpl* c, leveldb.Slice* a, leveldb.Slice* b)
    {
        return bjy(a, b);
    }

    internal static void StaticInitStub()
    {
    }

    /// <summary>
    /// Returns null for every type_info, so no deleter is ever found through this control block.
    /// </summary>
    internal static unsafe void* GetDeleter(std._Ref_count_base* self, type_info* typeInfo)
    {
        return null;
    }

    /// <summary>
    /// Casts to std.br* and runs bth with true and 0. DestroyDirectoryEntry and DestroyWString make
    /// the same call.
    /// </summary>
    internal static unsafe void DestroyPath(std.experimental.filesystem.v1.path* self)
    {
        bth((std.br*)self, true, 0L);
    }

    internal static unsafe void DestroyDirectoryEntry(std.experimental.filesystem.v1.directory_entry* self)
    {
        bth((std.br*)self, true, 0L);
    }

    /// <summary>
    /// Integer division truncates. For example, 2500 becomes a 2 ms sleep, and any value from 0 to
    /// 999 becomes Sleep(0).
    /// </summary>
    internal static unsafe void SleepForMicroseconds(leveldb.l.PosixEnv* self, int micros)
    {
        Sleep((uint)(micros / 1000));
    }

    /// <summary>
    /// Casts the untyped argument to a PosixEnv* and runs bri, then returns 0 once bri returns.
    /// </summary>
    internal static unsafe uint BackgroundThreadEntry(void* arg)
    {
        bri((leveldb.l.PosixEnv*)arg);
        return 0u;
    }

    /// <summary>
    /// Skips self-assignment, then passes 0 and ulong.MaxValue to btj. This mirrors
    /// CopyAssignString.
    /// </summary>
    internal static unsafe std.br* CopyAssignWString(std.br* self, std.br* _Right)
    {
        if (self != _Right)
        {
            btj(self, _Right, 0L, ulong.MaxValue);
        }
        return self;
    }

    internal static unsafe void DestroyWString(std.br* self)
    {
        bth(self, true, 0L);
    }

    /// <summary>
    /// Runs bth on self before btl takes from _Right. The self check keeps bth from running on the
    /// object btl then reads.
    /// </summary>
    internal static unsafe std.br* MoveAssignWString(std.br* self, std.br* _Right)
    {
        if (self != _Right)
        {
            bth(self, true, 0L);
            btl(self, _Right);
        }
        return self;
    }

    internal static unsafe void DestroyHl(std.hl* self)
    {
    }

    /// <summary>
    /// A null _Ptr or a null stored handle skips _Close_dir. The 8-byte holder is passed to delete
    /// in every case.
    /// </summary>
    internal static unsafe void CloseDirectoryHandle(void** _Ptr)
    {
        if (_Ptr != null)
        {
            var handle = *_Ptr;
            if (handle != null)
            {
                _Close_dir(handle);
            }
        }
        delete(_Ptr, 8uL);
    }

    /// <summary>
    /// Same steps as CloseDirectoryHandle.
    /// </summary>
    internal static unsafe void CloseDirectoryIteratorHandle(void** _Ptr)
    {
        if (_Ptr != null)
        {
            var handle = *_Ptr;
            if (handle != null)
            {
                _Close_dir(handle);
            }
        }
        delete(_Ptr, 8uL);
    }

    internal static unsafe void DestroyHo(std.ho* self)
    {
    }

    /// <summary>
    /// Releases _Myfirst through amr with 1 and 16, then sets it to null, like ReleaseFb.
    /// </summary>
    internal static unsafe void ReleaseHn(std.hn* self)
    {
        amr(self->_Myfirst, 1uL, 16uL);
        self->_Myfirst = null;
    }

    internal static void StaticInitStub2()
    {
    }

    internal static void StaticInitStub3()
    {
    }

    /// <summary>
    /// Returns the wide-character count needed for _count input bytes, plus one for a terminator.
    /// It throws on oversized input or on a failed conversion.
    /// </summary>
    internal static unsafe ulong CountWideChars(sbyte* _str, ulong _count)
    {
        // MultiByteToWideChar takes an int length, so a count above int.MaxValue is rejected
        // before the cast could wrap it to a negative value.
        if (_count > 2147483647uL)
        {
            throw new ArgumentOutOfRangeException("Size of string exceeds INT_MAX.");
        }
        // A null output buffer with a size of 0 makes the call return only the required length and
        // write nothing.
        var length = (ulong)MultiByteToWideChar(3u, 0u, _str, (int)_count, null, 0);
        // A 0 result is treated as failure only when input was given. For _count 0 the check is
        // skipped and the method returns 1.
        if (length == 0uL && _count != 0uL)
        {
            throw new ArgumentException("Conversion from MultiByte to WideChar failed.  Please check the content of the string and/or locale settings.");
        }
        // The added 1 reserves the terminator slot. Five ASCII bytes, for example, give 5 wide
        // characters, so the method returns 6.
        return length + 1uL;
    }

    /// <summary>
    /// Hands gcHandleValue to DeleteArray.
    /// </summary>
    internal static unsafe void DestroyGcHandleBuffer(msclr.interop.details.ig* self)
    {
        DeleteArray((void*)self->gcHandleValue);
    }

    /// <summary>
    /// Keeps both the exception that made loading fail and the one thrown during cleanup, so
    /// neither is lost. nestedException may be null when the cleanup failure was not an Exception.
    /// </summary>
    internal static void ThrowNestedModuleLoadException(Exception innerException, Exception nestedException)
    {
        throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new ModuleLoadException(errorMessage);
    }

    internal static void ThrowModuleLoadException(string errorMessage, Exception innerException)
    {
        throw new ModuleLoadException(errorMessage, innerException);
    }

    /// <summary>
    /// Adds handler to the ModuleUninitializer list. RegisterUnloadEvents uses it to attach
    /// DomainUnload.
    /// </summary>
    internal static void RegisterModuleUninitializer(EventHandler handler)
    {
        ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// True only when the stored native DLL-main reason is greater than 1.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code()
    {
        return __scrt_native_dllmain_reason > 1u;
    }

    /// <summary>
    /// Keeps a boxed int.MaxValue alive up to this point and always returns 0, whatever cookie is.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe int KeepAliveCallback(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// &amp;&amp; binds tighter than ||. The result is true when bvz() holds and all is false, or
    /// when bwa() holds, alr is false and the native startup state is still uninitialized.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    [SecuritySafeCritical]
    internal static bool NeedsModuleInitialization()
    {
        return bvz() && !all || bwa() && !alr && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized;
    }

    /// <summary>
    /// Reports alj, not moduleInitialized.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsModuleInitialized()
    {
        return alj;
    }

    /// <summary>
    /// The Reset methods below return each lifecycle field to its starting value, 0, false or
    /// NotStarted.
    /// </summary>
    internal static void ResetModuleInitialized()
    {
        moduleInitialized = 0;
    }

    internal static void ResetUninitializeStarted()
    {
        uninitializeStarted = 0;
    }

    internal static void ResetStartupFlag()
    {
        startupFlag = false;
    }

    internal static void ResetVtablesProgress()
    {
        vtablesProgress = g.Progress.NotStarted;
    }

    internal static void ResetNativeProgress()
    {
        nativeProgress = g.Progress.NotStarted;
    }

    internal static void ResetPerProcessProgress()
    {
        perProcessProgress = g.Progress.NotStarted;
    }

    internal static void ResetPerAppDomainProgress()
    {
        perAppDomainProgress = g.Progress.NotStarted;
    }

    /// <summary>
    /// Records the failure message before bwd runs, so a throw from bwd is reported with this text.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe void InitializeDefaultAppDomain(g.LanguageSupport* self)
    {
        SetHandleString((ih*)self, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        bwd();
    }

    /// <summary>
    /// Records the failure message first, then attaches DomainUnload so teardown runs when the
    /// module is uninitialized.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void RegisterUnloadEvents(g.LanguageSupport* self)
    {
        SetHandleString((ih*)self, "The C++ module failed to load during registration for the unload events.\n");
        RegisterModuleUninitializer(new EventHandler(DomainUnload));
    }

    [SecurityCritical]
    internal static void RunAppExitCallbacks()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Runs _exit_callback and clears all. When alo is set, it also runs _cexit, returns the native
    /// startup state to uninitialized and clears alo. alr is cleared in every case, and the method
    /// always returns 0.
    /// </summary>
    [SecurityCritical]
    internal static unsafe int NativeExitCallback(void* cookie)
    {
        _exit_callback();
        all = false;
        // The native runtime is shut down only when alo says this module was responsible for it.
        // Resetting the state afterwards lets NeedsModuleInitialization see it as uninitialized
        // again.
        if (alo)
        {
            _cexit();
            __scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
            alo = false;
        }
        alr = false;
        return 0;
    }

    /// <summary>
    /// Runs teardown at most once, and only for a module whose moduleInitialized is nonzero.
    /// </summary>
    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    internal static void DomainUnload(object sender, EventArgs e)
    {
        // Only the caller that swaps 0 to 1 continues. A second unload event finds 1 and returns
        // without touching alm a second time.
        if (moduleInitialized != 0 && Interlocked.Exchange(ref uninitializeStarted, 1) == 0)
        {
            // The decrement is read before the callbacks run, so bwu is decided by this caller's
            // own reference. Only the caller that brings alm to 0 runs bwu.
            var lastReference = Interlocked.Decrement(ref alm) == 0;
            RunAppExitCallbacks();
            if (lastReference)
            {
                bwu();
            }
        }
    }

    /// <summary>
    /// Undoes the reference InitializeModule took when loading failed, using the same decrement,
    /// callbacks and bwu sequence as DomainUnload.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static unsafe void CleanupModule(g.LanguageSupport* self, Exception innerException)
    {
        // Any failure in this cleanup is rethrown as a nested load exception carrying
        // innerException, so the original load failure stays visible.
        try
        {
            var lastReference = Interlocked.Decrement(ref alm) == 0;
            RunAppExitCallbacks();
            if (lastReference)
            {
                bwu();
            }
        }
        catch (Exception nestedException)
        {
            // Exception-typed failures keep their object. The following catch covers throws that
            // are not Exception, so it passes null.
            ThrowNestedModuleLoadException(innerException, nestedException);
        }
        catch
        {
            ThrowNestedModuleLoadException(innerException, null);
        }
    }

    /// <summary>
    /// Allocates the GCHandle that later holds the current failure message. DestroyLanguageSupport
    /// frees it.
    /// </summary>
    [SecurityCritical]
    internal static unsafe g.LanguageSupport* ConstructLanguageSupport(g.LanguageSupport* self)
    {
        AllocHandle((ih*)self);
        return self;
    }

    [SecurityCritical]
    internal static unsafe void DestroyLanguageSupport(g.LanguageSupport* self)
    {
        FreeHandle((ih*)self);
    }

    /// <summary>
    /// Takes a module reference, then runs bwr. Any failure undoes the reference and is rethrown as
    /// a load exception carrying the last message stored in the handle.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void InitializeModule(g.LanguageSupport* self)
    {
        // Records whether alm was incremented, so cleanup runs only when there is a reference to
        // give back.
        var referenceTaken = false;
        // Prepares a constrained region so the code in its finally block is compiled ahead of time
        // and cannot fail while being prepared partway through.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            // Default message. Steps inside bwr may replace it with a more specific one before
            // they fail.
            SetHandleString((ih*)self, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                // Incrementing inside a constrained finally ties the increment and the flag
                // together, so a failure cannot land between them and leave a reference that is
                // never released.
                Interlocked.Increment(ref alm);
                referenceTaken = true;
            }
            bwr(self);
        }
        catch (Exception exception)
        {
            // A failure before the increment has no reference to release, so CleanupModule is
            // skipped.
            if (referenceTaken)
            {
                CleanupModule(self, exception);
            }
            // Reads the message at the moment of failure. It reflects the last SetHandleString
            // call made before the throw.
            ThrowModuleLoadException(GetHandleString((ih*)self), exception);
        }
        catch
        {
            if (referenceTaken)
            {
                CleanupModule(self, null);
            }
            ThrowModuleLoadException(GetHandleString((ih*)self), null);
        }
    }

    /// <summary>
    /// Rebuilds the GCHandle from the stored raw value and returns its target as a string. The
    /// target must be a string or null, or the cast throws.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe string GetHandleString(ih* self)
    {
        var pointer = new IntPtr(self->gcHandleValue);
        var handle = (GCHandle)pointer;
        return (string)handle.Target;
    }

    /// <summary>
    /// Replaces the target of the existing handle and allocates no new handle, then returns self.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe ih* SetHandleString(ih* self, string t)
    {
        var pointer = new IntPtr(self->gcHandleValue);
        var handle = (GCHandle)pointer;
        handle.Target = t;
        return self;
    }

    /// <summary>
    /// Frees the handle and sets the stored value to null, which keeps the freed handle value out
    /// of the field.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void FreeHandle(ih* self)
    {
        var pointer = new IntPtr(self->gcHandleValue);
        var handle = (GCHandle)pointer;
        handle.Free();
        self->gcHandleValue = null;
    }

    /// <summary>
    /// Allocates a handle whose target is null. The string is set later through SetHandleString.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe ih* AllocHandle(ih* self)
    {
        var pointer = (IntPtr)GCHandle.Alloc(null);
        self->gcHandleValue = pointer.ToPointer();
        return self;
    }

    /// <summary>
    /// Returns the stored handle boxed as a ValueType, or null when lockHandle is null.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe ValueType GetLockHandle()
    {
        if (lockHandle != null)
        {
            var pointer = new IntPtr(lockHandle);
            return GCHandle.FromIntPtr(pointer);
        }
        return null;
    }

    /// <summary>
    /// Clears lockHandle before passing value to bxh.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void SetLockObject(object value)
    {
        lockHandle = null;
        bxh(value);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static bool LockExists()
    {
        return bxi() != null;
    }

    /// <summary>
    /// Creates a lock object on first use and restarts the count at 0 before adding this caller's
    /// reference. The first call therefore ends with lockRefCount at 1.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void AddLockReference()
    {
        if (!LockExists())
        {
            SetLockObject(new object());
            lockRefCount = 0;
        }
        lockRefCount = lockRefCount + 1;
    }

    /// <summary>
    /// The reference that brings the count to 0 triggers bxj. Each call has to match an earlier
    /// AddLockReference.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void RemoveLockReference()
    {
        lockRefCount = lockRefCount - 1;
        if (lockRefCount == 0)
        {
            bxj();
        }
    }

    /// <summary>
    /// Blocks on the object bxi returns. ExitLock must later run on the same thread with the same
    /// object.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void EnterLock()
    {
        Monitor.Enter(bxi());
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void ExitLock()
    {
        Monitor.Exit(bxi());
    }

    /// <summary>
    /// Returns false without blocking when no lock object exists. Otherwise it enters the lock and
    /// returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static bool TryEnterLock()
    {
        var entered = false;
        if (LockExists())
        {
            EnterLock();
            entered = true;
        }
        return entered;
    }

    /// <summary>
    /// Exits only when a lock object exists, and reports whether it did.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        var exited = false;
        if (LockExists())
        {
            ExitLock();
            exited = true;
        }
        return exited;
    }

    /// <summary>
    /// Always adds a reference, even when the result is false. ReleaseLock removes it again.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static bool EnsureLock()
    {
        AddLockReference();
        return LockExists();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ReleaseLock()
    {
        RemoveLockReference();
    }

    /// <summary>
    /// Builds the module exit list and returns 1 when the lock is available, or 0 without
    /// allocating when it is not.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe int _initatexit_m()
    {
        var result = 0;
        if (EnsureLock())
        {
            var memory = Marshal.AllocHGlobal(256);
            // The block address is stored in encoded form, and the end cursor amh starts equal to
            // it, so the list begins empty.
            amd = (delegate*<void>*)EncodePointer(memory.ToPointer());
            amh = amd;
            // 32 entries of 8 bytes each fill the 256-byte block from AllocHGlobal.
            ame = 32uL;
            result = 1;
        }
        return result;
    }

    /// <summary>
    /// Builds the per-appdomain exit list with the same 256-byte, 32-entry layout as _initatexit_m.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe int _initatexit_app_domain()
    {
        if (EnsureLock())
        {
            var memory = Marshal.AllocHGlobal(256);
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(memory.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32uL;
        }
        // Returns 1 even when EnsureLock fails and no list was allocated, so callers cannot use
        // the result to tell whether the list exists.
        return 1;
    }

    /// <summary>
    /// Passes the address of bxu to _atexit_m.
    /// </summary>
    internal static unsafe void RegisterExitFunction()
    {
        _atexit_m(&bxu);
    }

    /// <summary>
    /// Takes the module from the ThisModule type, so tokens are resolved against the module that
    /// holds this code.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle GetThisModuleHandle()
    {
        return typeof(ThisModule).Module.ModuleHandle;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
    {
        // The pointer's numeric value is used as a metadata token and resolved in this module. The
        // resulting entry point is returned as a function pointer.
        var functionPointer = GetThisModuleHandle().ResolveMethodHandle((int)(nint)methodToken).GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }
}
