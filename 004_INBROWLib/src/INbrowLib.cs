/*
 * COM interop declarations for an ActiveX control that exposes SetSelected and AboutBox through
 * the dispatch interface _DINbrow and raises SelectionChanged through the outgoing interface
 * _DINbrowEvents. INbrowClass binds to the coclass by GUID, and _DINbrowEvents_SinkHelper receives
 * SelectionChanged calls from COM and forwards them to a managed delegate.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace INBROWLib
{
    [TypeLibType(TypeLibTypeFlags.FHidden)]
[ClassInterface(ClassInterfaceType.None)]
public sealed class _DINbrowEvents_SinkHelper : _DINbrowEvents
{
    /// <summary>
    /// Target of each SelectionChanged call; while it is null, the call does nothing.
    /// </summary>
    public _DINbrowEvents_SelectionChangedEventHandler m_SelectionChangedDelegate;

    /// <summary>
    /// Set to 0 by the constructor; nothing in this class reads or changes it afterward.
    /// </summary>
    public int m_dwCookie;

    public void SelectionChanged()
    {
        // Checking for null lets a SelectionChanged call with no subscriber return quietly instead
        // of throwing NullReferenceException.
        if (m_SelectionChangedDelegate != null)
        {
            m_SelectionChangedDelegate();
            return;
        }
    }

    internal _DINbrowEvents_SinkHelper()
    {
        m_dwCookie = 0;
        m_SelectionChangedDelegate = null;
    }
}
    /// <summary>
    /// The double-null-terminated list names _DINbrowEvents as the event source, so the
    /// SelectionChanged event is tied to that interface.
    /// </summary>
    [ComSourceInterfaces("INBROWLib._DINbrowEvents\0\0")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl)]
    [Guid("6BD5E9C9-B40B-11D1-AABB-0060974A3C7D")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class INbrowClass : _DINbrow, INbrow, _DINbrowEvents_Event
    {
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetSelected([MarshalAs(UnmanagedType.BStr)] string pszName);

        [DispId(-552)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void AboutBox();

        public virtual extern event _DINbrowEvents_SelectionChangedEventHandler SelectionChanged;
    }
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("6BD5E9C7-B40B-11D1-AABB-0060974A3C7D")]
    [ComImport]
    public interface _DINbrow
    {
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool SetSelected([MarshalAs(UnmanagedType.BStr)] string pszName);

        [DispId(-552)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void AboutBox();
    }
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("6BD5E9C8-B40B-11D1-AABB-0060974A3C7D")]
    [ComImport]
    public interface _DINbrowEvents
    {
        /// <summary>
        /// Dispatch ID 1 must match the ID the control uses when it fires this event.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SelectionChanged();
    }
    [ComVisible(false)]
public delegate void _DINbrowEvents_SelectionChangedEventHandler();
}
