/*
 * Keeps the form's list of real-time nodes in step with a registry key under HKEY_LOCAL_MACHINE.
 * The constructor starts a background thread that opens the key twice: as a managed RegistryKey
 * for reading, and as a native handle for change notification. It then loops: it arms a
 * notification, rescans, and blocks on an event until a subkey name or a value changes. Scan
 * rebuilds the form's shared m_nodeList under m_nodeListMutex and then has the form redraw its
 * tree on the UI thread. The form can also call Scan directly for a manual refresh.
 */
using System;
using System.Threading;
using Microsoft.Win32;
using System.Security.Permissions;        
using System.Runtime.InteropServices;

class RegistryWatcher {

    private const string rtNodesKeyName = @"SOFTWARE\IxviTo\INtime\Distributed System Manager\Realtime Nodes";
    /// <summary>
    /// Passed to WaitForSingleObject so the watcher waits with no timeout.
    /// </summary>
    private const int INFINITE = -1;

    //from winreg.h
    private const long HKEY_LOCAL_MACHINE = 0x80000002L;

    //from winnt.h
    private const long REG_NOTIFY_CHANGE_NAME = 0x00000001L;
    /// <summary>
    /// Together with REG_NOTIFY_CHANGE_NAME, the watch reports added or removed subkeys as well as
    /// changed values.
    /// </summary>
    private const long REG_NOTIFY_CHANGE_LAST_SET = 0x00000004L;

    [DllImport("kernel32.dll")] 
    private static extern IntPtr CreateEvent(IntPtr eventAttributes, 
                                             bool manualReset,
                                             bool initialState,
                                             String name);
                
    [DllImport("advapi32.dll")] 
    private static extern IntPtr RegOpenKey(IntPtr key, String subKey, out IntPtr resultSubKey);

    [DllImport("advapi32.dll")] 
    private static extern long RegNotifyChangeKeyValue(IntPtr key, 
                                             bool watchSubTree, 
                                             Int32 notifyFilter, 
                                             IntPtr regEvent,
                                             bool async);

    [DllImport("advapi32.dll")] 
    private static extern long RegCloseKey(IntPtr key);

    [DllImport("kernel32.dll")] 
    private static extern long WaitForSingleObject(IntPtr handle, int timeOut);

    [DllImport("kernel32.dll")] 
    private static extern IntPtr CloseHandle( IntPtr handle );
                
    private explorerForm explorer;
    /// <summary>
    /// Starts as the HKLM root; WatcherThread replaces it with the nodes subkey, and Scan
    /// enumerates whatever it points to.
    /// </summary>
    RegistryKey rtNodeKeys = Registry.LocalMachine;
    public Thread thread ;
    public IntPtr myKey;
    /// <summary>
    /// Signalled by the registry notification; the form's Dispose also sets it to wake the blocked
    /// wait.
    /// </summary>
    public IntPtr myEvent;
        
    public RegistryWatcher ( explorerForm explorer) {
        this.explorer = explorer;    
        // The thread starts at once, so the form must already have its update delegate and root
        // node when it constructs this object.
        thread = new Thread(new ThreadStart(WatcherThread));
        thread.Name = "RegistryWatcher";
        thread.Start();
    }

    public void Scan() {

        // Held while the list is emptied and refilled, so the UI thread never reads a half-built
        // list.
        explorer.m_nodeListMutex.WaitOne();
        explorer.m_nodeList.RemoveRange(0,explorer.m_nodeList.Count);
        String[] rtKeys = rtNodeKeys.GetSubKeyNames();
        Int32 is_passive;
        Int32 is_zero_config;
        RegistryKey rtKey ;
        nodeInfo newNode;
        String otherName;

        foreach (String key in rtKeys) {
            rtKey = rtNodeKeys.OpenSubKey(key);
            // A missing DWORD value reads as 0: the node is not passive, or not zero-config.
            is_passive = (Int32) rtKey.GetValue("Passive Connect", 0);
            is_zero_config = (Int32) rtKey.GetValue("Zero Config", 0);

            // Only nodes with a nonzero Passive Connect value are listed. A zero-config node shows
            // its Alternate Name when that value exists; otherwise it shows the subkey name.
            if(is_passive != 0) {
                newNode = new nodeInfo();

                if(is_zero_config != 0) {
                    otherName = (String) rtKey.GetValue("Alternate Name");
                    if(otherName != null) {
                        newNode.nodeName = otherName;
                    }
                    else {
                        newNode.nodeName = key;
                    }
                }
                else {
                    newNode.nodeName = key;
                }

                newNode.nodeAddr = (String) rtKey.GetValue("UDP/IP CIM Hostname");
                newNode.nodeState =  (String) rtKey.GetValue("Node State");
                // Real-time nodes get no context menu; only the host entries added on expansion
                // are clickable.
                newNode.isClickable = false;
                newNode.isRtNode = true;

                explorer.m_nodeList.Add(newNode);
            }
            rtKey.Close();
        }
        // Released before Invoke, because Invoke blocks until explorerUpdate finishes on the UI
        // thread, and treeViewPopulate there waits on this same mutex. When Scan runs on the UI
        // thread, Invoke calls the delegate directly.
        explorer.m_nodeListMutex.ReleaseMutex();
        explorer.m_explorerForm.Invoke(explorer.m_explorerUpdate);        
    }


    public unsafe void WatcherThread() {

        // Auto-reset and initially unsignalled, so each wait consumes one signal.
        myEvent = CreateEvent(IntPtr.Zero,false,false,null);


        try {        
            rtNodeKeys = rtNodeKeys.OpenSubKey(rtNodesKeyName);
            // unchecked((int)0x80000002L) is -2147483646, the predefined HKLM handle as a 32-bit
            // value. A zero handle throws, which ends the thread after the finally block closes
            // the managed key.
            RegOpenKey(new IntPtr(unchecked((int) HKEY_LOCAL_MACHINE)),rtNodesKeyName,out myKey);
            if(myKey.ToInt32() == 0) {
                throw new System.ArgumentException("RegOpenKey");
            }

            while(true) {
                // Re-armed on every pass. Arming before Scan means a change made during the scan
                // still signals the event and causes another pass; async true makes the call
                // return at once.
                RegNotifyChangeKeyValue(myKey, 
                                        true, 
                                        (int)(REG_NOTIFY_CHANGE_NAME |
                                              REG_NOTIFY_CHANGE_LAST_SET), 
                                        myEvent,
                                        true);
            
                Scan();
            
                WaitForSingleObject(myEvent,INFINITE);
            }
        }
        finally {
            rtNodeKeys.Close();
        }
    }
}
