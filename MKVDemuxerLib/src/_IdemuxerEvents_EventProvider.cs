/*
 * Manages event subscriptions on a COM connection point container. Init looks up one connection
 * point by a fixed GUID and creates an empty list of sink helpers. Finalize unadvises each
 * helper's cookie and releases the connection point, and Dispose runs that teardown and suppresses
 * finalization.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;

namespace MKVDemuxerLib
{
    internal sealed class _IdemuxerEvents_EventProvider : _IdemuxerEvents_Event, IDisposable
    {
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            Guid eventsGuid = new Guid(new byte[]
            {
                14, 106, 102, 133, 17, 205, 74, 73,
                139, 33, 138, 182, 199, 175, 136, 47
            });
            // Asks the container for the connection point matching the GUID built from the 16
            // bytes above; sinks are advised and unadvised through it.
            m_ConnectionPointContainer.FindConnectionPoint(
                ref eventsGuid,
                out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }


        public _IdemuxerEvents_EventProvider(Object pContainer)
        {
            // The cast throws InvalidCastException if the object does not implement
            // IConnectionPointContainer.
            m_ConnectionPointContainer = (IConnectionPointContainer)pContainer;
        }

        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disconnects the sinks that are still advised and releases the connection point.
        /// </summary>
        public void Finalize()
        {
            // Returns early when no connection point was obtained or teardown already ran, so
            // repeated calls do nothing.
            if (m_ConnectionPoint == null)
                return;
            foreach (_IdemuxerEvents_SinkHelper sinkHelper in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
            Marshal.ReleaseComObject(m_ConnectionPoint);
            // Clearing both fields marks teardown as complete.
            m_ConnectionPoint = null;
            m_aEventSinkHelpers = null;
        }

        private IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

    }
}
