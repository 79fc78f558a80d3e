using System.Runtime.InteropServices;

// Native layouts of the blocks that Module passes by pointer. INtime reads and writes them at fixed
// byte offsets, so each one follows those offsets exactly.

/// <summary>A port address: length at 0, port id at 2, up to 28 address bytes at 4 (32 bytes).</summary>
[StructLayout(LayoutKind.Sequential, Pack = 1)]
internal unsafe struct _GENADDR
{
	public byte byAddressLen;
	public byte byReserved;
	public ushort wPortId;
	public fixed byte Address[28];
}

/// <summary>Receive information: 84 bytes, followed by wControlLength bytes of control data.</summary>
[StructLayout(LayoutKind.Sequential, Pack = 1)]
internal unsafe struct _RECEIVEINFO
{
	public ushort wFlags;
	public ushort wStatus;
	public ushort wTransID;
	public uint dwDataSize;
	public fixed byte byReserved[6];
	public ushort hForwPort;
	public _GENADDR LocalAddress;
	public _GENADDR RemoteAddress;
	public ushort wControlLength;
}

/// <summary>Service attributes: opcode at 0, length at 2, the attribute bytes from 4 on.</summary>
[StructLayout(LayoutKind.Sequential, Pack = 1)]
internal unsafe struct _SERVICEATTRS
{
	public ushort wOpcode;
	public ushort wLength;
	public fixed byte Attributes[1];
}

[StructLayout(LayoutKind.Sequential, Pack = 1)]
internal struct _NTXEVENTINFO
{
	public uint dwNotifyType;
	public int hClient;
	public uint dwProcessId;
}

[StructLayout(LayoutKind.Sequential, Pack = 1)]
internal unsafe struct _PORTINFO
{
	public ushort wPortID;
	public byte byType;
	public ushort wNumTransactions;
	public ushort wControlMsgSize;
	public ushort hService;
	public ushort hSinkPort;
	public ushort hHeap;
	public ushort wFlags;
	public _GENADDR LocalAddress;
	public _GENADDR RemoteAddress;
	public fixed sbyte cName[32];
}
