/*
 * Wraps native real-time calls on Module in static methods that turn native failure results into
 * an INtimeException carrying a short status. Calls that return a status throw on anything other
 * than E_OK, while calls that return a handle, size, type or pointer treat -1 or a null pointer as
 * failure and read the code from Module.ntxGetLastRtError. Strings are passed as ANSI copies in
 * unmanaged memory through GetUnmanagedString and FreeUnmanagedString, and byte buffers through
 * GetBytes and FreeBytes, which the callers release after the native call. Port addresses and
 * receive information are copied by hand between the managed structs and fixed-offset native
 * layouts, with CopyGenAddr handling each 32-byte address block. The small read and write helpers
 * pack and unpack little-endian integers in managed arrays.
 */
using System;
using System.Runtime.InteropServices;

//This module is the .NET wrapper around most of the commonly used NTX API calls.
public class INtimeException: Exception
{
	/// <summary>
	/// Native status code that caused the failure; compare it with the E_ constants in INtime, or
	/// pass it to ntxGetRtErrorName to get its name.
	/// </summary>
	public short status;
	public INtimeException( short s )
        {
        status = s;
        }
}
public class INtime
{

//---------------------------------------------------
//CONSTANTS, error conditions first
public const short E_OK	   = 0;	
public const short E_TIME	 = 1;	
public const short E_MEM	 = 2;		
public const short E_BUSY	 = 3;		
public const short E_LIMIT	= 4;	
public const short E_CONTEXT	= 5;		
public const short E_EXIST	 = 6;		
public const short E_STATE	   = 7;	
public const short E_SLOT	 = 12;	
public const short E_NTX_INTERNAL_ERROR  =	4097; //[0x1001]         
public const short E_NTX_COMM_FAILURE = 4098; //[0x1002]       
public const short E_NTX_DSM_INTERNAL_ERROR = 4100; //[0x1004]  
/// <summary>
/// Codes with the high bit set are written as negative shorts, for example 0x8002 is 32770, which
/// as a signed 16-bit value is 32770 - 65536 = -32766.
/// </summary>
public const short E_TYPE 	= -32766; //[0x8002]     
public const short E_PARAM = -32764; //[0x8004]      
public const short E_BAD_CALL = -32763; //[0x8005]     
public const short E_PROTECTION = -32755; //[0x800d]  
public const short E_BAD_ADDR	  = -32753; //[0x800f]   
public const short E_STRING = -32636; //[0x8084]       
public const short E_ALIGNMENT	     = -32527; //[0x80f1]
public const short E_LOCATION	 = 2288; //[0x8F0]

//=======================================================================
//                     protype-specific constants
//=======================================================================

//kernel objects
//-----------------------------------------------------------------------
public const  int NTX_NULL_NTXHANDLE =	0;   
/// <summary>
/// NTX_DATA_MAILBOX and NTX_PRIORITY_QUEUING are separate bits, and ntxCreateRtMailbox passes its
/// flags argument through as a uint, so they can be combined with bitwise or.
/// </summary>
public const int NTX_DATA_MAILBOX = 32; //[0x20]  
public const int NTX_PRIORITY_QUEUING = 1;    

public const short NTX_TYPE_RT_PROCESS = 1; 	
public const short NTX_TYPE_RT_THREAD = 2;	
public const short NTX_TYPE_MAILBOX = 3;	
public const short NTX_TYPE_RT_SEMAPHORE = 4;	
public const short NTX_TYPE_REGION = 5;		
public const short NTX_TYPE_RT_SHARED_MEMORY = 6;	
public const short NTX_TYPE_EXTENSION = 7;	
public const short NTX_TYPE_PORT = 9;		
public const short NTX_TYPE_POOL = 10;	
/// <summary>
/// NTX_TYPE_HEAP has the same value as NTX_TYPE_POOL, so a ntxGetType result of 10 matches both
/// constants.
/// </summary>
public const short NTX_TYPE_HEAP = 10;	
public const short NTX_TYPE_SERVICE = 11;	

//local locations
//-----------------------------------------------------------------------
public const  int NTX_LOCAL = 0;

public const int NTX_UNDEFINED_LOCATION = -1; 

//process attribute flags
//-----------------------------------------------------------------------
public const int NTX_PROC_DEBUG = 1;    
/// <summary>
/// The process flags are distinct bits (1, 2, 4, 8) and go into the flags argument of
/// ntxCreateRtProcess, which is passed as a uint.
/// </summary>
public const int NTX_PROC_EXECUTABLE_DS = 2; 
public const int NTX_PROC_SHOW_PROGRESS = 4;	
public const int NTX_PROC_WAIT_FOR_INIT = 8;	

//notification sponsor types
//-----------------------------------------------------------------------
public const int NTX_SPONSOR_NOTIFICATIONS = 1;
public const int NTX_CLIENT_NOTIFICATIONS = 2;	
/// <summary>
/// NTX_DEPENDENT_NOTIFICATIONS has the same value as NTX_CLIENT_NOTIFICATIONS, so a dwNotifyType of
/// 2 matches both.
/// </summary>
public const int NTX_DEPENDENT_NOTIFICATIONS = 2;	
public const int NTX_SYSTEM_EVENT_NOTIFICATIONS = 4;    

//dependent notification client events
//-----------------------------------------------------------------------
public const int DEPENDENT_REGISTERED = 1;	
public const int DEPENDENT_UNREGISTERED = 2;	
public const int DEPENDENT_TERMINATED = 3;	

//notification sponsor events
//-----------------------------------------------------------------------
public const int SPONSOR_TERMINATED = 4;
/// <summary>
/// The event codes in the three notification groups don't overlap: 1 to 3 are dependent events, 4
/// and 5 are sponsor events, and 6 and 9 are system events.
/// </summary>
public const int SPONSOR_UNREGISTERED = 5;

//system event notification client events
//-----------------------------------------------------------------------
public const int RT_CLIENT_DOWN = 6;	
public const int RT_CLIENT_UP = 9;	

//port-specific constants
//-----------------------------------------------------------------------
public const int CREATE_UNBOUND = 4; //[0x04]       

/// <summary>
/// USE_RECEIVE_REPLY is 0, so it means the USE_RECEIVE bit is absent rather than being a bit of its
/// own.
/// </summary>
public const int USE_RECEIVE_REPLY = 0;	
public const int USE_RECEIVE = 256; //[0x100]

/// <summary>
/// The message kinds are the distinct bits 0x10, 0x20 and 0x40, with NORMAL_MESSAGE meaning none of
/// them is set, and they are tested against RECEIVEINFO.wFlags.
/// </summary>
public const int NORMAL_MESSAGE = 0;	//[0x0000]  	
public const int STATUS_MESSAGE = 16; //[0x0010]    	
public const int REQUEST_MESSAGE = 32; //[0x0020]    	
public const int RESPONSE_MESSAGE = 64; //[0x0040]

 

//=============================================================================
//hide explicit constructor the CLR compiler creates for static classes
private INtime(){}
//=============================================================================

//---------------------------------------------------
//STRUCTS

public struct GENADDR {
    public byte byAddressLen;   // The length of Address in bytes.
    public short wPortId;        // Destination port ID.
    /// <summary>
    /// The caller must allocate this array before a receive, because CopyGenAddr writes into it
    /// without creating it; at most 28 bytes are copied in either direction.
    /// </summary>
    public byte[] Address;      // The port address.
};

// Process attributes data structure, Page 337
public struct NTXPROCATTRIBS {
    public int dwPoolMin;        // Size of user pool segment (Kb).
    public int dwPoolMax;        // Size of user pool (Kb).
    public int dwVsegSize;       // Virtual segment size (Kb).
    public int dwObjDirSize;     // Max number of local objects within process.
};
//NOTIFY.H


//Notification event information data structure.
public struct NTXEVENTINFO {
   public int dwNotifyType;   // One of NTX_SPONSOR_NOTIFICATIONS, NTX_CLIENT_NOTIFICATIONS, NTX_DEPENDENT_NOTIFICATIONS, NTX_SYSTEM_EVENT_NOTIFICATIONS, NTX_LOCATION_EVENT_NOTIFICATIONS
   public int hClient;        // Handle to the client's remote process.
   public int dwProcessId;    // Process ID of the remote location for location event notificaitons; otherwise it is 0.
};

// Port information data structure, Page 287
public struct PORTINFO {
   public short wPortID;         // Unique port identifier.
   public byte  byType;           // NTX_OBJ_RTPORT or NTX_OBJ_RTSERVICE.
   public short wNumTransactions; // Maximum number of awaited transactions.
   public short wControlMsgSize;  // Maximum byte length of control message part.
   public short hService;         // Local handle of the service .
   public short hSinkPort;        // Local handle of the sink port.
   public short hHeap;            // Local handle of the allocated data heap.
   public short wFlags;           // One or more of the NTX_PRIORITY_QUEUING or NTX_DATA_MAILBOX.
   public GENADDR LocalAddress;   // Unique, system-wide, local port location.
   public GENADDR RemoteAddress;  // System-wide port location of the bound remote port.
	public string cName;				// Unique port or service name.
};

//Port receive data structure.
public struct RECEIVEINFO {
	public short wFlags;         // Message flags.
	public short wStatus;        // Status field in NTXRECEIVEINFO.
	/// <summary>
	/// Filled from an unsigned 16-bit native field, so it holds a value from 0 to 65535.
	/// </summary>
	public int wTransID;        // Transaction ID field in NTXRECEIVEINFO.
	/// <summary>
	/// The receive wrappers copy exactly this many bytes into the caller's data array.
	/// </summary>
	public int dwDataSize;      // Actual number of bytes transferred into user data buffer.
	public short hForwPort;      // Handle to the first port a response was forwarded to.
	public GENADDR LocalAddress; // Local port address.
	public GENADDR RemoteAddress;// Remote port address.
	/// <summary>
	/// The caller sets this to the size of its control buffer before a receive, and the receive
	/// then overwrites it with the length the native call reports.
	/// </summary>
	public short wControlLength; // Length of control message.

};


//=============================================================================
//HELPER FUNCTIONS

static unsafe void CopyGenAddr( byte* _pDst, ref GENADDR pSrc )
	{
		// Native address block layout: byte 0 holds the length, bytes 2-3 the port id and bytes
		// 4-31 the address, so the block is 32 bytes and the address copy is capped at 28.
		int i;
		byte bCopy = pSrc.byAddressLen;
		_pDst[0] = bCopy;
		int nCopy = bCopy;

		((short*)_pDst)[1] = pSrc.wPortId;

		// The cap keeps writes inside the 28-byte address area; a length of 40 is still stored in
		// byte 0, but only 28 bytes are copied, and pSrc.Address must have at least that many
		// elements.
		nCopy = Math.Min( nCopy, 28 );
		for (i = 0; i < nCopy; i++)
			_pDst[4 + i] = pSrc.Address[i];
	return;
}

/// <summary>
/// Reverse of the copy above, reading a 32-byte native block into a managed GENADDR; the reported
/// length is kept even when only 28 bytes are copied.
/// </summary>
static unsafe void CopyGenAddr( ref GENADDR pDst, byte* _pSrc )
	{
	pDst.byAddressLen = _pSrc[0];

	int nCopy = pDst.byAddressLen;

	// Reading index 1 of a short pointer means byte offset 2, which skips the byte after the
	// length.
	pDst.wPortId = ((short*)_pSrc)[1];

	nCopy = Math.Min( nCopy, 28 );
	for (int i = 0; i < nCopy; i++)
		pDst.Address[i] = _pSrc[4 + i];
	return;
}

//converts string into a c-string
static unsafe sbyte* GetUnmanagedString(string str)
{
	// StringToHGlobalAnsi returns a zero pointer for a null string, which some callers test for;
	// an allocation failure is reported as E_MEM instead of the library exception.
	try{
		return (sbyte*)Marshal.StringToHGlobalAnsi(str).ToPointer();
	}
	catch{
		throw new INtimeException( E_MEM );
	}
}

//frees resources of string converted to C-string
static unsafe void FreeUnmanagedString(sbyte* _psz)
{
	// The null check lets callers free the result for a null string without a special case.
	if (_psz != null)
		Marshal.FreeHGlobal( new IntPtr( _psz ) );
	return;
}

//allocates memory region
static unsafe byte* GetBytes( int wLen )
{
	try{
		// Any allocation failure is reported as E_MEM, the same as for strings.
		return (byte*)Marshal.AllocHGlobal( wLen ).ToPointer();
	}
	catch{
		throw new INtimeException( E_MEM );
	}
}

//frees memory region
static unsafe void FreeBytes( byte* _p)
{	
	Marshal.FreeHGlobal( new IntPtr( _p ) );
	return;
}

//===================================================
//RT Calls

//---------------------------------------------------
public static void ntxAttachRtPort(int hPort, int hSinkPort) {

	// Status-returning calls all follow one pattern: any result other than E_OK becomes an
	// exception carrying that code.
	short nStatus = Module.ntxAttachRtPort(hPort, hSinkPort);
	if (nStatus != E_OK) throw new INtimeException(nStatus);
}


//-----------------------------------------
public static void ntxCancelRtTransaction(int hPort, int TransId) {

	// Transaction ids are 16-bit on the native side, and the int is truncated, so 65537 arrives as
	// 1.
	short nStatus = Module.ntxCancelRtTransaction(hPort, (ushort)TransId);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}


//-----------------------------------------
public static unsafe void ntxCatalogNtxHandle(int hProcess, int hObject, string strName) {

	// A null strName gives a null pointer, which is reported as E_BAD_ADDR before any native call
	// is made.
	sbyte* _pszName = GetUnmanagedString( strName );
	if (_pszName == null)
		throw new INtimeException( E_BAD_ADDR );

	short nStatus = Module.ntxCatalogNtxHandle(hProcess, hObject, _pszName);
	// The string is freed before the status check, so the throw below does not leave it allocated.
	FreeUnmanagedString( _pszName );
	if (nStatus != E_OK)
		throw new INtimeException(nStatus);

}

//-----------------------------------------
public static int ntxCreateRtMailbox(int hLoc, int flags) {

	// Handle-returning calls mark failure with -1, and the wrapper then reads the reason from
	// ntxGetLastRtError immediately.
	int nHandle = Module.ntxCreateRtMailbox(hLoc, (uint)flags);
	if (-1 == nHandle) throw new INtimeException(Module.ntxGetLastRtError());

	return nHandle;
}

//-----------------------------------------
public static unsafe int ntxCreateRtPort(int hLoc, string strServiceName, short wPortNumber, short wMaxTransactions, short wFlags, int dwHeapSize) {

        int nHandle;

	// A null service name is not rejected here; the zero pointer goes straight to the native call.
	sbyte* _Psz = GetUnmanagedString( strServiceName );

	// The short arguments are reinterpreted as unsigned 16-bit values, so -1 arrives as 65535.
	nHandle = Module.ntxCreateRtPort( hLoc, _Psz, 
		(ushort)wPortNumber, (ushort)wMaxTransactions, (ushort)wFlags, (uint)dwHeapSize );
	FreeUnmanagedString( _Psz );
	if (-1 == nHandle) throw new INtimeException(Module.ntxGetLastRtError());

	return nHandle;
}

//-----------------------------------------
public static unsafe int ntxCreateRtProcess(int hLoc, string strName, 
									 string strArgs,    int flags) {

	int hProc;

	sbyte* _Psz1 = GetUnmanagedString( strName );
	sbyte* _Psz2 = GetUnmanagedString( strArgs );
	// The fourth argument is null, so this wrapper never supplies an NTXPROCATTRIBS block.
	hProc = Module.ntxCreateRtProcess(hLoc, _Psz1, _Psz2,
		null,	(uint)flags); 
	FreeUnmanagedString( _Psz1 );
	FreeUnmanagedString( _Psz2 );
	if (-1 == hProc) throw new INtimeException(Module.ntxGetLastRtError());

	return hProc;
}

//-----------------------------------------
public static int ntxCreateRtSemaphore(int hLoc, int dwInitCount, int dwMaxCount, int dwFlags) {

	int iStatus = Module.ntxCreateRtSemaphore(hLoc, (uint)dwInitCount,
	        (uint)dwMaxCount, (uint)dwFlags);
	if (-1 == iStatus) throw new INtimeException(Module.ntxGetLastRtError());

	return iStatus;
}

//-----------------------------------------
public static  void ntxDeleteRtMailbox(int hMailbox) {

	short nStatus = Module.ntxDeleteRtMailbox(hMailbox);
	if (nStatus != E_OK) {
		throw new INtimeException ( nStatus );	
	}

}

//-----------------------------------------
public static void ntxDeleteRtPort(int hPort) {

	short nStatus = Module.ntxDeleteRtPort(hPort);
	if (nStatus != E_OK)
		throw new INtimeException(nStatus);

}

//-----------------------------------------
public static void ntxDeleteRtSemaphore(int hSema) {

	short nStatus = Module.ntxDeleteRtSemaphore(hSema);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}

//-----------------------------------------
public static void ntxDetachRtPort(int hPort) {
 

	short nStatus = Module.ntxDetachRtPort(hPort);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}
//----------------------------------------
public static int ntxGetFirstLocation(){
	// Together with ntxGetNextLocation this walks the locations; the wrapper has no end value of
	// its own, so a -1 from either call is thrown as an exception.
	int iRet =Module.ntxGetFirstLocation();

	if(iRet==-1){
		throw new INtimeException(Module.ntxGetLastRtError());
	}
	return iRet;
}


//-----------------------------------------
public static unsafe int ntxGetLocationByName(string strName) {


	sbyte* _Psz = GetUnmanagedString( strName );

	int hLoc = Module.ntxGetLocationByName( _Psz );
	FreeUnmanagedString( _Psz );
	if (-1 == hLoc) throw new INtimeException(Module.ntxGetLastRtError());

	return hLoc;

}
//-----------------------------------------
public static unsafe string ntxGetNameOfLocation(int hLoc){

	// The returned pointer is owned by the native side and is not freed here; new string copies it
	// as an ANSI C string up to its first zero byte.
	sbyte* _psz = Module.ntxGetNameOfLocation(hLoc);
	
	
	if (_psz == null)
		throw new INtimeException(Module.ntxGetLastRtError());
	
	return new string(_psz);
}

//-----------------------------------------
public static int ntxGetNextLocation(int hLoc){
	int iRet=Module.ntxGetNextLocation(hLoc);

	if (-1 == iRet) throw new INtimeException(Module.ntxGetLastRtError());
	return iRet;
}

//-----------------------------------------
public static int ntxGetRootRtProcess(int hLoc){
	int iRet=Module.ntxGetRootRtProcess(hLoc);

	if (-1 == iRet) throw new INtimeException(Module.ntxGetLastRtError());

	return iRet;
}

//-----------------------------------------
public static unsafe string ntxGetRtErrorName(short Status) {
 
	sbyte* _Psz = Module.ntxGetRtErrorName(Status);
	if (_Psz == null) throw new INtimeException( Module.ntxGetLastRtError());
		
	return new string(_Psz);
}


//-----------------------------------------
public static unsafe void ntxGetRtServiceAttributes(int hPort, short wOpcode, 
													short wLen, byte [] aAttr) {
	// Native attribute block: opcode at bytes 0-1, length at 2-3 and data from byte 4, so a wLen
	// of 10 allocates 14 bytes.
	_SERVICEATTRS* _pSA = (_SERVICEATTRS*)GetBytes( wLen + 4 );
	byte* _pSABytes = (byte*)_pSA;
	*(ushort*)&_pSABytes[0] = (ushort)wOpcode;
	*(ushort*)&_pSABytes[2] = (ushort)wLen;

	short nStatus = Module.ntxGetRtServiceAttributes( hPort, _pSA );
	try{
		if (nStatus != E_OK)
			throw new INtimeException(nStatus);

		// The copy count is the length the native call wrote back at bytes 2-3, not wLen, so aAttr
		// must be large enough for that value.
		for (int k = 0; k < *(ushort*)&_pSABytes[2]; k++)
			aAttr[k] = _pSABytes[4 + k];
	}
	finally{
		// The block is freed in finally on both the error path and the success path.
		FreeBytes( _pSABytes );
	}
}

//-----------------------------------------
public static int ntxGetRtSize(int hObject) {

	int iSize = (int)Module.ntxGetRtSize(hObject);
	if (-1 == iSize) throw new INtimeException(Module.ntxGetLastRtError());

	return iSize;
}

//-----------------------------------------
public static void ntxGetRtStatus(int hLoc) {

	short nStatus = Module.ntxGetRtStatus(hLoc);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}

//-----------------------------------------
public static short ntxGetType(int hObj) {

	// The result is narrowed to short before the -1 test; compare it with the NTX_TYPE_ constants.
	short nType = (short)Module.ntxGetType(hObj);
	if (-1 == nType) throw new INtimeException(Module.ntxGetLastRtError());

	return nType;
}

//-----------------------------------------
public static int ntxImportRtHandle(short IncomingObject, int hObjectSource) {

	int hObjectDest = Module.ntxImportRthandle(IncomingObject, hObjectSource);
	if (-1 == hObjectDest) throw new INtimeException(Module.ntxGetLastRtError());

	return hObjectDest;
}

//-----------------------------------------
public static unsafe int ntxLookupNtxhandle(int hProc, string strName, int time) {

	sbyte* _Psz = GetUnmanagedString( strName );
	if (_Psz == null) 
		throw new INtimeException( E_BAD_ADDR );

	// The uint cast turns a negative time into a large unsigned value, so -1 is passed as
	// 0xFFFFFFFF.
	int handle = Module.ntxLookupNtxhandle( hProc, _Psz, (uint)time);
	FreeUnmanagedString( _Psz );
	if (-1 == handle) throw new INtimeException(Module.ntxGetLastRtError());

	return handle;
}



//-----------------------------------------
public static byte ntxReadRt1Byte(byte [] aSrc, int pSrc) {

	// These read helpers work on a managed array at index pSrc, not on native memory;
	// ntxReadRtBytes is the one that copies from a native object.
	return aSrc[pSrc];
}

//-----------------------------------------
public static short ntxReadRt2Bytes(byte [] aSrc, int pSrc) {

	// Little-endian order: the bytes 0x34 then 0x12 starting at pSrc give 0x1234.
	return (short)((aSrc[(pSrc+1)] << 8) |  aSrc[pSrc] );
}

//-----------------------------------------
public static int ntxReadRt4Bytes(byte [] aSrc, int pSrc) {

	// The bytes 78 56 34 12 give 0x12345678, and a top byte of 0x80 or more gives a negative int.
	return ((((aSrc[pSrc+3] << 8) | aSrc[pSrc+2]) << 8) |
	       aSrc[pSrc+1]) << 8 | aSrc[pSrc];
}

//-----------------------------------------
public static unsafe void ntxReadRtBytes(int hSrc,   int pSrc, 
							   byte[] pDst, int len) {


	// Data is copied from offset pSrc of object hSrc into a temporary unmanaged buffer and then
	// into pDst, which must hold len bytes; pSrc passes through a 32-bit unsigned cast to form the
	// address.
	byte* _Pb = GetBytes( len );
	short status = Module.ntxCopyRtData(hSrc, (void*)(uint)pSrc, NTX_LOCAL,_Pb, (uint)len);
	try{
		if (status != E_OK)
			throw new INtimeException (status);

		for (int i = 0; i < len;i++)
			pDst[i] = _Pb[i];
	}
	finally{
		FreeBytes( _Pb );
	}

}

//-----------------------------------------
public static unsafe void ntxReceiveRtMessage( int hPort,
		int dwMilliseconds,   ref RECEIVEINFO pReceiveInfo,   byte[] pControl,   byte[] pData)
{
	// wControlLength is an input here: its unsigned value sizes the control area, so the caller
	// sets it to pControl's capacity.
	int nControlMax = (ushort)pReceiveInfo.wControlLength;
	// 84 bytes of fixed fields come before the control data at offset 84, so a control length of
	// 16 makes a 100-byte block.
	_RECEIVEINFO* _pRI = (_RECEIVEINFO*)GetBytes( nControlMax + 84 );
	byte* _pRIBytes = (byte*)_pRI;
	*(ushort*)&_pRIBytes[82] = (ushort)nControlMax;

	// The message data comes back in a buffer owned by the native side, which must be returned
	// through ntxReleaseRtBuffer; the finally block does this.
	byte* _pB = Module.ntxReceiveRtMessage( hPort, (uint)dwMilliseconds, _pRI );
	try{
		// A pointer value of -1 marks failure, and _pB is set to null so that finally does not try
		// to release it.
		if ((IntPtr)_pB == new IntPtr(-1)) {
			_pB = null;
			throw new INtimeException(Module.ntxGetLastRtError());
		}

		// These offsets follow the native layout: flags at 0, status at 2, transaction id at 4,
		// data size at 6, forwarding port at 16, the two 32-byte addresses at 18 and 50, and the
		// control length at 82.
		pReceiveInfo.wFlags = (short)*(ushort*)&_pRIBytes[0];
		pReceiveInfo.wStatus = (short)*(ushort*)&_pRIBytes[2];
		pReceiveInfo.wTransID = *(ushort*)&_pRIBytes[4];
		pReceiveInfo.dwDataSize = *(int*)&_pRIBytes[6];
		pReceiveInfo.hForwPort = *(short*)&_pRIBytes[16];
		CopyGenAddr( ref pReceiveInfo.LocalAddress, &_pRIBytes[18] );
		CopyGenAddr( ref pReceiveInfo.RemoteAddress, &_pRIBytes[50] );
		pReceiveInfo.wControlLength = (short)*(ushort*)&_pRIBytes[82];

		// The copy is capped at the requested size, so a larger reported length never writes past
		// the block, while pReceiveInfo.wControlLength still shows the full reported value.
		int nControl = Math.Min( *(ushort*)&_pRIBytes[82], nControlMax );
		for (int i = 0; i < nControl; i++)
			pControl[i] = _pRIBytes[84 + i];

		// No cap is applied here, so pData must hold the full dwDataSize bytes.
		for (int j = 0; j < *(int*)&_pRIBytes[6]; j++)
			pData[j] = _pB[j];
	}
	finally{
		if (_pB != null) 
			Module.ntxReleaseRtBuffer( hPort, _pB );
		FreeBytes( _pRIBytes );
	}

	return;
}


//-----------------------------------------
public static unsafe void ntxReceiveRtReply( int hPort, int wTransId,
		int dwMilliseconds,   ref RECEIVEINFO pReceiveInfo,   byte[] pControl,   byte[] pData)
{
	// Same layout and buffer ownership as ntxReceiveRtMessage; the only difference is that
	// wTransId, narrowed to 16 bits, is passed to the native call.
	int nControlMax = (ushort)pReceiveInfo.wControlLength;
	_RECEIVEINFO* _pRI = (_RECEIVEINFO*)GetBytes( nControlMax + 85 );
	byte* _pRIBytes = (byte*)_pRI;
	*(ushort*)&_pRIBytes[82] = (ushort)nControlMax;

	byte* _pB = Module.ntxReceiveRtReply( hPort, (ushort)wTransId,(uint)dwMilliseconds, _pRI);
	try{
		if ((IntPtr)_pB == new IntPtr(-1)) {
			_pB = null;
			throw new INtimeException(Module.ntxGetLastRtError());
		}

		pReceiveInfo.wFlags = (short)*(ushort*)&_pRIBytes[0];
		pReceiveInfo.wStatus = (short)*(ushort*)&_pRIBytes[2];
		pReceiveInfo.wTransID = *(ushort*)&_pRIBytes[4];
		pReceiveInfo.dwDataSize = *(int*)&_pRIBytes[6];
		pReceiveInfo.hForwPort = *(short*)&_pRIBytes[16];
		CopyGenAddr( ref pReceiveInfo.LocalAddress, &_pRIBytes[18] );
		CopyGenAddr( ref pReceiveInfo.RemoteAddress, &_pRIBytes[50] );
		pReceiveInfo.wControlLength = (short)*(ushort*)&_pRIBytes[82];

		int nControl = Math.Min( *(ushort*)&_pRIBytes[82], nControlMax );
		for (int i = 0; i < nControl; i++)
			pControl[i] = _pRIBytes[84 + i];

		for (int j = 0; j < *(int*)&_pRIBytes[6]; j++)
			pData[j] = _pB[j];
	}
	finally{
		if (_pB != null) 
			Module.ntxReleaseRtBuffer( hPort, _pB );
		FreeBytes( _pRIBytes );
	}

	return;
}

//-----------------------------------------
public static unsafe void ntxRegisterDependency(string strName, int dwMilliseconds) {


	// A null name reaches the native call as a zero pointer, unlike the catalog calls, which
	// reject it first.
	sbyte* _Psz = GetUnmanagedString( strName );
	short nStatus = Module.ntxRegisterDependency( _Psz, (uint)dwMilliseconds );
	FreeUnmanagedString( _Psz );
	if (nStatus != E_OK) {
		throw new INtimeException( nStatus );		
	}

}

//-----------------------------------------
public static unsafe void ntxRegisterSponsor(string strName) {

	sbyte* _Psz = GetUnmanagedString( strName );
	short nStatus = Module.ntxRegisterSponsor( _Psz );
	FreeUnmanagedString( _Psz );
	if (nStatus != E_OK) {
		throw new INtimeException(nStatus);
	}


}

//-----------------------------------------
public static void ntxReleaseRtSemaphore(int hSemaphore, short wUnits) {

	// wUnits is reinterpreted as an unsigned 16-bit value.
	short nStatus = Module.ntxReleaseRtSemaphore(hSemaphore, (ushort)wUnits);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}


//-----------------------------------------
public static void ntxSendRtHandle(int hMbx, int hObject, int hResponse) {


	short nStatus = Module.ntxSendRtHandle(hMbx, hObject, hResponse);
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}

//-----------------------------------------
public static unsafe void ntxSetRtServiceAttributes(int hPort, short wOpcode, 
                                             short wLen, byte [] aAttr) {


	// The block is built as opcode, length, then wLen bytes taken from aAttr, so aAttr needs at
	// least wLen entries.
	_SERVICEATTRS* _pSA = (_SERVICEATTRS*)GetBytes( wLen + 4 );
	byte* _pSABytes = (byte*)_pSA;

	*(ushort*)(&_pSABytes[0]) = (ushort)wOpcode;
	*(ushort*)(&_pSABytes[2]) = (ushort)wLen;
	for (int i = 0; i < wLen; i++)
		_pSABytes[4 + i] = aAttr[i];
 
	short nStatus = Module.ntxSetRtServiceAttributes( hPort, _pSA );
	// The block is freed before the status check, so the throw leaves nothing allocated.
	FreeBytes( _pSABytes );
	if (nStatus != E_OK) throw new INtimeException(nStatus);

	return ;
}

//-----------------------------------------
public static unsafe void ntxUncatalogNtxHandle(int hProcess, int hObject, string strName) {

	// A null name is rejected with E_BAD_ADDR, the same as in ntxCatalogNtxHandle.
	sbyte* _pszName = GetUnmanagedString( strName );
	if (_pszName == null)
		throw new INtimeException( E_BAD_ADDR );
	short nStatus = Module.ntxUncatalogNtxHandle(hProcess, hObject, _pszName);
	FreeUnmanagedString( _pszName );
	if (nStatus != E_OK) throw new INtimeException(nStatus);

}

//-----------------------------------------

public static unsafe void ntxUnregisterDependency(string strName) {

	sbyte* _Psz = GetUnmanagedString( strName );
	short nStatus = Module.ntxUnregisterDependency( _Psz );
	FreeUnmanagedString( _Psz );
	if (nStatus != E_OK) throw new INtimeException(nStatus);


}

//-----------------------------------------
public static unsafe void ntxUnregisterSponsor(string strName) {

	sbyte* _Psz = GetUnmanagedString( strName );
	short nStatus = Module.ntxUnregisterSponsor( _Psz );
	FreeUnmanagedString( _Psz );
	if (nStatus != E_OK)
		throw new INtimeException(nStatus);

}


//-----------------------------------------
public static short ntxWaitForRtSemaphore(int hSemaphore, short wUnits, int dwMilliseconds) {

	// The result is narrowed to short and -1 is treated as failure; any other value is returned to
	// the caller.
	short nStatus =(short) Module.ntxWaitForRtSemaphore(hSemaphore, (ushort)wUnits, 
		(uint)dwMilliseconds);
	if (-1 == nStatus) throw new INtimeException(Module.ntxGetLastRtError());

	return nStatus;
}

//-----------------------------------------
public static void ntxWriteRt1Byte(byte pSrc, byte [] aDst, int pDst) {

	// The write helpers mirror the read helpers and store into a managed array in little-endian
	// order.
	aDst[pDst] = pSrc;

}

//-----------------------------------------
public static void ntxWriteRt2Bytes(short pSrc, byte [] aDst, int pDst) {

	aDst[pDst]     = (byte)pSrc;
	// 0x1234 stores 0x34 at pDst and 0x12 at pDst + 1.
	aDst[pDst + 1] = (byte)(pSrc >> 8);
}

//-----------------------------------------
public static void ntxWriteRt4Bytes(int pSrc, byte [] aDst, int pDst) {

	aDst[pDst]     = (byte)pSrc;
	aDst[pDst + 1] = (byte)(pSrc >> 8);
	aDst[pDst + 2] = (byte)(pSrc >> 16);
	// 0x12345678 stores 78, 56, 34, 12 from pDst onward; a right shift keeps the sign bits of a
	// negative int, but each byte cast drops them.
	aDst[pDst + 3] = (byte)(pSrc >> 24);
}

//-----------------------------------------
public static unsafe void ntxWriteRtBytes(byte[] pSrc, int hDst,  int pDst, int len) {

	// Mirror of ntxReadRtBytes: the first len bytes of pSrc are staged in unmanaged memory and
	// then copied from NTX_LOCAL to offset pDst of object hDst.
	byte* _Pb = GetBytes( len);
	for (int i = 0; i < len; i++)
		_Pb[i] = pSrc[i];

	short status = Module.ntxCopyRtData(NTX_LOCAL,  _Pb, hDst, 
				  (void*)(uint)pDst, (uint)len);

	// The buffer is freed before the status check, so a failed copy does not leave it allocated.
	FreeBytes( _Pb );
	if (status != E_OK)		
		throw new INtimeException( status);

}
}
