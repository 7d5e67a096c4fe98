/*
 * Exposes the COM class as a managed type. Creating an instance activates the COM object
 * registered under this class id. Each method is an extern that forwards to that object under the
 * same DispId and marshaling as the matching Iconverter member, so the class holds no state of its
 * own. The done event comes from the events interface named in ComSourceInterfaces, and handlers
 * are attached through that interface's connection point rather than stored in a managed field.
 */
namespace avLib;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// The Guid is the COM class id used at activation. It must stay the registered id, or creating the
/// class fails to find the COM object.
/// </summary>
[ComImport]
[ComSourceInterfaces(typeof(_IconverterEvents))]
[ClassInterface((short)0)]
[Guid("8CD668B7-AB42-4EE5-920F-17B8A0CED712")]
[TypeLibType((short)2)]
public class converterClass : Iconverter, converter, _IconverterEvents_Event
{
  /// <summary>
  /// Each extern must keep the same DispId and parameter marshaling as its Iconverter counterpart.
  /// A mismatch would route the call to the wrong member or marshal arguments wrongly. The In marks
  /// keep input strings one-way.
  /// </summary>
  [DispId(1)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void init(
    [MarshalAs(UnmanagedType.BStr), In] string lamePath,
    ref int retLame,
    ref int retBass);

  [DispId(2)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void toWAV(
    [MarshalAs(UnmanagedType.BStr), In] string inFile,
    [MarshalAs(UnmanagedType.BStr), In] string outFile);

  [DispId(3)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void unloadBass();

  /// <summary>
  /// DeocdeWav is forwarded unchanged as a 32-bit int.
  /// </summary>
  [DispId(4)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void toMP3(
    [MarshalAs(UnmanagedType.BStr), In] string inFile,
    [MarshalAs(UnmanagedType.BStr), In] string outFile,
    int DeocdeWav);

  [DispId(5)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void toFLAC(
    [MarshalAs(UnmanagedType.BStr), In] string inFile,
    [MarshalAs(UnmanagedType.BStr), In] string outFile,
    int decode);

  [DispId(6)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void setFLACQuality(int inValue);

  [DispId(7)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void toOgg(
    [MarshalAs(UnmanagedType.BStr), In] string inFile,
    [MarshalAs(UnmanagedType.BStr), In] string outFile,
    int decode);

  /// <summary>
  /// The two byte flags sit between int arguments. Swapping one with a neighbouring int still
  /// compiles after a cast but sends the values to the wrong settings.
  /// </summary>
  [DispId(8)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void setOggParameter(
    int inChan,
    int inBitrate,
    int inFrequency,
    int inQualityBitrate,
    byte inIsVBR,
    byte inIsQuality,
    int inMinBitrate,
    int inMaxBitrate);

  /// <summary>
  /// The strings sit in positions two, eight, ten and eleven. Keep them there, since the COM side
  /// reads the arguments strictly by position.
  /// </summary>
  [DispId(9)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void setMp3Parameters(
    int MP3BITRATE,
    [MarshalAs(UnmanagedType.BStr), In] string MP3CHANNEL,
    int MP3CRC,
    int MP3COPYRIGHT,
    int MP3ORIGINAL,
    int MP3Private,
    int MP3VBR,
    [MarshalAs(UnmanagedType.BStr), In] string MP3Method,
    int MP3MAXBITRATE,
    [MarshalAs(UnmanagedType.BStr), In] string MP3QUALITY,
    [MarshalAs(UnmanagedType.BStr), In] string MP3VBRQUALITY,
    int MP3FREQUENCY,
    int MP3VBRHEADER);

  [DispId(10)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void cancel();

  [DispId(11)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void setTaginfo(
    [MarshalAs(UnmanagedType.BStr), In] string album,
    [MarshalAs(UnmanagedType.BStr), In] string artist,
    [MarshalAs(UnmanagedType.BStr), In] string comment,
    [MarshalAs(UnmanagedType.BStr), In] string genre,
    [MarshalAs(UnmanagedType.BStr), In] string title,
    [MarshalAs(UnmanagedType.BStr), In] string track,
    [MarshalAs(UnmanagedType.BStr), In] string year);

  [DispId(12)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void toWMA(
    [MarshalAs(UnmanagedType.BStr), In] string inFile,
    [MarshalAs(UnmanagedType.BStr), In] string outFile);

  [DispId(13)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void setWmaParameters(int inBitrate, int inFrequency, int inChannel);

  [DispId(14)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void getDriveCount(ref int driveCount);

  /// <summary>
  /// description has no In mark, so it is marshaled both ways and the callee's string replaces the
  /// caller's.
  /// </summary>
  [DispId(15)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_GetDriveInfo(
    int index,
    [MarshalAs(UnmanagedType.BStr)] ref string description);

  [DispId(16)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_GetTrackCount(ref int trackCount);

  [DispId(17)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_setSelectedDrive(int inDrive);

  /// <summary>
  /// Both outputs are ref, so the caller must pass variables, and the COM object's values overwrite
  /// them on return.
  /// </summary>
  [DispId(18)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_getTrackInfo(
    int trackIndex,
    [MarshalAs(UnmanagedType.BStr)] ref string trackTitle,
    ref int trackLength);

  [DispId(19)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_doorAction();

  [DispId(20)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_getCDID([MarshalAs(UnmanagedType.BStr)] ref string CDDID);

  /// <summary>
  /// outPath is input-only, while TrackNum is passed as a plain int.
  /// </summary>
  [DispId(21)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  public virtual extern void ripper_ToWav(
    int TrackNum,
    [MarshalAs(UnmanagedType.BStr), In] string outPath);

  /// <summary>
  /// Subscribing or unsubscribing here goes through the connection point of the events interface,
  /// so handlers run when the COM object fires done with its int value.
  /// </summary>
  public virtual extern event _IconverterEvents_doneEventHandler done;
}
