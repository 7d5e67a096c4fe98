/*
 * Declares the COM interface for an external audio converter. Its members cover setup through
 * init, conversion of an input file to WAV, MP3, FLAC, Ogg or WMA, encoder and tag settings,
 * cancellation, and CD drive and track queries. The COM object implements every member, so each
 * call crosses into unmanaged code and strings travel as BSTRs. Every method returns void, so
 * results come back only through ref parameters.
 */
namespace avLib;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// ComImport with this Guid binds the interface to the existing COM interface id. Calls go through
/// the COM vtable, so the member order here must match it; reordering or inserting methods would
/// send calls to the wrong slot.
/// </summary>
[ComImport]
[Guid("50F1FECC-6EF2-4A88-A9DD-C5E128E896AD")]
[TypeLibType((short)4288)]
public interface Iconverter
{
  /// <summary>
  /// retLame and retBass are in/out: the caller's values go in, and whatever the COM object writes
  /// comes back in the same variables.
  /// </summary>
  [DispId(1)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void init([MarshalAs(UnmanagedType.BStr)] string lamePath, ref int retLame, ref int retBass);

  [DispId(2)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void toWAV(
    [MarshalAs(UnmanagedType.BStr)] string inFile,
    [MarshalAs(UnmanagedType.BStr)] string outFile);

  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(3)]
  void unloadBass();

  /// <summary>
  /// DeocdeWav is a plain 32-bit int, not a bool. toFLAC and toOgg take the same trailing int.
  /// </summary>
  [DispId(4)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void toMP3(
    [MarshalAs(UnmanagedType.BStr)] string inFile,
    [MarshalAs(UnmanagedType.BStr)] string outFile,
    int DeocdeWav);

  [DispId(5)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void toFLAC(
    [MarshalAs(UnmanagedType.BStr)] string inFile,
    [MarshalAs(UnmanagedType.BStr)] string outFile,
    int decode);

  [DispId(6)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void setFLACQuality(int inValue);

  [DispId(7)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void toOgg(
    [MarshalAs(UnmanagedType.BStr)] string inFile,
    [MarshalAs(UnmanagedType.BStr)] string outFile,
    int decode);

  /// <summary>
  /// inIsVBR and inIsQuality marshal as single unsigned bytes, unlike the int flags elsewhere, so
  /// only values from 0 to 255 fit.
  /// </summary>
  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(8)]
  void setOggParameter(
    int inChan,
    int inBitrate,
    int inFrequency,
    int inQualityBitrate,
    byte inIsVBR,
    byte inIsQuality,
    int inMinBitrate,
    int inMaxBitrate);

  /// <summary>
  /// The thirteen arguments are positional, with strings mixed among the ints. Their order must
  /// match the COM declaration exactly, or values land in the wrong settings.
  /// </summary>
  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(9)]
  void setMp3Parameters(
    int MP3BITRATE,
    [MarshalAs(UnmanagedType.BStr)] string MP3CHANNEL,
    int MP3CRC,
    int MP3COPYRIGHT,
    int MP3ORIGINAL,
    int MP3Private,
    int MP3VBR,
    [MarshalAs(UnmanagedType.BStr)] string MP3Method,
    int MP3MAXBITRATE,
    [MarshalAs(UnmanagedType.BStr)] string MP3QUALITY,
    [MarshalAs(UnmanagedType.BStr)] string MP3VBRQUALITY,
    int MP3FREQUENCY,
    int MP3VBRHEADER);

  [DispId(10)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void cancel();

  [DispId(11)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void setTaginfo(
    [MarshalAs(UnmanagedType.BStr)] string album,
    [MarshalAs(UnmanagedType.BStr)] string artist,
    [MarshalAs(UnmanagedType.BStr)] string comment,
    [MarshalAs(UnmanagedType.BStr)] string genre,
    [MarshalAs(UnmanagedType.BStr)] string title,
    [MarshalAs(UnmanagedType.BStr)] string track,
    [MarshalAs(UnmanagedType.BStr)] string year);

  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(12)]
  void toWMA(
    [MarshalAs(UnmanagedType.BStr)] string inFile,
    [MarshalAs(UnmanagedType.BStr)] string outFile);

  [DispId(13)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void setWmaParameters(int inBitrate, int inFrequency, int inChannel);

  [DispId(14)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void getDriveCount(ref int driveCount);

  /// <summary>
  /// description receives a BSTR written by the COM object, which the marshaler turns into a
  /// managed string that replaces the caller's value.
  /// </summary>
  [DispId(15)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void ripper_GetDriveInfo(int index, [MarshalAs(UnmanagedType.BStr)] ref string description);

  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(16)]
  void ripper_GetTrackCount(ref int trackCount);

  [MethodImpl(MethodImplOptions.InternalCall)]
  [DispId(17)]
  void ripper_setSelectedDrive(int inDrive);

  /// <summary>
  /// trackTitle and trackLength are both passed by reference, so one call fills both values for the
  /// track at trackIndex.
  /// </summary>
  [DispId(18)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void ripper_getTrackInfo(
    int trackIndex,
    [MarshalAs(UnmanagedType.BStr)] ref string trackTitle,
    ref int trackLength);

  [DispId(19)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void ripper_doorAction();

  [DispId(20)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void ripper_getCDID([MarshalAs(UnmanagedType.BStr)] ref string CDDID);

  /// <summary>
  /// outPath has no ref, so it is marshaled in only and nothing comes back through it.
  /// </summary>
  [DispId(21)]
  [MethodImpl(MethodImplOptions.InternalCall)]
  void ripper_ToWav(int TrackNum, [MarshalAs(UnmanagedType.BStr)] string outPath);
}
