/*
 * Walks the INtime locations, then on the one named Local creates a process, catalogs a semaphore
 * and finds it again by name, writes to and reads back a memory object, and sends a message to a
 * port and receives it. At the end it shows the error name of a lookup that fails, then deletes
 * the port and the semaphore.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

// Runs the main jobs of the INtime wrapper against the node behind ntxdot.dll. Sending to a port
// and making a memory object are the RT side's part, which INtime doesn't wrap: they go through
// the entry points that the node stand-in (stubs/native/ntxdot.c) adds for that.
static class Program
{
	[DllImport("ntxdot.dll")] static extern int ntxCreateRtMemory(int hLoc, uint size);
	[DllImport("ntxdot.dll")] static extern unsafe ushort ntxSendRtMessage(int hPort, byte* addr, byte* control, ushort controlLen, byte* data, uint dataLen, ushort transId);

	static unsafe void Main(string[] args)
	{
		for (int loc = INtime.ntxGetFirstLocation(); loc != -1; )
		{
			Console.WriteLine("location " + INtime.ntxGetNameOfLocation(loc));
			// An INtimeException from ntxGetNextLocation ends the walk just as a returned -1 does.
			try { loc = INtime.ntxGetNextLocation(loc); } catch (INtimeException) { loc = -1; }
		}
		int local = INtime.ntxGetLocationByName("Local");
		int root = INtime.ntxGetRootRtProcess(local);
		// With no argument, the program's own assembly is the file the process is created from.
		string file = args.Length > 0 ? args[0] : typeof(Program).Assembly.Location;
		int proc = INtime.ntxCreateRtProcess(local, file, "", 0);
		Console.WriteLine("process from " + Path.GetFileName(file) + ", type " + INtime.ntxGetType(proc));

		int sem = INtime.ntxCreateRtSemaphore(local, 0, 2, 0);
		INtime.ntxCatalogNtxHandle(root, sem, "demo.sem");
		int found = INtime.ntxLookupNtxhandle(root, "demo.sem", 1000);
		// Two units are released, so the following wait for one, with a timeout of 0, does not
		// have to block.
		INtime.ntxReleaseRtSemaphore(found, 2);
		Console.WriteLine("semaphore units left after waiting for 1: " + INtime.ntxWaitForRtSemaphore(sem, 1, 0));

		int mem = ntxCreateRtMemory(local, 16);
		// Offset and count are both 4, so the bytes fill positions 4 to 7 of the 16-byte object,
		// and the read below takes that same range back.
		INtime.ntxWriteRtBytes(new byte[] { 1, 2, 3, 4 }, mem, 4, 4);
		byte[] back = new byte[4];
		INtime.ntxReadRtBytes(mem, 4, back, 4);
		Console.WriteLine("memory of " + INtime.ntxGetRtSize(mem) + " bytes holds " + INtime.ntxReadRt4Bytes(back, 0).ToString("x8"));

		int port = INtime.ntxCreateRtPort(local, "demo", 100, 4, 0, 0);
		byte* addr = stackalloc byte[32];
		// This follows the _GENADDR layout: the address length, 2, goes at byte 0, and port id 100
		// goes at byte 2, the same 100 the port was created with.
		addr[0] = 2; *(ushort*)&addr[2] = 100;
		byte* text = stackalloc byte[5];
		// The five ASCII bytes of "hello" are sent with no terminator, so the data length passed
		// is 5.
		for (int i = 0; i < 5; i++) text[i] = (byte)"hello"[i];
		ntxSendRtMessage(port, addr, null, 0, text, 5, 0);
		INtime.RECEIVEINFO info = new INtime.RECEIVEINFO();
		info.LocalAddress.Address = new byte[28];
		info.RemoteAddress.Address = new byte[28];
		byte[] data = new byte[64];
		INtime.ntxReceiveRtMessage(port, 1000, ref info, new byte[0], data);
		// dwDataSize from the receive information limits decoding to the bytes that actually
		// arrived, 5 here, out of the 64-byte buffer.
		Console.WriteLine("port received \"" + System.Text.Encoding.ASCII.GetString(data, 0, info.dwDataSize) + "\"");

		// The lookup waits 100 for a name that was never cataloged, so the INtimeException it
		// throws carries the status whose name is printed.
		try { INtime.ntxLookupNtxhandle(root, "nothing.here", 100); }
		catch (INtimeException e) { Console.WriteLine("lookup of a missing name: " + INtime.ntxGetRtErrorName(e.status)); }

		INtime.ntxDeleteRtPort(port);
		INtime.ntxDeleteRtSemaphore(sem);
	}
}
