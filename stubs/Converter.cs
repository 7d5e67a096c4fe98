// Stand-in for the converter component (avLib.converter), a Windows COM server not to be had here.
// It hands the decoding and encoding on to Debian's ffmpeg, writes the tags given and raises done
// with the percentage converted.
namespace Stubs;

using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using avLib;

[ProgId("avLib.converter")]
[ClassInterface(ClassInterfaceType.None)]
public class Converter : converter
{
  string tagArguments = "";
  string mp3Arguments = "-c:a libmp3lame";
  string wmaArguments = "-c:a wmav2";
  Process running;
  bool cancelled;

  public event _IconverterEvents_doneEventHandler done;

  static string Quote(string text) => "\"" + (text ?? "").Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";

  public void setTaginfo(string album, string artist, string comment, string genre, string title, string track, string year)
  {
    tagArguments = $"-metadata album={Quote(album)} -metadata artist={Quote(artist)} -metadata comment={Quote(comment)} "
      + $"-metadata genre={Quote(genre)} -metadata title={Quote(title)} -metadata track={Quote(track)} -metadata date={Quote(year)}";
  }

  /// <summary>
  /// A bit rate below 8 kbit/s, a frequency below 8000 Hz or a channel mode other than mono or
  /// stereo keeps the encoder's own choice; with MP3VBR 1, MP3VBRQUALITY (0 best to 9) sets the
  /// quality.
  /// </summary>
  public void setMp3Parameters(int MP3BITRATE, string MP3CHANNEL, int MP3CRC, int MP3COPYRIGHT, int MP3ORIGINAL, int MP3Private,
    int MP3VBR, string MP3Method, int MP3MAXBITRATE, string MP3QUALITY, string MP3VBRQUALITY, int MP3FREQUENCY, int MP3VBRHEADER)
  {
    mp3Arguments = "-c:a libmp3lame";
    if (MP3VBR == 1)
      mp3Arguments += " -q:a " + (int.TryParse(MP3VBRQUALITY, out var quality) && quality is >= 0 and <= 9 ? quality : 4);
    else if (MP3BITRATE >= 8)
      mp3Arguments += $" -b:a {MP3BITRATE}k";
    if (MP3FREQUENCY >= 8000)
      mp3Arguments += $" -ar {MP3FREQUENCY}";
    var mode = (MP3CHANNEL ?? "").ToLowerInvariant();
    if (mode.Contains("mono"))
      mp3Arguments += " -ac 1";
    else if (mode.Contains("stereo"))
      mp3Arguments += " -ac 2 -joint_stereo " + (mode.Contains("joint") ? 1 : 0);
    if (MP3VBRHEADER == 0 && MP3VBR == 1)
      mp3Arguments += " -write_xing 0";
  }

  /// <summary>The same rule: values the encoder can't take keep its own choice.</summary>
  public void setWmaParameters(int inBitrate, int inFrequency, int inChannel)
  {
    wmaArguments = "-c:a wmav2";
    if (inBitrate >= 8)
      wmaArguments += $" -b:a {inBitrate}k";
    if (inFrequency >= 8000)
      wmaArguments += $" -ar {inFrequency}";
    if (inChannel is 1 or 2)
      wmaArguments += $" -ac {inChannel}";
  }

  public void toMP3(string inFile, string outFile, int DeocdeWav) => Convert(inFile, outFile, mp3Arguments + " -id3v2_version 3");

  public void toWMA(string inFile, string outFile) => Convert(inFile, outFile, wmaArguments);

  /// <summary>Stops the running conversion; its unfinished file is removed.</summary>
  public void cancel()
  {
    lock (this)
    {
      cancelled = true;
      if (running is not null && !running.HasExited)
        running.Kill();
    }
  }

  void Convert(string inFile, string outFile, string codecArguments)
  {
    var start = new ProcessStartInfo("ffmpeg",
      $"-hide_banner -nostdin -y -i {Quote(inFile)} -map 0:a:0 -map_metadata -1 {tagArguments} {codecArguments} -progress pipe:1 -nostats {Quote(outFile)}")
    {
      UseShellExecute = false,
      RedirectStandardOutput = true,
      RedirectStandardError = true
    };
    double total = 0;
    int reported = -1;
    lock (this)
    {
      cancelled = false;
      running = Process.Start(start);
    }
    running.ErrorDataReceived += (_, line) =>
    {
      var match = Regex.Match(line.Data ?? "", @"Duration: (\d+):(\d+):(\d+\.\d+)");
      if (match.Success && total == 0)
        total = int.Parse(match.Groups[1].Value) * 3600 + int.Parse(match.Groups[2].Value) * 60
          + double.Parse(match.Groups[3].Value, CultureInfo.InvariantCulture);
    };
    running.BeginErrorReadLine();
    string line;
    while ((line = running.StandardOutput.ReadLine()) is not null)
    {
      if (!line.StartsWith("out_time_us=") || total <= 0 || !long.TryParse(line.Substring(12), out var microseconds))
        continue;
      var percent = (int)Math.Min(99, Math.Max(0, microseconds / 10000.0 / total));
      if (percent > reported)
        done?.Invoke(reported = percent);
    }
    running.WaitForExit();
    lock (this)
    {
      if (cancelled && File.Exists(outFile))
        File.Delete(outFile);
      else if (running.ExitCode == 0)
        done?.Invoke(100);
      running = null;
    }
  }

  public void init(string lamePath, ref int retLame, ref int retBass) => throw new NotSupportedException();
  public void toWAV(string inFile, string outFile) => throw new NotSupportedException();
  public void unloadBass() => throw new NotSupportedException();
  public void toFLAC(string inFile, string outFile, int decode) => throw new NotSupportedException();
  public void setFLACQuality(int inValue) => throw new NotSupportedException();
  public void toOgg(string inFile, string outFile, int decode) => throw new NotSupportedException();
  public void setOggParameter(int inChan, int inBitrate, int inFrequency, int inQualityBitrate, byte inIsVBR, byte inIsQuality, int inMinBitrate, int inMaxBitrate) => throw new NotSupportedException();
  public void getDriveCount(ref int driveCount) => throw new NotSupportedException();
  public void ripper_GetDriveInfo(int index, ref string description) => throw new NotSupportedException();
  public void ripper_GetTrackCount(ref int trackCount) => throw new NotSupportedException();
  public void ripper_setSelectedDrive(int inDrive) => throw new NotSupportedException();
  public void ripper_getTrackInfo(int trackIndex, ref string trackTitle, ref int trackLength) => throw new NotSupportedException();
  public void ripper_doorAction() => throw new NotSupportedException();
  public void ripper_getCDID(ref string CDDID) => throw new NotSupportedException();
  public void ripper_ToWav(int TrackNum, string outPath) => throw new NotSupportedException();
}
