namespace MKVDemuxerLib
{
	/// <summary>
	/// Helper class for connecting to COM connection points. It provides a "sink" for incoming calls.
	///</summary>
	[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public sealed class _IdemuxerEvents_SinkHelper: _IdemuxerEvents
	{
		// member variables
		/// <summary>
		///Cookie identifying a particular connection to the connection point.
		///</summary>
		public int m_dwCookie = 0;

		/// <summary>
		///Constructor.
		///</summary>
		internal _IdemuxerEvents_SinkHelper() {}
	}
}
