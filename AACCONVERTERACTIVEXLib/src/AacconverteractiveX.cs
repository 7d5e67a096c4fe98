using System.Runtime.InteropServices;

namespace AACCONVERTERACTIVEXLib
{
	/// <summary>
	/// Coclass interface of the AAC encoder control: the methods of _DAacconverteractiveX and the
	/// Conversion event; <c>new AacconverteractiveX()</c> creates AacconverteractiveXClass.
	/// </summary>
	[ComImport, Guid("E7B62CF3-6210-474E-98E2-7C8A814E23D9"), CoClass(typeof(AacconverteractiveXClass))]
	public interface AacconverteractiveX : _DAacconverteractiveX, _DAacconverteractiveXEvents_Event
	{
	}

	/// <summary>
	/// Managed view of the source interface _DAacconverteractiveXEvents; the event provider
	/// connects each handler to the control's connection point.
	/// </summary>
	[ComEventInterface(typeof(_DAacconverteractiveXEvents), typeof(_DAacconverteractiveXEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden), ComVisible(false)]
	public interface _DAacconverteractiveXEvents_Event
	{
		event _DAacconverteractiveXEvents_ConversionEventHandler Conversion;
	}
}
