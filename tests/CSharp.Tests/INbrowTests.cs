/*
 * Exercises INBROWLib through INbrowStandIn: selection by name, the about box, and event sinks.
 * ProviderOn builds the event provider type named by the events interface's
 * ComEventInterfaceAttribute, passing the control to its non-public constructor. The sink tests
 * check that each += adds one sink and each -= removes one. They also check that both Dispose and
 * finalization drop the remaining sinks.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using INBROWLib;
using INbrowControl;
using Xunit;

// INBROWLib over the stand-in control, with the provider made as the runtime makes it.
public class INbrowTests
{
	static _DINbrowEvents_Event ProviderOn(object control)
	{
		// The attribute names the provider class; its constructor is not public, hence the binding
		// flags.
		Type provider = ((ComEventInterfaceAttribute)Attribute.GetCustomAttribute(typeof(_DINbrowEvents_Event),
			typeof(ComEventInterfaceAttribute))).EventProvider;
		return (_DINbrowEvents_Event)Activator.CreateInstance(provider, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public,
			null, new object[] { control }, null);
	}

	[Fact]
	public void SetSelectedFindsOnlyKnownNodes()
	{
		INbrowStandIn control = new INbrowStandIn("Local", "RTNode1");
		_DINbrow browser = control;
		// SetSelected answers true only for a name given to the constructor, and a failed call
		// keeps the earlier selection.
		Assert.True(browser.SetSelected("RTNode1"));
		Assert.False(browser.SetSelected("Elsewhere"));
		Assert.Equal("RTNode1", control.Selected);
	}

	[Fact]
	public void AboutBoxShowsTheAboutText()
	{
		StringWriter shown = new StringWriter();
		TextWriter before = Console.Out;
		// AboutBox writes to Console; the finally block restores the old writer even if the call
		// throws.
		Console.SetOut(shown);
		try { ((_DINbrow)new INbrowStandIn("Local")).AboutBox(); }
		finally { Console.SetOut(before); }
		Assert.Contains("node browser", shown.ToString());
	}

	[Fact]
	public void HandlersAreAdvisedAndUnadvisedOneByOne()
	{
		INbrowStandIn control = new INbrowStandIn("A", "B");
		_DINbrowEvents_Event events = ProviderOn(control);
		int first = 0, second = 0;
		_DINbrowEvents_SelectionChangedEventHandler one = () => first++, two = () => second++;
		events.SelectionChanged += one;
		events.SelectionChanged += two;
		// Adding the same delegate twice makes two sinks, so one selection counts `first` twice.
		events.SelectionChanged += one;
		control.SetSelected("A");
		Assert.Equal(2, first);
		Assert.Equal(1, second);

		events.SelectionChanged -= one;
		// A new lambda is a different delegate, so this removes nothing and `second` still fires.
		events.SelectionChanged -= () => second++;
		control.SetSelected("B");
		Assert.Equal(3, first);
		Assert.Equal(2, second);
	}

	[Fact]
	public void DisposeUnadvisesEverySink()
	{
		INbrowStandIn control = new INbrowStandIn("A");
		_DINbrowEvents_Event events = ProviderOn(control);
		int calls = 0;
		events.SelectionChanged += () => calls++;
		events.SelectionChanged += () => calls++;
		((IDisposable)events).Dispose();
		control.SetSelected("A");
		Assert.Equal(0, calls);

		// Once this returns, nothing references the provider; GC.Collect plus
		// WaitForPendingFinalizers runs its finalizer before the next selection.
		AdviseAndDrop(control, () => calls++);
		GC.Collect();
		GC.WaitForPendingFinalizers();
		control.SetSelected("A");
		Assert.Equal(0, calls);
	}

	// A provider that nobody disposes: its finalizer unadvises the sink.
	[MethodImpl(MethodImplOptions.NoInlining)]
	static void AdviseAndDrop(object control, _DINbrowEvents_SelectionChangedEventHandler handler)
	{
		ProviderOn(control).SelectionChanged += handler;
	}
}
