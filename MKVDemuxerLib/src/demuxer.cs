using System.Runtime.InteropServices;

namespace MKVDemuxerLib
{
    /// <summary>
    /// Coclass interface of the demuxer: the methods of Idemuxer and its (empty) event source;
    /// <c>new demuxer()</c> creates demuxerClass.
    /// </summary>
    [ComImport, Guid("AC113BEB-9B9E-4D22-B27C-3F4BDBDD882F"), CoClass(typeof(demuxerClass))]
    public interface demuxer : Idemuxer, _IdemuxerEvents_Event
    {
    }

    /// <summary>
    /// Source interface of the demuxer; it declares no events. The Guid is the one the event
    /// provider asks the connection point container for.
    /// </summary>
    [ComImport, Guid("85666A0E-CD11-494A-8B21-8AB6C7AF882F"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IdemuxerEvents
    {
    }

    /// <summary>Managed view of _IdemuxerEvents; it has no events to connect.</summary>
    [ComEventInterface(typeof(_IdemuxerEvents), typeof(_IdemuxerEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden), ComVisible(false)]
    public interface _IdemuxerEvents_Event
    {
    }
}
