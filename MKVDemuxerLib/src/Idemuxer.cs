/*
 * Declares the COM dual interface through which managed code calls the native demuxer. Every
 * method returns void and passes its results back through ref parameters. Strings are marshaled as
 * COM BSTRs, and each member carries a fixed dispatch ID for late-bound callers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace MKVDemuxerLib
{
    /// <summary>
    /// The GUID is the interface identifier the runtime asks the COM object for, and FDual lets
    /// callers use either the vtable or IDispatch with the DispIds below.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable), Guid("AC113BEB-9B9E-4D22-B27C-3F4BDBDD882F")]
    public interface Idemuxer
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        void isMKV([MarshalAs(UnmanagedType.BStr)] string inFile, ref int ret);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        void readInfo([MarshalAs(UnmanagedType.BStr)] string inFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void getTrackCount(ref int val);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void setSelectedTrack(int inVal);
        /// <summary>
        /// codecID and trackName are ref BSTRs, so a value goes in and the native side may replace
        /// it on return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        void getInfoTrack(ref int channel, ref int frequency, ref int index, [MarshalAs(UnmanagedType.BStr)] ref string codecID, [MarshalAs(UnmanagedType.BStr)] ref string trackName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        void readSamplesFromTrack(int Track);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        void getDuration(ref int pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        void getSampleCount(ref int sampleCount);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        void getSampleInfo(int index, ref int posTime, ref int duration, ref int size, ref int start);
    }
}
