/*
 * Declares the managed side of a COM ActiveX control: a creatable class whose methods are reached
 * through IDispatch by DispId, a dispatch interface listing the same calls, and an outgoing event
 * interface with one Conversion(Read, Total) callback. A hidden sink class implements that event
 * interface and forwards each callback to a stored delegate. The DispIds in the class and in
 * _DAacconverteractiveX must stay identical, since dispatch calls are routed by number, not by
 * name.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AACCONVERTERACTIVEXLib
{
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class _DAacconverteractiveXEvents_SinkHelper : _DAacconverteractiveXEvents
	{
		/// <summary>
		/// Handler the sink calls for each Conversion callback; while it is null, callbacks are
		/// ignored.
		/// </summary>
		public _DAacconverteractiveXEvents_ConversionEventHandler m_ConversionDelegate;
		/// <summary>
		/// Connection cookie kept with this sink; it starts at zero.
		/// </summary>
		public int m_dwCookie;

		public void Conversion(int a, int b)
		{
			// The null check lets a sink exist and receive callbacks before any handler is
			// assigned.
			if (this.m_ConversionDelegate != null)
			{
				this.m_ConversionDelegate.Invoke(a, b);
			}
		}

		/// <summary>
		/// Internal, so only code in this assembly creates sinks; both fields start empty.
		/// </summary>
		internal _DAacconverteractiveXEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_ConversionDelegate = null;
		}
	}

	/// <summary>
	/// ComSourceInterfaces names the event interface by full type name in a null-terminated list,
	/// tying the Conversion event below to the control's outgoing calls.
	/// </summary>
	[ComImport, Guid("6EBB63B9-8A65-4A52-9663-959E7D9AA449"), ComSourceInterfaces("AACCONVERTERACTIVEXLib._DAacconverteractiveXEvents\0\0"), TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl), ClassInterface(ClassInterfaceType.None)]
	public class AacconverteractiveXClass : _DAacconverteractiveX, AacconverteractiveX, _DAacconverteractiveXEvents_Event
	{
		// Methods
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string FaacGetVersion();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
		public virtual extern void Convert();

		[DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern short FaacConfig(bool MidSide, bool UseLFE, short OutputFormat, short MpegVersion, short AacObjectType, int Bandwith, int Bitrate, bool UseTns, int QuantQual);

		[DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void CancelConvert();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
		public virtual extern int FaacInit(int SampleRate, short NumChan);

		/// <summary>
		/// DispId -552 is the standard ActiveX dispatch id for AboutBox.
		/// </summary>
		[DispId(-552), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AboutBox();

		/// <summary>
		/// Declared extern, so adding and removing handlers has no managed body here.
		/// </summary>
		public virtual extern event _DAacconverteractiveXEvents_ConversionEventHandler Conversion;
	}

	[ComImport, Guid("E7B62CF3-6210-474E-98E2-7C8A814E23D9"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _DAacconverteractiveX
	{
		// Methods
		[DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string FaacGetVersion();

		[DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Convert();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
		short FaacConfig(bool MidSide, bool UseLFE, short OutputFormat, short MpegVersion, short AacObjectType, int Bandwith, int Bitrate, bool UseTns, int QuantQual);

		[DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void CancelConvert();

		[DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		int FaacInit(int SampleRate, short NumChan);

		[DispId(-552), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AboutBox();
	}

	/// <summary>
	/// Outgoing interface: the control calls Conversion, DispId 1, on a connected sink with Read
	/// and Total counts.
	/// </summary>
	[ComImport, Guid("21D10ABF-9077-4CFE-8B83-79567AA75BC6"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _DAacconverteractiveXEvents
	{
		// Methods
		[DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Conversion(int Read, int Total);
	}

	/// <summary>
	/// Kept out of COM; it only gives the Conversion callback its managed shape with the same two
	/// int parameters.
	/// </summary>
	[ComVisible(false)]
	public delegate void _DAacconverteractiveXEvents_ConversionEventHandler(int Read, int Total);
}
