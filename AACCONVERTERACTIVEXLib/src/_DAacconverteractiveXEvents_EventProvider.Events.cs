using System.Runtime.InteropServices;
using System.Threading;

namespace AACCONVERTERACTIVEXLib
{
	internal sealed partial class _DAacconverteractiveXEvents_EventProvider
	{
		/// <summary>The Conversion event hands each handler on to add_Conversion and remove_Conversion.</summary>
		event _DAacconverteractiveXEvents_ConversionEventHandler _DAacconverteractiveXEvents_Event.Conversion
		{
			add { add_Conversion(value); }
			remove { remove_Conversion(value); }
		}

		/// <summary>Disconnects the sinks that are still advised and releases the connection point.</summary>
		public void Finalize()
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					return;
				}
				foreach (_DAacconverteractiveXEvents_SinkHelper sinkHelper in m_aEventSinkHelpers)
				{
					m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
				}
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
}
