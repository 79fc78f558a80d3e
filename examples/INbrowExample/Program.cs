using System;
using System.Runtime.InteropServices;
using INBROWLib;
using INbrowControl;

// Uses the node browser through INBROWLib. The host's part, what the runtime does for a COM
// object's events, is done here by hand: the provider that _DINbrowEvents_Event's ComEventInterface
// names is created on the control, and handlers are added and removed through it.
static class Program
{
    static void Main()
    {
        _DINbrow browser = new INbrowStandIn("Local", "RTNode1", "RTNode2");
        ComEventInterfaceAttribute events = (ComEventInterfaceAttribute)Attribute.GetCustomAttribute(
            typeof(_DINbrowEvents_Event), typeof(ComEventInterfaceAttribute));
        _DINbrowEvents_Event provider = (_DINbrowEvents_Event)Activator.CreateInstance(events.EventProvider,
            System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic,
            null, new object[] { browser }, null);

        _DINbrowEvents_SelectionChangedEventHandler first = () => Console.WriteLine("first handler: selection changed");
        _DINbrowEvents_SelectionChangedEventHandler second = () => Console.WriteLine("second handler: selection changed");
        provider.SelectionChanged += first;
        provider.SelectionChanged += second;

        browser.AboutBox();
        Console.WriteLine("select RTNode1: " + browser.SetSelected("RTNode1"));
        provider.SelectionChanged -= first;
        Console.WriteLine("select RTNode2: " + browser.SetSelected("RTNode2"));
        Console.WriteLine("select Nowhere: " + browser.SetSelected("Nowhere"));
        ((IDisposable)provider).Dispose();
    }
}
