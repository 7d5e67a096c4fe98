namespace avLib;

using System.Runtime.InteropServices;

/// <summary>
/// Coclass interface of the converter: it carries the methods of Iconverter and the done event,
/// and <c>new converter()</c> creates converterClass.
/// </summary>
[ComImport]
[Guid("50F1FECC-6EF2-4A88-A9DD-C5E128E896AD")]
[CoClass(typeof(converterClass))]
public interface converter : Iconverter, _IconverterEvents_Event
{
}
