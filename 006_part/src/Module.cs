/*
 * Declares the managed entry points into the native library ntxdot.dll as static extern methods of
 * one internal class, so other code can reach ports, mailboxes, semaphores, processes, locations
 * and named handles. Each call goes straight into native code with the cdecl convention. Nothing
 * here holds state, checks arguments or converts results, so callers must pin buffers, build
 * null-terminated byte strings and read the returned statuses or handles themselves. Objects are
 * plain int handles whose creation and deletion the caller pairs explicitly, and failures come
 * back as return values rather than exceptions.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// The class has no instance members and every member is a static extern, so it serves only as a
/// container for calls; a new entry point should copy the full attribute block so its calling
/// convention and marshaling flags match the rest.
/// </summary>
internal class Module
{
	/// <summary>
	/// Every declaration repeats these flags. Cdecl makes the caller pop the arguments and must
	/// match how the native exports are built, or the stack is left unbalanced. PreserveSig hands
	/// back the native result unchanged instead of mapping it to an exception. SetLastError false
	/// means Marshal.GetLastWin32Error reflects nothing from these calls. CharSet.None behaves as
	/// Ansi, and with ExactSpelling false the runtime may also try the entry name with an A suffix.
	/// A missing library or entry throws DllNotFoundException or EntryPointNotFoundException on
	/// first call.
	/// </summary>
	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxAttachRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxAttachRtPort(int hPort, int hSinkPort);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxBindRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxBindRtPort(int hPort, _GENADDR* pAddress);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCancelRtTransaction", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxCancelRtTransaction(int hPort, ushort wTransId);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCatalogNtxHandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxCatalogNtxHandle(int hProcess, int hObject, sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxConnectRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxConnectRtPort(int hPort, _GENADDR* pAddress);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetLastRtError", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxGetLastRtError();

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCreateRtMailbox", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxCreateRtMailbox(int hLoc, uint dwFlags);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCreateRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ntxCreateRtPort(int hLoc, sbyte* pszServiceName, [MarshalAs(UnmanagedType.U2)] ushort wPortNumber, [MarshalAs(UnmanagedType.U2)] ushort wMaxTransactions, [MarshalAs(UnmanagedType.U2)] ushort wFlags, uint dwHeapSize);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCreateRtProcess", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ntxCreateRtProcess(int hLoc, sbyte* pszName, sbyte* pszArgs, void* pAttributes, uint dwFlags);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCreateRtSemaphore", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxCreateRtSemaphore(int hLoc, uint dwInitCount, uint dwMaxCount, uint dwFlags);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxDeleteRtMailbox", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxDeleteRtMailbox(int hMailbox);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxDeleteRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxDeleteRtPort(int hPort);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxDeleteRtSemaphore", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxDeleteRtSemaphore(int hSemaphore);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxDetachRtPort", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxDetachRtPort(int hPort);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetFirstLocation", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxGetFirstLocation();

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetLocationByName", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ntxGetLocationByName(sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetNameOfLocation", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern sbyte* ntxGetNameOfLocation(int hLoc);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetNextLocation", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxGetNextLocation(int hLoc);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRootRtProcess", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxGetRootRtProcess(int hLoc);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRtErrorName", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern sbyte* ntxGetRtErrorName(short status);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRtPortAttributes", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxGetRtPortAttributes(int hPort, _PORTINFO* pPortInfo);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRtServiceAttributes", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxGetRtServiceAttributes(int hPort, _SERVICEATTRS* pAttributes);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRtSize", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern uint ntxGetRtSize(int hObject);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetRtStatus", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxGetRtStatus(int hLoc);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxGetType", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U2)]
	public static extern ushort ntxGetType(int hObject);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxImportRthandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxImportRthandle(short incomingObject, int hObjectSource);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxLoadRtErrorStringA", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ntxLoadRtErrorStringA(short status, sbyte* pBuffer, int bufferLength);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxLookupNtxhandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ntxLookupNtxhandle(int hProcess, sbyte* pszName, uint dwMilliseconds);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxNotifyEvent", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxNotifyEvent(uint dwNotifyTypes, uint dwMilliseconds, _NTXEVENTINFO* pEventInfo);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxCopyRtData", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxCopyRtData(int hSrc, void* pSrc, int hDst, void* pDst, uint dwLength);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReceiveRtData", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ushort ntxReceiveRtData(int hMailbox, void* pBuffer, uint dwLength);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReceiveRtHandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int ntxReceiveRtHandle(int hMailbox, uint dwMilliseconds, ref int hResponse);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReleaseRtBuffer", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxReleaseRtBuffer(int hPort, void* pBuffer);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReceiveRtMessage", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern byte* ntxReceiveRtMessage(int hPort, uint dwMilliseconds, _RECEIVEINFO* pReceiveInfo);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReceiveRtReply", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern byte* ntxReceiveRtReply(int hPort, ushort wTransId, uint dwMilliseconds, _RECEIVEINFO* pReceiveInfo);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxRegisterDependency", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxRegisterDependency(sbyte* pszName, uint dwMilliseconds);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxRegisterSponsor", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxRegisterSponsor(sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxReleaseRtSemaphore", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxReleaseRtSemaphore(int hSemaphore, ushort wUnits);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxSendRtData", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxSendRtData(int hMailbox, void* pData, [MarshalAs(UnmanagedType.U2)] ushort wLength);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxSendRtHandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern short ntxSendRtHandle(int hMailbox, int hObject, int hResponse);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxSendRtMessage", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U2)]
	public unsafe static extern ushort ntxSendRtMessage(int hPort, _GENADDR* pAddress, byte* pControl, ushort wControlLength, byte* pData, uint dwDataLength, ushort wTransId);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxRequestRtBuffer", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern byte* ntxRequestRtBuffer(int hPort, uint dwSize);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxSendRtMessageRSVP", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U2)]
	public unsafe static extern ushort ntxSendRtMessageRSVP(int hPort, _GENADDR* pAddress, byte* pControl, ushort wControlLength, byte* pData, uint dwDataLength, byte* pReply, uint dwReplyLength, [MarshalAs(UnmanagedType.U2)] ushort wFlags);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxSetRtServiceAttributes", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxSetRtServiceAttributes(int hPort, _SERVICEATTRS* pAttributes);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxUncatalogNtxHandle", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxUncatalogNtxHandle(int hProcess, int hObject, sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxUnregisterDependency", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxUnregisterDependency(sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxUnregisterSponsor", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern short ntxUnregisterSponsor(sbyte* pszName);

	[DllImport("ntxdot.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.None, EntryPoint = "ntxWaitForRtSemaphore", ExactSpelling = false, PreserveSig = true, SetLastError = false)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U2)]
	public static extern ushort ntxWaitForRtSemaphore(int hSemaphore, ushort wUnits, uint dwMilliseconds);
}
