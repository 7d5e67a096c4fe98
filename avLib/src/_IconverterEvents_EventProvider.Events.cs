namespace avLib;

using System;
using System.Runtime.InteropServices;
using System.Threading;

internal sealed partial class _IconverterEvents_EventProvider
{
  /// <summary>The done event hands each handler on to add_done and remove_done.</summary>
  event _IconverterEvents_doneEventHandler _IconverterEvents_Event.done
  {
    add => add_done(value);
    remove => remove_done(value);
  }

  /// <summary>Disconnects the sinks that are still advised and releases the connection point.</summary>
  public void Finalize()
  {
    Monitor.Enter(this);
    try
    {
      if (m_ConnectionPoint is null)
        return;
      foreach (_IconverterEvents_SinkHelper sinkHelper in m_aEventSinkHelpers)
        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
      Marshal.ReleaseComObject(m_ConnectionPoint);
      m_ConnectionPoint = null;
      m_aEventSinkHelpers = null;
    }
    finally
    {
      Monitor.Exit(this);
    }
  }
}
