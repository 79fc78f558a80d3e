/*
 * Checks the INtime wrapper's calls and the statuses of their failures. Every failure surfaces as
 * an INtimeException, and StatusOf returns its status code for comparison with the wrapper's named
 * constants. Three entry points of ntxdot.dll are declared here directly, for creating memory and
 * sending raw messages that the wrapper then reads. The local location and its root process are
 * looked up once, when the type initializes. Port ids come from a shared counter, so each port
 * test uses unused ids.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit;

// The INtime wrapper against the node stand-in (stubs/native/ntxdot.c).
public class INtimeTests
{
	/// <summary>
	/// Declared directly because the tests need raw pointers for sends and a way to create memory
	/// objects.
	/// </summary>
	[DllImport("ntxdot.dll")] static extern int ntxCreateRtMemory(int hLoc, uint size);
	[DllImport("ntxdot.dll")] static extern unsafe ushort ntxSendRtMessage(int hPort, byte* addr, byte* control, ushort controlLen, byte* data, uint dataLen, ushort transId);
	[DllImport("ntxdot.dll")] static extern unsafe ushort ntxSendRtMessageRSVP(int hPort, byte* addr, byte* control, ushort controlLen, byte* data, uint dataLen, byte* reply, uint replyLen, ushort flags);

	/// <summary>
	/// Static initializers run in order, so `local` exists before `root` uses it; if either throws,
	/// every test fails with a type initialization error.
	/// </summary>
	static int local = INtime.ntxGetLocationByName("Local");
	static int root = INtime.ntxGetRootRtProcess(local);
	/// <summary>
	/// Interlocked.Increment returns the new value, so the first port id is 201.
	/// </summary>
	static int nextPort = 200;

	/// <summary>
	/// Assert.Throws requires exactly INtimeException, not a subclass, and fails if the call
	/// returns normally.
	/// </summary>
	static short StatusOf(Action call)
	{
		return Assert.Throws<INtimeException>(call).status;
	}

	/// <summary>
	/// Builds a 32-byte address with byte 0 set to 2 and the target port in bytes 2–3 as a
	/// native-order ushort. It sends one control byte, 7, plus the ASCII text. Returns the call's
	/// ushort result, which the reply test uses as the transaction id.
	/// </summary>
	static unsafe ushort Send(int from, int toPort, string text, ushort transId = 0, bool rsvp = false)
	{
		byte* addr = stackalloc byte[32];
		addr[0] = 2; *(ushort*)&addr[2] = (ushort)toPort;
		byte[] bytes = System.Text.Encoding.ASCII.GetBytes(text);
		fixed (byte* data = bytes)
		{
			byte control = 7;
			// The RSVP path passes a null reply buffer of length 0.
			return rsvp ? ntxSendRtMessageRSVP(from, addr, &control, 1, data, (uint)bytes.Length, null, 0, 0)
			            : ntxSendRtMessage(from, addr, &control, 1, data, (uint)bytes.Length, transId);
		}
	}

	/// <summary>
	/// wControlLength goes in as the control buffer's capacity and comes back as the received
	/// length.
	/// </summary>
	static INtime.RECEIVEINFO NewInfo(short controlMax)
	{
		INtime.RECEIVEINFO info = new INtime.RECEIVEINFO();
		info.LocalAddress.Address = new byte[28];
		info.RemoteAddress.Address = new byte[28];
		info.wControlLength = controlMax;
		return info;
	}

	[Fact]
	public void LocationsAreWalkedFoundAndNamed()
	{
		int first = INtime.ntxGetFirstLocation();
		Assert.Equal("Local", INtime.ntxGetNameOfLocation(first));
		INtime.ntxGetRtStatus(first);
		// Only one location exists, so asking for the next one fails.
		Assert.Equal(INtime.E_LOCATION, StatusOf(() => INtime.ntxGetNextLocation(first)));
		Assert.Equal(INtime.E_LOCATION, StatusOf(() => INtime.ntxGetLocationByName("NoSuchNode")));
		Assert.Equal(INtime.E_LOCATION, StatusOf(() => INtime.ntxGetRtStatus(5)));
	}

	[Fact]
	public void ProcessIsCreatedFromAFileOnly()
	{
		// The test assembly's own path serves as an existing file; a missing path fails with
		// E_EXIST.
		int proc = INtime.ntxCreateRtProcess(local, typeof(INtimeTests).Assembly.Location, "-x", INtime.NTX_PROC_WAIT_FOR_INIT);
		Assert.Equal(INtime.NTX_TYPE_RT_PROCESS, INtime.ntxGetType(proc));
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxCreateRtProcess(local, "/no/such/file.rta", "", 0)));
	}

	[Fact]
	public void DirectoryCatalogsLooksUpWaitsAndUncatalogs()
	{
		int mbx = INtime.ntxCreateRtMailbox(local, INtime.NTX_DATA_MAILBOX);
		INtime.ntxCatalogNtxHandle(root, mbx, "dir.mbx");
		Assert.Equal(mbx, INtime.ntxLookupNtxhandle(root, "dir.mbx", 0));
		// Cataloguing a name that is already used fails with E_CONTEXT.
		Assert.Equal(INtime.E_CONTEXT, StatusOf(() => INtime.ntxCatalogNtxHandle(root, mbx, "dir.mbx")));
		// Only the low 16 bits are passed (0x00030007 would become 7), and the import must rebuild
		// the full handle.
		Assert.Equal(mbx, INtime.ntxImportRtHandle((short)(mbx & 0xFFFF), root));
		INtime.ntxUncatalogNtxHandle(root, mbx, "dir.mbx");
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxUncatalogNtxHandle(root, mbx, "dir.mbx")));
		INtime.ntxDeleteRtMailbox(mbx);
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxImportRtHandle((short)(mbx & 0xFFFF), root)));
	}

	[Fact]
	public void MailboxTakesHandlesAndIsDeleted()
	{
		int mbx = INtime.ntxCreateRtMailbox(local, 0);
		Assert.Equal(INtime.NTX_TYPE_MAILBOX, INtime.ntxGetType(mbx));
		// The null handle is accepted as the handle to send.
		INtime.ntxSendRtHandle(mbx, root, INtime.NTX_NULL_NTXHANDLE);
		INtime.ntxDeleteRtMailbox(mbx);
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxSendRtHandle(mbx, root, 0)));
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxGetType(mbx)));
	}

	[Fact]
	public void SemaphoreCountsUnitsWithinItsLimit()
	{
		int sem = INtime.ntxCreateRtSemaphore(local, 1, 3, INtime.NTX_PRIORITY_QUEUING);
		Assert.Equal(INtime.NTX_TYPE_RT_SEMAPHORE, INtime.ntxGetType(sem));
		// Starting at 1 unit, releasing 2 reaches the limit of 3, so one more fails with E_LIMIT.
		INtime.ntxReleaseRtSemaphore(sem, 2);
		Assert.Equal(INtime.E_LIMIT, StatusOf(() => INtime.ntxReleaseRtSemaphore(sem, 1)));
		// Taking 2 of 3 units leaves 1, which is returned; asking for 2 again then times out after
		// 50 ms.
		Assert.Equal(1, INtime.ntxWaitForRtSemaphore(sem, 2, 0));
		Assert.Equal(INtime.E_TIME, StatusOf(() => INtime.ntxWaitForRtSemaphore(sem, 2, 50)));
		INtime.ntxDeleteRtSemaphore(sem);
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxDeleteRtSemaphore(sem)));
		// An initial count of 4 above the limit of 3 is refused.
		Assert.Equal(INtime.E_LIMIT, StatusOf(() => INtime.ntxCreateRtSemaphore(local, 4, 3, 0)));
	}

	[Fact]
	public void PortReceivesMessagesAtItsSinkUntilDetached()
	{
		int id = Interlocked.Increment(ref nextPort);
		int port = INtime.ntxCreateRtPort(local, "svc", (short)id, 4, 0, 0);
		// An unnamed port with id 0 serves as the sink.
		int sink = INtime.ntxCreateRtPort(local, "", 0, 4, 0, 0);
		Assert.Equal(INtime.NTX_TYPE_PORT, INtime.ntxGetType(port));
		// While attached, messages sent to the port's id are queued at the sink.
		INtime.ntxAttachRtPort(port, sink);
		Send(sink, id, "to sink");
		INtime.RECEIVEINFO info = NewInfo(4);
		byte[] control = new byte[4], data = new byte[16];
		INtime.ntxReceiveRtMessage(sink, 1000, ref info, control, data);
		Assert.Equal("to sink", System.Text.Encoding.ASCII.GetString(data, 0, info.dwDataSize));
		// The capacity of 4 is replaced by the one byte actually received.
		Assert.Equal(1, info.wControlLength);
		Assert.Equal(7, control[0]);

		INtime.ntxDetachRtPort(port);
		// Detaching a port that is no longer attached fails with E_STATE.
		Assert.Equal(INtime.E_STATE, StatusOf(() => INtime.ntxDetachRtPort(port)));
		Send(sink, id, "direct");
		INtime.ntxReceiveRtMessage(port, 1000, ref info, control, data);
		Assert.Equal("direct", System.Text.Encoding.ASCII.GetString(data, 0, info.dwDataSize));
		// After detaching, the message lands on the port itself, addressed to its id.
		Assert.Equal((short)id, info.LocalAddress.wPortId);
		INtime.ntxDeleteRtPort(port);
		INtime.ntxDeleteRtPort(sink);
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxDeleteRtPort(port)));
	}

	[Fact]
	public void ReplyAnswersItsTransactionUntilCancelled()
	{
		int a = Interlocked.Increment(ref nextPort), b = Interlocked.Increment(ref nextPort);
		int client = INtime.ntxCreateRtPort(local, "client", (short)a, 4, 0, 0);
		int server = INtime.ntxCreateRtPort(local, "server", (short)b, 4, 0, 0);
		// The RSVP send returns the transaction id that the server sees and that the client waits
		// on.
		ushort trans = Send(client, b, "ask", rsvp: true);
		INtime.RECEIVEINFO info = NewInfo(0);
		byte[] data = new byte[16];
		INtime.ntxReceiveRtMessage(server, 1000, ref info, new byte[0], data);
		Assert.Equal(INtime.REQUEST_MESSAGE, info.wFlags);
		Assert.Equal(trans, info.wTransID);
		// The earlier receive overwrote the lengths, so a fresh info is used before each receive.
		info = NewInfo(0);
		// No reply has been sent yet, so a 20 ms wait fails with E_TIME.
		Assert.Equal(INtime.E_TIME, StatusOf(() => INtime.ntxReceiveRtReply(client, trans, 20, ref info, new byte[0], data)));
		// A plain send to the client's port carrying the transaction id arrives as the response.
		Send(server, a, "answer", trans);
		info = NewInfo(0);
		INtime.ntxReceiveRtReply(client, trans, 1000, ref info, new byte[0], data);
		Assert.Equal(INtime.RESPONSE_MESSAGE, info.wFlags);
		Assert.Equal("answer", System.Text.Encoding.ASCII.GetString(data, 0, info.dwDataSize));

		ushort second = Send(client, b, "again", rsvp: true);
		INtime.ntxCancelRtTransaction(client, second);
		// A transaction that was already cancelled no longer exists.
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxCancelRtTransaction(client, second)));
		INtime.ntxDeleteRtPort(client);
		INtime.ntxDeleteRtPort(server);
	}

	[Fact]
	public void ServiceAttributesAreSetAndRead()
	{
		int port = INtime.ntxCreateRtPort(local, "attrs", 0, 1, 0, 0);
		// Attribute 3 round-trips four bytes; reading attribute 2 instead fails with E_PARAM.
		INtime.ntxSetRtServiceAttributes(port, 3, 4, new byte[] { 9, 8, 7, 6 });
		byte[] back = new byte[4];
		INtime.ntxGetRtServiceAttributes(port, 3, 4, back);
		Assert.Equal(new byte[] { 9, 8, 7, 6 }, back);
		Assert.Equal(INtime.E_PARAM, StatusOf(() => INtime.ntxGetRtServiceAttributes(port, 2, 4, back)));
		INtime.ntxDeleteRtPort(port);
	}

	[Fact]
	public void ObjectInformationAndErrorNames()
	{
		int mem = ntxCreateRtMemory(local, 32);
		Assert.Equal(INtime.NTX_TYPE_RT_SHARED_MEMORY, INtime.ntxGetType(mem));
		Assert.Equal(32, INtime.ntxGetRtSize(mem));
		// The root process has no size, so it fails with E_TYPE.
		Assert.Equal(INtime.E_TYPE, StatusOf(() => INtime.ntxGetRtSize(root)));
		Assert.Equal("E_TIME", INtime.ntxGetRtErrorName(INtime.E_TIME));
		Assert.Equal(INtime.E_PARAM, StatusOf(() => INtime.ntxGetRtErrorName(12345)));
	}

	[Fact]
	public void MemoryIsWrittenAndReadWithinItsSize()
	{
		int mem = ntxCreateRtMemory(local, 8);
		byte[] buffer = new byte[8];
		// The helpers pack 2 + 4 + 1 bytes at offsets 0, 2 and 6, giving 7 bytes; these go to
		// offset 1, ending exactly at the size of 8.
		INtime.ntxWriteRt2Bytes(unchecked((short)0xBEEF), buffer, 0);
		INtime.ntxWriteRt4Bytes(0x12345678, buffer, 2);
		INtime.ntxWriteRt1Byte(0x9A, buffer, 6);
		INtime.ntxWriteRtBytes(buffer, mem, 1, 7);
		byte[] back = new byte[7];
		INtime.ntxReadRtBytes(mem, 1, back, 7);
		Assert.Equal(unchecked((short)0xBEEF), INtime.ntxReadRt2Bytes(back, 0));
		Assert.Equal(0x12345678, INtime.ntxReadRt4Bytes(back, 2));
		Assert.Equal(0x9A, INtime.ntxReadRt1Byte(back, 6));
		// Offset 4 plus 8 bytes reaches 12, and offset 2 plus 7 reaches 9; both pass the size of 8
		// and fail with E_BAD_ADDR.
		Assert.Equal(INtime.E_BAD_ADDR, StatusOf(() => INtime.ntxWriteRtBytes(buffer, mem, 4, 8)));
		Assert.Equal(INtime.E_BAD_ADDR, StatusOf(() => INtime.ntxReadRtBytes(mem, 2, back, 7)));
	}

	[Fact]
	public void SponsorsAndDependenciesRegisterOnce()
	{
		INtime.ntxRegisterSponsor("late.sponsor");
		// Each registration can be removed once; a second removal fails with E_EXIST.
		INtime.ntxRegisterDependency("late.sponsor", 0);
		INtime.ntxUnregisterDependency("late.sponsor");
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxUnregisterDependency("late.sponsor")));
		INtime.ntxUnregisterSponsor("late.sponsor");
		Assert.Equal(INtime.E_EXIST, StatusOf(() => INtime.ntxUnregisterSponsor("late.sponsor")));
	}
}
