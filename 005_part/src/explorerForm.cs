/*
 * Shows a Windows Forms tree of real-time nodes found in the registry and lets the user choose
 * which host controls each one through ntx calls. Load builds the root node and starts a
 * RegistryWatcher, whose thread fills m_nodeList under m_nodeListMutex and invokes explorerUpdate
 * on the UI thread to clear, refill and expand the tree. Expanding the root or choosing Refresh
 * runs the same rescan, while expanding a real-time node asks ntx for its controller and hosts. On
 * a right-click, mouse-down records the node, the popup offers Connect or Disconnect and stores
 * that choice in menuTag, and the click calls ntxSetRtNodeController.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Text;
using System.Threading;
using System.Net;
using System.Runtime.InteropServices;

public class explorerForm : System.Windows.Forms.Form {
        private System.Windows.Forms.TreeView treeView;
        private System.Windows.Forms.ContextMenu nodeMenu;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem fileMenu;
        private System.Windows.Forms.MenuItem fileMenuRefresh;
        private System.Windows.Forms.MenuItem fileMenuExit;
        private System.Windows.Forms.ImageList imageList1;

        /// <summary>
        /// Compared against ntx results: E_OK marks success, and an E_TIME answer to the controller
        /// query skips the host loop in treeView_AfterExpand.
        /// </summary>
        private const int E_OK = 0;
        private const int E_TIME = 1;
        private const string noHostString = "No Ntx Host Detected";

        /// <summary>
        /// Background of the host that is the current controller; every other host gets
        /// m_notControllerColor.
        /// </summary>
        private Color m_controllerColor = Color.PaleVioletRed;
        private Color m_notControllerColor = Color.White;

        private System.Windows.Forms.TreeNode m_mySelectedNode;
        private System.Windows.Forms.TreeNode m_rootNode;
        private RegistryWatcher m_watcher;
        /// <summary>
        /// Guards m_nodeList, which the watcher thread fills in Scan and the UI thread reads in
        /// treeViewPopulate.
        /// </summary>
        public Mutex m_nodeListMutex = new Mutex();
        public ArrayList m_nodeList = new ArrayList(); 
        private int m_xframeHeight;
        private int m_xframeWidth;
        /// <summary>
        /// True while a rescan redraws the tree, so the root's own AfterExpand does not start
        /// another scan.
        /// </summary>
        private bool m_isRefreshing;
        
        /// <summary>
        /// Created in Load and invoked by RegistryWatcher.Scan through m_explorerForm.Invoke.
        /// </summary>
        public explorerUpdateDelegate m_explorerUpdate;
        public explorerForm m_explorerForm;
        
        [DllImport("kernel32.dll")]
        private static extern IntPtr SetEvent(IntPtr eventAttributes);

        [DllImport("ntx.dll")]    
        private static extern int ntxGetRtNodeController( String rtNodeName, 
                                                          int NodeTag,  
                                                          [MarshalAs(UnmanagedType.LPStr)] System.Text.StringBuilder ntxNodeName,
                                                          int ntxNodeNameLen);

        [DllImport("ntx.dll")]    
        private static extern int ntxSetRtNodeController( String rtNodeName,  
                                                          String ntxNodename,  
                                                          [MarshalAs(UnmanagedType.LPStr)] System.Text.StringBuilder PreviousController,  
                                                          int PreviousControllerLen);

        [DllImport("ntx.dll")]    
        private static extern int ntxGetRtNodeByName( String rtNodeName,
                                                      [MarshalAs(UnmanagedType.LPStr)] System.Text.StringBuilder rtNodeAddr,
                                                      int rtNodeAddrLen);

        [DllImport("ntx.dll")]    
        private static extern int ntxGetRtNodeByAddr(String rtNodeAddr,
                                                     [MarshalAs(UnmanagedType.LPStr)] System.Text.StringBuilder rtNodeName,
                                                     int rtNodeNameLen);

        [DllImport("ntx.dll")]    
        private static extern int ntxRefreshRtNodeList();


        public void treeViewInit() {
            // Empties the root only; the root node itself stays in the tree.
            TreeNode child = m_rootNode.FirstNode;

            while(child != null) {
                //remember the node to delete, but don't delete yet,
                //so we can move on to the next node in the list
                TreeNode deleteMe = child;
                child = child.NextNode;
                deleteMe.Remove();                
            }       
        }

        /// <summary>
        /// Maps a Node State string to an image index. Example: "ACTIVE" gives 4 and "OFFLINE"
        /// gives 0, while any other text, or a null state when the registry value is missing, falls
        /// through to 5.
        /// </summary>
        private int getIconIdx(String state) {
          switch(state) {
            case "ACTIVE":
              return 4;
            case "CONFIG":
            case "OFFLINE":
            case "DISCONNECTED":
              return 0;
          }

          return 5;
        }

        public void treeViewPopulate() {
            // Runs before the mutex is taken, so the ntx call never holds the lock.
            ntxRefreshRtNodeList();
            m_nodeListMutex.WaitOne();        

            TreeNode child;
            int newIconIdx;

            foreach(nodeInfo node in m_nodeList) {
                newIconIdx = getIconIdx(node.nodeState);

                // Normal and selected images are both the state icon. The tree is sorted, so
                // children show alphabetically whatever the list order.
                child = new TreeNode(node.nodeName,newIconIdx,newIconIdx);
                child.Tag = node;
                m_rootNode.Nodes.Add(child);            

                //Add a default empty node so + shows up in UI
                child.Nodes.Add(noHostNode());
            }
            m_nodeListMutex.ReleaseMutex();        
        }


        /// <summary>
        /// The "No Ntx Host Detected" placeholder, tagged so that the popup and mouse handlers can
        /// read its nodeInfo.
        /// </summary>
        private TreeNode noHostNode() {
            nodeInfo defaultInfo= new nodeInfo();
            TreeNode childNode = new TreeNode(noHostString,1,1);
            defaultInfo.nodeName = "";
            defaultInfo.nodeAddr = "";
            defaultInfo.nodeState = "";
            defaultInfo.isClickable = false;
            childNode.Tag = defaultInfo;
            return childNode;
        }


        public void treeViewFinalize() {

            //Force root node open by default
            m_rootNode.Expand();

        }


        public void treeViewRefresh() {

            // On the UI thread, Scan's Invoke calls explorerUpdate synchronously, so the tree is
            // rebuilt before this returns.
            m_watcher.Scan();

          }
        /*---------------------------------------------------------------------*/

        public explorerForm() {
                //
                // Required for Windows Form Designer support
                //
                InitializeComponent();
        }

        /*---------------------------------------------------------------------*/

        protected override void Dispose(bool disposing) {
                if (disposing) {
                        if (components != null) {
                                components.Dispose();
                        }
                }

                // An abort cannot take effect while the thread sits in the native
                // WaitForSingleObject, so SetEvent wakes it. Join then waits until the thread has
                // ended and its finally block has closed the registry key.
                m_watcher.thread.Abort();
                SetEvent(m_watcher.myEvent);
                m_watcher.thread.Join();

                base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
                this.components = new System.ComponentModel.Container();
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(explorerForm));
                this.treeView = new System.Windows.Forms.TreeView();
                this.mainMenu1 = new System.Windows.Forms.MainMenu();
                this.fileMenu = new System.Windows.Forms.MenuItem();
                this.fileMenuRefresh = new System.Windows.Forms.MenuItem();
                this.fileMenuExit = new System.Windows.Forms.MenuItem();
                this.imageList1 = new System.Windows.Forms.ImageList(this.components);
                this.nodeMenu = new System.Windows.Forms.ContextMenu();
                this.SuspendLayout();
                // 
                // treeView
                // 
                this.treeView.BackColor = System.Drawing.SystemColors.Window;
                this.treeView.ContextMenu = this.nodeMenu;
                this.treeView.ImageIndex = -1;
                this.treeView.Location = new System.Drawing.Point(0, 0);
                this.treeView.Name = "treeView";
                this.treeView.RightToLeft = System.Windows.Forms.RightToLeft.No;
                this.treeView.SelectedImageIndex = -1;
                this.treeView.Size = new System.Drawing.Size(224, 312);
                this.treeView.Sorted = true;
                this.treeView.TabIndex = 1;
                this.treeView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView_MouseDown);
                this.treeView.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeView_AfterExpand);
                this.treeView.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeView_BeforeExpand);
                // 
                // nodeMenu
                // 
               this.nodeMenu.Popup += new System.EventHandler(this.nodeMenu_Popup);
                // 
                // mainMenu1
                // 
                this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                                  this.fileMenu});
                // 
                // fileMenu
                // 
                this.fileMenu.Index = 0;
                this.fileMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                             this.fileMenuRefresh,
                                                                                             this.fileMenuExit});
                this.fileMenu.Text = "File";
                // 
                // fileMenuRefresh
                // 
                this.fileMenuRefresh.Index = 0;
                this.fileMenuRefresh.Text = "Refresh";
                this.fileMenuRefresh.Click += new System.EventHandler(this.fileMenuRefresh_Click);
                // 
                // fileMenuExit
                // 
                this.fileMenuExit.Index = 1;
                this.fileMenuExit.Text = "Exit";
                this.fileMenuExit.Click += new System.EventHandler(this.fileMenuExit_Click);
                // 
                // imageList1
                // 
                this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
                this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
                this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
                // 
                // explorerForm
                // 
                this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
                this.ClientSize = new System.Drawing.Size(224, 310);
                this.Controls.Add(this.treeView);
                this.Menu = this.mainMenu1;
                this.Name = "explorerForm";
                this.Text = "Ntx Connection Tool";
                this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.explorerForm_KeyDown);
                this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.explorerForm_KeyPress);
                this.Load += new System.EventHandler(this.explorerForm_Load);
                this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.explorerForm_KeyUp);
                this.ResumeLayout(false);

        }
        #endregion

        [STAThread] 
        static void Main() {
	    explorerForm form = new explorerForm();        
	    // RegistryWatcher calls Invoke on m_explorerForm, so it must refer to the running form
	    // before Load starts the watcher.
	    form.m_explorerForm = form;
	    Application.Run(form.m_explorerForm);
	}

        /*---------------------------------------------------------------------*/
        //Form Events

        private void explorerForm_Load(object sender, System.EventArgs e) {
            // Records the gap between form and tree, which form_Resize keeps constant. Example: a
            // 240-pixel form around a 224-pixel tree gives 16, so resizing the form to 400 makes
            // the tree 384.
            m_xframeHeight = this.Size.Height - treeView.Size.Height;
            m_xframeWidth = this.Size.Width - treeView.Size.Width;
            this.Resize += new EventHandler(this.form_Resize);

            m_explorerUpdate = new explorerUpdateDelegate(explorerUpdate);

            treeView.ImageList = this.imageList1;

            m_rootNode = new TreeNode("INtime Neighborhood",2,2);

            nodeInfo rootInfo = new nodeInfo();
            rootInfo.isRootNode = true;
            m_rootNode.Tag = rootInfo;

            treeView.Nodes.Add(m_rootNode);

            // Created last, since its thread starts scanning at once and needs m_explorerUpdate
            // and m_rootNode.
            m_watcher = new RegistryWatcher(this);
        }

        private void explorerUpdate () {
            // The rescan's own expansion of the root must not set off another rescan.
            bool wasRefreshing = m_isRefreshing;
            m_isRefreshing = true;
            treeViewInit();
            treeViewPopulate();
            treeViewFinalize();
            // Restores the old value rather than clearing it. Inside a root-triggered rescan the
            // flag was already true and must stay so until treeView_AfterExpand clears it.
            m_isRefreshing = wasRefreshing;
        }

        /// <summary>
        /// Selection is tracked by mouse position. nodeConnect and nodeDisconnect recolour the
        /// children of the clicked host's own parent.
        /// </summary>
        private void treeView_MouseDown(Object sender, System.Windows.Forms.MouseEventArgs e) {

            // GetNodeAt returns null over empty space, and nodeMenu_Popup checks for that.
            m_mySelectedNode = treeView.GetNodeAt (e.X, e.Y);

        }

        /// <summary>
        /// Clears the highlight and the controller mark of every host beside the clicked one.
        /// isController changes with the colours, so the menu offers what each host now needs.
        /// </summary>
        private void clearControllers() {
            // Every child of a real-time node carries a nodeInfo tag, either a host or the
            // placeholder, so the cast holds.
            foreach(TreeNode node in m_mySelectedNode.Parent.Nodes) {
              node.BackColor = m_notControllerColor;
              ((nodeInfo)node.Tag).isController = false;
            }
        }

        /// <summary>
        /// Recolours the tree only when ntx reports E_OK. All host children are cleared first, then
        /// the clicked host is highlighted and marked as the controller.
        /// </summary>
        private void nodeConnect (String rtNode, String ntxNode) {

            int result;
            StringBuilder PreviousController = new StringBuilder(128);

            // rtNode is the real-time node's address, or its name, from menuItem_Click; ntxNode is
            // the host's raw address.
            result = ntxSetRtNodeController(rtNode, ntxNode, PreviousController,128);
            if(result == E_OK){
              clearControllers();
              m_mySelectedNode.BackColor=m_controllerColor;
              ((nodeInfo)m_mySelectedNode.Tag).isController = true;
            }

        }

        private void nodeDisconnect (String rtNode, String ntxNode) {

            StringBuilder PreviousController = new StringBuilder(128);

            // An empty controller name means no controlling host. The tree changes only when ntx
            // reports E_OK.
            if(ntxSetRtNodeController(rtNode, "", PreviousController,128) == E_OK) {
              clearControllers();
            }

        }

        private void menuItem_Click(Object sender, System.EventArgs e) {

            StringBuilder rtAddress = new StringBuilder(128);

            // Resolves the parent's displayed name to an address. If ntx fails, the whole name is
            // appended and passed on instead.
            if (ntxGetRtNodeByName(m_mySelectedNode.Parent.Text,rtAddress,128) != E_OK) {
              rtAddress.Append(m_mySelectedNode.Parent.Text,0,m_mySelectedNode.Parent.Text.Length);
            }
           
            MenuItem mySender = (MenuItem) sender;
            nodeInfo myNodeInfo = (nodeInfo) m_mySelectedNode.Tag;

            // Set by nodeMenu_Popup for this same node: 0 for Connect, 1 for Disconnect.
            switch(myNodeInfo.menuTag) {
              case 0:
                nodeConnect(rtAddress.ToString(),myNodeInfo.nodeAddr);
                break;
              case 1:
                nodeDisconnect(rtAddress.ToString(),myNodeInfo.nodeAddr);
                break;
              default:
                  throw new System.ArgumentOutOfRangeException("MenuItem Index too large");
            }
        }

        private void nodeMenu_Popup(Object sender, System.EventArgs e) {

            // Rebuilt on every opening, so the item matches the node under the last mouse-down.
            nodeMenu.MenuItems.Clear();

            if(m_mySelectedNode == null || m_mySelectedNode.Tag == null) {
              return;
            }

            MenuItem currentMenuItem;
            nodeInfo currentNodeInfo = (nodeInfo) m_mySelectedNode.Tag;

            // Only hosts are clickable, so the root, real-time nodes and the placeholder get an
            // empty menu.
            if (currentNodeInfo.isClickable) {

              if (currentNodeInfo.isController){
                currentMenuItem = new MenuItem("Disconnect");
                currentNodeInfo.menuTag = 1;
              }
              else {
                currentMenuItem = new MenuItem("Connect");
                currentNodeInfo.menuTag = 0;
              }

              // Each item, with its handler, is removed by the next Clear, so handlers do not pile
              // up.
              currentMenuItem.Click += new EventHandler(this.menuItem_Click);
              
              nodeMenu.MenuItems.Add(currentMenuItem);
            }
          }


        private void form_Resize(Object sender, System.EventArgs e) {
            // Applies the margins measured in Load.
            treeView.Width = this.Size.Width - m_xframeWidth; 
            treeView.Height = this.Size.Height - m_xframeHeight; 
        }


        /// <summary>
        /// Expanding the root triggers a rescan, with m_isRefreshing blocking re-entry while the
        /// rescan redraws the tree. Expanding a real-time node lists its reachable hosts. The node
        /// expanded is e.Node, since the mouse-down that sets m_mySelectedNode comes after it.
        /// </summary>
        private void treeView_AfterExpand(Object sender, System.Windows.Forms.TreeViewEventArgs e) {
          
          TreeNode childNode;
          ArrayList ntxNodeList = new ArrayList();
          if(e.Node != null) {
            int i = 1;
            int result;

            nodeInfo child;
            nodeInfo current = (nodeInfo) e.Node.Tag;

            IPHostEntry host;
            
            if (current.isRootNode) {
              if(!m_isRefreshing) {
                m_isRefreshing = true;
                treeViewRefresh();
                m_isRefreshing = false;
              }
            }
            else {
              StringBuilder ntxReturnString = new StringBuilder(128);
              StringBuilder controller = new StringBuilder(128);

              // Drops the placeholder, or the hosts from an earlier expansion, before querying
              // again.
              e.Node.Nodes.Clear();

              // Tag 0 reads the current controller; tags 1, 2 and on return one host each. An
              // E_TIME answer skips the loop; otherwise it stops at the first non-E_OK result.
              // Example: tags 1 and 2 succeed and tag 3 fails, giving two hosts.
              result = ntxGetRtNodeController(current.nodeAddr,0,controller,128);
              while(result != E_TIME) {
                result = ntxGetRtNodeController(current.nodeAddr,i,ntxReturnString,128);
                if(result != E_OK) {
                  break;
                }
                else {
                  child = new nodeInfo();
                  try {
                    // Shows the DNS host name when the lookup succeeds, and the raw string on any
                    // exception; nodeAddr keeps the raw string either way.
                    host = Dns.GetHostEntry(ntxReturnString.ToString());
                    child.nodeName = host.HostName;
                  }
                  catch {
                    child.nodeName = ntxReturnString.ToString();
                  }
                  child.nodeAddr = ntxReturnString.ToString();
                  child.nodeState = "";
                  child.isClickable = true;
                  ntxNodeList.Add(child);
                  i++;
                }
              }
              // When no host answered, the tagged placeholder is added.
              if(ntxNodeList.Count == 0) {
                e.Node.Nodes.Add(noHostNode());
              }
              else {
                // The shared mutex is held while the hosts are added, as in treeViewPopulate.
                m_nodeListMutex.WaitOne();
                foreach(nodeInfo ntxNode in ntxNodeList) {
                  childNode = new TreeNode(ntxNode.nodeName,3,3);
                  childNode.Tag = ntxNode;

                  // A host counts as controller when either its address or its resolved name
                  // equals the tag 0 result.
                  if(ntxNode.nodeAddr.Equals(controller.ToString()) 
                      || ntxNode.nodeName.Equals(controller.ToString())) {
                    childNode.BackColor = m_controllerColor;
                    ntxNode.isController = true;
                  }

                  e.Node.Nodes.Add(childNode);
                }
                m_nodeListMutex.ReleaseMutex();
              }
            }       
        }
      }

        private void treeView_BeforeExpand(Object sender, System.Windows.Forms.TreeViewCancelEventArgs e) {

        }

        private void explorerForm_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e) {

        } 

        private void explorerForm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {

        }

        private void explorerForm_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e) {

        }

        private void fileMenuExit_Click(object sender, System.EventArgs e) {
            // Closing the main form ends Application.Run, and Dispose then stops the watcher
            // thread.
            this.Close();
        }

        private void fileMenuRefresh_Click(object sender, System.EventArgs e) {
            // Rescans without the root guard; explorerUpdate sets m_isRefreshing itself while it
            // redraws.
            treeViewRefresh();
        }
    }

    /// <summary>
    /// Stored in each TreeNode.Tag: the root, real-time nodes from Scan, hosts from
    /// treeView_AfterExpand and placeholders. isController and menuTag change as the user connects
    /// and opens the menu.
    /// </summary>
    class nodeInfo {
      public String nodeName;
      public String nodeAddr;
      public String nodeState;
      public bool isClickable;
      public bool isRootNode;
      public bool isRtNode;
      public bool isController;
      public int menuTag;
    }

    /// <summary>
    /// Signature of explorerUpdate, which the watcher thread runs through Control.Invoke.
    /// </summary>
    public delegate void explorerUpdateDelegate();
