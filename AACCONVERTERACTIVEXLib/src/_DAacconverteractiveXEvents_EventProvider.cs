/*
 * Bridges COM connection-point events to .NET handlers. Each added Conversion handler gets its own
 * sink helper, which is advised on the connection point, and its cookie is kept so the sink can be
 * unadvised later. The connection point is looked up lazily on the first add. When the last sink
 * is removed, the connection point is released, so a later add looks it up again. Both accessors
 * lock on the instance.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;

namespace AACCONVERTERACTIVEXLib
{
	internal sealed partial class _DAacconverteractiveXEvents_EventProvider : _DAacconverteractiveXEvents_Event, IDisposable
	{
		private IConnectionPointContainer m_ConnectionPointContainer;

		private ArrayList m_aEventSinkHelpers;

		private IConnectionPoint m_ConnectionPoint;

		/// <summary>
		/// Finds the connection point for the event interface given by the GUID and starts an empty
		/// sink list; add_Conversion calls it whenever no connection point is held.
		/// </summary>
		private void Init()
		{
			IConnectionPoint result = null;
			Guid guid = new Guid(new byte[16]
			{
				191,
				10,
				209,
				33,
				119,
				144,
				254,
				76,
				139,
				131,
				121,
				86,
				122,
				167,
				91,
				198
			});
			m_ConnectionPointContainer.FindConnectionPoint(ref guid, out result);
			m_ConnectionPoint = result;
			m_aEventSinkHelpers = new ArrayList();
		}

		public void add_Conversion(_DAacconverteractiveXEvents_ConversionEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_DAacconverteractiveXEvents_SinkHelper sinkHelper = new _DAacconverteractiveXEvents_SinkHelper();
				int pdwCookie = default(int);
				// Advise returns a cookie for this subscription; storing it lets remove_Conversion
				// unadvise exactly this sink.
				m_ConnectionPoint.Advise(sinkHelper, out pdwCookie);
				sinkHelper.m_dwCookie = pdwCookie;
				sinkHelper.m_ConversionDelegate = handler;
				m_aEventSinkHelpers.Add(sinkHelper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_Conversion(_DAacconverteractiveXEvents_ConversionEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					// count is read before any removal, so a count of 1 means the list is empty
					// once the match is removed.
					int count = m_aEventSinkHelpers.Count;
					int num = 0;
					if (0 < count)
					{
						checked
						{
							do
							{
								_DAacconverteractiveXEvents_SinkHelper obj = (_DAacconverteractiveXEvents_SinkHelper)m_aEventSinkHelpers[num];
								// Only the first sink whose delegate equals handler is removed; a
								// handler added twice needs two removals.
								if (obj.m_ConversionDelegate != null && obj.m_ConversionDelegate.Equals(handler))
								{
									m_aEventSinkHelpers.RemoveAt(num);
									m_ConnectionPoint.Unadvise(obj.m_dwCookie);
									if (count > 1)
									{
										break;
									}
									// With no sinks left, the connection point is released and
									// both fields are nulled, so the next add_Conversion runs Init
									// again.
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
									break;
								}
								num++;
							}
							while (num < count);
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public _DAacconverteractiveXEvents_EventProvider(object connectionPointContainer_In)
		{
			m_ConnectionPointContainer = (IConnectionPointContainer)connectionPointContainer_In;
		}

		public void Dispose()
		{
			Finalize();
			// Stops the finalizer from running again after disposal.
			GC.SuppressFinalize(this);
		}
	}
}
