using System.Runtime.InteropServices;

namespace INBROWLib
{
    /// <summary>
    /// The control's events as .NET events; the runtime hands adds and removes to the provider.
    /// </summary>
    [ComEventInterface(typeof(_DINbrowEvents), typeof(_DINbrowEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface _DINbrowEvents_Event
    {
        event _DINbrowEvents_SelectionChangedEventHandler SelectionChanged;
    }

    /// <summary>
    /// The coclass interface: the dispatch interface together with its events.
    /// </summary>
    [Guid("6BD5E9C7-B40B-11D1-AABB-0060974A3C7D")]
    [CoClass(typeof(INbrowClass))]
    [ComImport]
    public interface INbrow : _DINbrow, _DINbrowEvents_Event
    {
    }
}
