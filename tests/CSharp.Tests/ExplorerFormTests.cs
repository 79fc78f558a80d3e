/*
 * Drives the connection tool's main window through its private members and checks what the tree
 * shows. The static constructor copies the sample registry tree into a fresh temporary store and
 * sets two environment variables, so every form created afterwards reads that copy. xUnit builds a
 * new instance for each test, so each test gets its own shown form, and construction waits until
 * the root has at least three children. Helpers reach private fields and handlers by reflection,
 * fake right-clicks, and write node keys into the shared store. The tests then wait for the form
 * to react to those keys.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Linq;
using System.Windows.Forms;
using Xunit;

// The Ntx Connection Tool's window over a copy of the sample registry store, with the native
// stand-ins for ntx, kernel32 and advapi32 (the tests run under Xvfb).
public class ExplorerFormTests : IDisposable
{
	/// <summary>
	/// Public is included so the same flags find a member whatever its access; Instance is
	/// required, or instance lookups return null.
	/// </summary>
	const BindingFlags Private = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
	/// <summary>
	/// The "N" format gives 32 hex digits with no dashes, so each run gets an unused folder; it is
	/// static, so all tests in the class share and change it.
	/// </summary>
	static readonly string store = Path.Combine(Path.GetTempPath(), "ntx-registry-" + Guid.NewGuid().ToString("N"));
	static readonly string nodesDir = Path.Combine(store, "LocalMachine", "software", "ixvito", "intime", "distributed system manager", "realtime nodes");

	/// <summary>
	/// The static constructor runs before the first instance's field initializers, so both
	/// variables are set before any explorerForm exists.
	/// </summary>
	static ExplorerFormTests()
	{
		// The five ".." steps climb from the test output folder to the repository's
		// stubs/registry, so this depends on how deep the build output sits.
		string sample = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "registry"));
		// Folders are created first so each File.Copy below has a target; Replace swaps the sample
		// prefix for the store path.
		foreach (string dir in Directory.GetDirectories(sample, "*", SearchOption.AllDirectories))
			Directory.CreateDirectory(dir.Replace(sample, store));
		foreach (string file in Directory.GetFiles(sample, "*", SearchOption.AllDirectories))
			File.Copy(file, file.Replace(sample, store));
		// Mono reads registry keys from this folder, so the form sees the copy rather than a real
		// registry.
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store);
		Environment.SetEnvironmentVariable("NTX_HOSTS", "127.0.0.1,127.0.0.2");
	}

	readonly explorerForm form = new explorerForm();
	readonly TreeView tree;

	public ExplorerFormTests()
	{
		// Set before Show.
		form.m_explorerForm = form;
		tree = (TreeView)Field("treeView");
		form.Show();
		// If the root never reaches three children within the timeout, the Pump assertion fails
		// the constructor, so every test in the class fails.
		Pump(() => Root.Nodes.Count >= 3);
	}

	public void Dispose()
	{
		// The Exit test has already disposed the form, and closing a disposed form would throw.
		if (!form.IsDisposed)
			form.Close();
	}

	/// <summary>
	/// GetField returns null for a wrong name, so the GetValue call then throws.
	/// </summary>
	object Field(string name) { return typeof(explorerForm).GetField(name, Private).GetValue(form); }
	void Call(string name, params object[] args) { typeof(explorerForm).GetMethod(name, Private).Invoke(form, args); }
	TreeNode Root { get { return tree.Nodes[0]; } }
	/// <summary>
	/// Searches only the root's direct children and returns the first text match, or null.
	/// </summary>
	TreeNode Node(string text) { foreach (TreeNode n in Root.Nodes) if (n.Text == text) return n; return null; }

	/// <summary>
	/// Polls every 20 ms for up to 10 seconds; DoEvents runs queued window messages on this thread.
	/// The final Assert turns a timeout into a test failure.
	/// </summary>
	static void Pump(Func<bool> done)
	{
		DateTime until = DateTime.Now.AddSeconds(10);
		while (!done() && DateTime.Now < until) { Application.DoEvents(); Thread.Sleep(20); }
		Assert.True(done());
	}

	/// <summary>
	/// Calls the form's handler directly with a right-button point 2 px inside the node's left edge
	/// at half its height, so the hit test lands on that node.
	/// </summary>
	void Click(TreeNode node)
	{
		Rectangle at = node.Bounds;
		Call("treeView_MouseDown", tree, new MouseEventArgs(MouseButtons.Right, 1, at.X + 2, at.Y + at.Height / 2, 0));
	}

	/// <summary>
	/// Zero Config is 1 only when an alternate name is given, and the hostname value is the key
	/// itself. For example, ("rtnode9", 1, "STRANGE") writes Passive Connect 1, Zero Config 0 and
	/// no Alternate Name.
	/// </summary>
	static void WriteNode(string key, int passive, string state, string alternate = null)
	{
		Directory.CreateDirectory(Path.Combine(nodesDir, key));
		File.WriteAllText(Path.Combine(nodesDir, key, "values.xml"),
			"<values><value name=\"Passive Connect\" type=\"int\">" + passive + "</value><value name=\"Zero Config\" type=\"int\">"
			+ (alternate == null ? 0 : 1) + "</value>" + (alternate == null ? "" : "<value name=\"Alternate Name\" type=\"string\">" + alternate + "</value>")
			+ "<value name=\"UDP/IP CIM Hostname\" type=\"string\">" + key + "</value><value name=\"Node State\" type=\"string\">" + state + "</value></values>");
	}

	/// <summary>
	/// Selects the node, then runs the menu's Popup handler as opening it would. Returns null
	/// unless exactly one item results.
	/// </summary>
	MenuItem PopupItem(TreeNode host)
	{
		Click(host);
		ContextMenu menu = (ContextMenu)Field("nodeMenu");
		Call("nodeMenu_Popup", menu, EventArgs.Empty);
		return menu.MenuItems.Count == 1 ? menu.MenuItems[0] : null;
	}

	[Fact]
	public void ShowsPassiveNodesWithTheirNamesAndIcons()
	{
		Assert.Equal(3, Root.Nodes.Count);
		Assert.Equal(4, Node("rtnode1").ImageIndex);
		Assert.Equal(0, Node("LabNode").ImageIndex);
		Assert.Equal(0, Node("rtnode3").ImageIndex);
		Assert.Null(Node("rtnode4"));
		Assert.Null(Node("zc-0001"));
	}

	[Fact]
	public void FollowsRegistryChangesAndRefreshes()
	{
		// This key has no Passive Connect value. The later count of three, taken while it still
		// exists, shows it is never listed.
		Directory.CreateDirectory(Path.Combine(nodesDir, "rtnode8"));
		File.WriteAllText(Path.Combine(nodesDir, "rtnode8", "values.xml"), "<values><value name=\"Node State\" type=\"string\">ACTIVE</value></values>");
		WriteNode("rtnode9", 1, "STRANGE");
		Pump(() => Node("rtnode9") != null);
		Assert.Equal(5, Node("rtnode9").ImageIndex);

		// With Passive Connect now 0, the watcher is expected to drop the node.
		WriteNode("rtnode9", 0, "ACTIVE");
		Pump(() => Node("rtnode9") == null);

		// Refresh must rebuild the nodes, so the same text maps to a new TreeNode object.
		TreeNode before = Node("rtnode1");
		((MenuItem)Field("fileMenuRefresh")).PerformClick();
		Assert.NotSame(before, Node("rtnode1"));
		before = Node("rtnode1");
		Root.Collapse();
		Root.Expand();
		Assert.NotSame(before, Node("rtnode1"));
		Assert.Equal(3, Root.Nodes.Count);
		// The store is shared by every test, so keys added here are removed.
		Directory.Delete(Path.Combine(nodesDir, "rtnode9"), true);
		Directory.Delete(Path.Combine(nodesDir, "rtnode8"), true);
	}

	[Fact]
	public void ExpandingANodeListsItsHostsOrNone()
	{
		TreeNode node = Node("rtnode1");
		node.Expand();
		Assert.Equal(2, node.Nodes.Count);
		Assert.All(node.Nodes.Cast<TreeNode>(), host => Assert.Equal(3, host.ImageIndex));

		TreeNode offline = Node("rtnode3");
		offline.Expand();
		Assert.Single(offline.Nodes);
		Assert.Equal("No Ntx Host Detected", offline.Nodes[0].Text);
		// The placeholder host gets no single menu item.
		Assert.Null(PopupItem(offline.Nodes[0]));
	}

	[Fact]
	public void ClickingThePlaceholderOfANodeNotYetListedIsHarmless()
	{
		// Delegates compare equal by target and method, so this removes the handler the form
		// attached; expanding then shows children that were never listed.
		tree.AfterExpand -= (TreeViewEventHandler)Delegate.CreateDelegate(typeof(TreeViewEventHandler), form, "treeView_AfterExpand");
		TreeNode node = Node("rtnode1");
		node.Expand();
		Assert.Null(PopupItem(node.Nodes[0]));
	}

	[Fact]
	public void ConnectsAndDisconnectsTheController()
	{
		TreeNode node = Node("LabNode");
		Click(Node("rtnode1"));
		node.Expand();
		TreeNode host = node.Nodes[0];
		// The single item connects host 0, so its next popup offers Disconnect.
		PopupItem(host).PerformClick();
		Assert.Equal("Disconnect", PopupItem(host).Text);
		host = node.Nodes[1];
		MenuItem connect = PopupItem(host);
		Assert.Equal("Connect", connect.Text);
		// Connecting host 1 must unhighlight host 0 and give it Connect again: one connected host
		// per node.
		connect.PerformClick();
		Assert.Equal(Color.PaleVioletRed, host.BackColor);
		Assert.NotEqual(Color.PaleVioletRed, node.Nodes[0].BackColor);
		Assert.Equal("Connect", PopupItem(node.Nodes[0]).Text);

		// Collapsing and expanding rebuilds the host nodes, so `host` is fetched again; the colour
		// must come back from state kept by the form.
		Click(node);
		node.Collapse();
		node.Expand();
		host = node.Nodes[1];
		Assert.Equal(Color.PaleVioletRed, host.BackColor);
		Assert.NotEqual(Color.PaleVioletRed, node.Nodes[0].BackColor);
		MenuItem disconnect = PopupItem(host);
		Assert.Equal("Disconnect", disconnect.Text);
		disconnect.PerformClick();
		Assert.NotEqual(Color.PaleVioletRed, host.BackColor);
		Assert.Equal("Connect", PopupItem(host).Text);

		Click(node);
		node.Collapse();
		node.Expand();
		Assert.Equal("Connect", PopupItem(node.Nodes[1]).Text);
	}

	[Fact]
	public void ExitClosesTheWindowAndEndsTheWatcher()
	{
		object watcherObject = Field("m_watcher");
		// GetField without flags finds only a public instance field named "thread".
		Thread watcher = (Thread)watcherObject.GetType().GetField("thread").GetValue(watcherObject);
		((MenuItem)Field("fileMenuExit")).PerformClick();
		Assert.True(form.IsDisposed);
		// The watcher thread must already be gone when PerformClick returns.
		Assert.False(watcher.IsAlive);
	}
}
