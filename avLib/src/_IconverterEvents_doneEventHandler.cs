/*
 * Handler signature for done, receiving the COM object's int argument.
 */
namespace avLib;

using System.Runtime.InteropServices;

[ComVisible(false)]
public delegate void _IconverterEvents_doneEventHandler(int value);
