/*
 * Declares the outgoing callback interface; the COM object calls done with one int.
 */
namespace avLib;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComImport]
[Guid("4400F3B8-34D0-4E8A-AB87-4A0DCC434959")]
[InterfaceType((short)2)]
[TypeLibType((short)4096)]
public interface _IconverterEvents
{
  [DispId(1)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void done(int value);
}
