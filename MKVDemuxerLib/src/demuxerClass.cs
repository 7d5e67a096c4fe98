/*
 * Imports the COM coclass behind Idemuxer, so constructing demuxerClass activates the native
 * object registered under this CLSID. Each extern method then forwards to that object, and the
 * class adds no managed logic of its own. Its attributes name _IdemuxerEvents as the event source
 * interface, listed in the double-null-terminated form that ComSourceInterfaces expects.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace MKVDemuxerLib
{
	/// <summary>
	///Wrapper for class 'MKVDemuxerLib.demuxer' (version 1.0)
	///</summary>
	[ComImport, Guid("7D782813-B680-4A05-B683-166E6A9B2351"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("MKVDemuxerLib._IdemuxerEvents\0\0")]
	public class demuxerClass : Idemuxer, demuxer, _IdemuxerEvents_Event
	{
		/// <summary>
		/// The extern InternalCall members have no managed body, and the runtime dispatches each
		/// call to the COM object. Each DispId must match the same member in Idemuxer, or
		/// late-bound calls reach the wrong method.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
		public virtual extern void isMKV([MarshalAs(UnmanagedType.BStr)] string inFile, ref int ret);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
		public virtual extern void readInfo([MarshalAs(UnmanagedType.BStr)] string inFile);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
		public virtual extern void getTrackCount(ref int val);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
		public virtual extern void setSelectedTrack(int inVal);

		[
		MethodImpl(MethodImplOptions.InternalCall), 
		DispId(5)
		]
		public virtual extern void getInfoTrack(ref int channel, ref int frequency, ref int index, [MarshalAs(UnmanagedType.BStr)] ref string codecID, [MarshalAs(UnmanagedType.BStr)] ref string trackName);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
		public virtual extern void readSamplesFromTrack(int Track);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
		public virtual extern void getDuration(ref int pVal);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
		public virtual extern void getSampleCount(ref int sampleCount);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
		public virtual extern void getSampleInfo(int index, ref int posTime, ref int duration, ref int size, ref int start);
	}
}
