namespace avLib;

using System.Runtime.InteropServices;

/// <summary>
/// Managed view of the source interface _IconverterEvents; the event provider connects each
/// handler to the component's connection point.
/// </summary>
[ComEventInterface(typeof(_IconverterEvents), typeof(_IconverterEvents_EventProvider))]
[TypeLibType((short)16)]
[ComVisible(false)]
public interface _IconverterEvents_Event
{
  event _IconverterEvents_doneEventHandler done;
}
