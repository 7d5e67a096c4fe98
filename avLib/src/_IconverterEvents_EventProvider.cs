/*
 * Connects managed done handlers to the COM object's connection point for the events interface.
 * The first add looks up the connection point. Each added handler then gets its own sink helper
 * advised on it, and the returned cookie is kept so that removal can unadvise exactly that sink.
 * Add and remove both lock the provider instance, so the list and the connection point change
 * together. When the last sink goes, both are released and nulled, and a later add looks them up
 * again.
 */
namespace avLib;

using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;

/// <summary>EventProvider class to support managed events for object implementing _IconverterEvents.</summary>
/// <remarks>Maintains connection and disconnection using IConnectionPoint for source interface _IconverterEvents.</remarks>
internal sealed partial class _IconverterEvents_EventProvider : _IconverterEvents_Event, IDisposable
{
  private IConnectionPointContainer m_ConnectionPointContainer;
  private ArrayList m_aEventSinkHelpers;
  private IConnectionPoint m_ConnectionPoint;

  /// <summary>Initialize.</summary>
  private void Init()
  {
    IConnectionPoint value = null;
    // The connection point matching this interface id is requested. The helper list is created
    // alongside it, so both exist together.
    var iid = new Guid(
    [
      0xB8,
      0xF3,
      0x00,
      0x44,
      0xD0,
      0x34,
      0x8A,
      0x4E,
      0xAB,
      0x87,
      0x4A,
      0x0D,
      0xCC,
      0x43,
      0x49,
      0x59
    ]);
    m_ConnectionPointContainer.FindConnectionPoint(ref iid, out value);
    m_ConnectionPoint = value;
    m_aEventSinkHelpers = new ArrayList();
  }

  /// <summary>Adds the specified event handler to the managed class.</summary>
  public void add_done(_IconverterEvents_doneEventHandler handler)
  {
    Monitor.Enter(this);
    try
    {
      if (this.m_ConnectionPoint is null)
        Init();
      var iconverterEventsSinkHelper = new _IconverterEvents_SinkHelper();
      var Cookie = 0;
      m_ConnectionPoint.Advise(iconverterEventsSinkHelper, out Cookie);
      iconverterEventsSinkHelper.m_dwCookie = Cookie;
      iconverterEventsSinkHelper.m_doneDelegate = handler;
      m_aEventSinkHelpers.Add(iconverterEventsSinkHelper);
    }
    finally
    {
      Monitor.Exit(this);
    }
  }

  /// <summary>Removes the specified event handler from the managed class.</summary>
  public void remove_done(_IconverterEvents_doneEventHandler handler)
  {
    Monitor.Enter(this);
    try
    {
      if (m_aEventSinkHelpers is null)
        return;
      var count = m_aEventSinkHelpers.Count;
      var index = 0;
      if (0 >= count)
        return;
      do
      {
        var eventsSinkHelper = (_IconverterEvents_SinkHelper)m_aEventSinkHelpers[index];
        // Only the first sink whose delegate equals handler is removed, so a handler added twice
        // needs two removals.
        if (eventsSinkHelper.m_doneDelegate is not null && eventsSinkHelper.m_doneDelegate.Equals(handler))
        {
          m_aEventSinkHelpers.RemoveAt(index);
          m_ConnectionPoint.Unadvise(eventsSinkHelper.m_dwCookie);
          // count is the size before removal, so count > 1 means other sinks remain and the
          // connection point stays open.
          if (count > 1)
            break;
          Marshal.ReleaseComObject(m_ConnectionPoint);
          m_ConnectionPoint = null;
          m_aEventSinkHelpers = null;
          break;
        }
        ++index;
      }
      while (index < count);
    }
    finally
    {
      Monitor.Exit(this);
    }
  }

  public _IconverterEvents_EventProvider(object container) => m_ConnectionPointContainer = (IConnectionPointContainer)container;

  public void Dispose()
  {
    Finalize();
    GC.SuppressFinalize(this);
  }
}
