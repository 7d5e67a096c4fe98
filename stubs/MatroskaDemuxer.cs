// Stand-in for the Matroska demuxer component (MKVDemuxerLib.demuxer), a Windows COM server not to
// be had here. It reads the file with NEbml and answers the calls that MKVDemuxer makes.
namespace Stubs;

using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using NEbml.Core;

[ProgId("MKVDemuxerLib.demuxer")]
[ClassInterface(ClassInterfaceType.None)]
public class MatroskaDemuxer : MKVDemuxerLib.demuxer
{
  const ulong EbmlHeaderId = 0x1A45DFA3, SegmentId = 0x18538067, InfoId = 0x1549A966, TimecodeScaleId = 0x2AD7B1,
    DurationId = 0x4489, TracksId = 0x1654AE6B, TrackEntryId = 0xAE, TrackNumberId = 0xD7, TrackTypeId = 0x83,
    CodecIdId = 0x86, NameId = 0x536E, AudioId = 0xE1, SamplingFrequencyId = 0xB5, ChannelsId = 0x9F,
    DefaultDurationId = 0x23E383, ClusterId = 0x1F43B675, TimecodeId = 0xE7, SimpleBlockId = 0xA3,
    BlockGroupId = 0xA0, BlockId = 0xA1, BlockDurationId = 0x9B;

  class Track
  {
    public int Number, Channels = 1, Frequency = 8000;
    public long DefaultDuration;
    public string CodecId = "", Name = "";
  }

  struct Frame
  {
    public long Time, Duration, Size, Offset;
  }

  string file;
  ulong timecodeScale = 1000000;
  double duration;
  readonly List<Track> audioTracks = new();
  readonly List<Frame> frames = new();
  int selected;

  public void isMKV(string inFile, ref int ret)
  {
    ret = 0;
    try
    {
      using var stream = File.OpenRead(inFile);
      var reader = new EbmlReader(stream);
      if (reader.ReadNext() && reader.ElementId.EncodedValue == EbmlHeaderId)
        ret = 1;
    }
    catch (Exception)
    {
    }
  }

  public void readInfo(string inFile)
  {
    file = inFile;
    audioTracks.Clear();
    WalkSegment((reader, _) =>
    {
      if (reader.ElementId.EncodedValue == InfoId)
        ReadSegmentInfo(reader);
      else if (reader.ElementId.EncodedValue == TracksId)
        ReadTracks(reader);
    });
  }

  /// <summary>Hands each child of the file's Segment to visit.</summary>
  void WalkSegment(Action<EbmlReader, Stream> visit)
  {
    using var stream = File.OpenRead(file);
    var reader = new EbmlReader(stream);
    while (reader.ReadNext())
    {
      if (reader.ElementId.EncodedValue != SegmentId)
        continue;
      reader.EnterContainer();
      while (reader.ReadNext())
        visit(reader, stream);
      reader.LeaveContainer();
    }
  }

  void ReadSegmentInfo(EbmlReader reader)
  {
    reader.EnterContainer();
    while (reader.ReadNext())
    {
      if (reader.ElementId.EncodedValue == TimecodeScaleId)
        timecodeScale = reader.ReadUInt();
      else if (reader.ElementId.EncodedValue == DurationId)
        duration = reader.ReadFloat();
    }
    reader.LeaveContainer();
  }

  void ReadTracks(EbmlReader reader)
  {
    reader.EnterContainer();
    while (reader.ReadNext())
    {
      if (reader.ElementId.EncodedValue != TrackEntryId)
        continue;
      var track = new Track();
      ulong type = 0;
      reader.EnterContainer();
      while (reader.ReadNext())
      {
        switch (reader.ElementId.EncodedValue)
        {
          case TrackNumberId: track.Number = (int)reader.ReadUInt(); break;
          case TrackTypeId: type = reader.ReadUInt(); break;
          case CodecIdId: track.CodecId = reader.ReadAscii(); break;
          case NameId: track.Name = reader.ReadUtf(); break;
          case DefaultDurationId: track.DefaultDuration = (long)reader.ReadUInt(); break;
          case AudioId:
            reader.EnterContainer();
            while (reader.ReadNext())
            {
              if (reader.ElementId.EncodedValue == SamplingFrequencyId)
                track.Frequency = (int)reader.ReadFloat();
              else if (reader.ElementId.EncodedValue == ChannelsId)
                track.Channels = (int)reader.ReadUInt();
            }
            reader.LeaveContainer();
            break;
        }
      }
      reader.LeaveContainer();
      if (type == 2)
        audioTracks.Add(track);
    }
    reader.LeaveContainer();
  }

  /// <summary>The number of audio tracks.</summary>
  public void getTrackCount(ref int val) => val = audioTracks.Count;

  /// <summary>Selects the inVal-th audio track (from 0).</summary>
  public void setSelectedTrack(int inVal) => selected = inVal;

  public void getInfoTrack(ref int channel, ref int frequency, ref int index, ref string codecID, ref string trackName)
  {
    var track = audioTracks[selected];
    channel = track.Channels;
    frequency = track.Frequency;
    index = track.Number;
    codecID = track.CodecId;
    trackName = track.Name;
  }

  /// <summary>Collects the frames of the track with this Matroska track number, in file order.</summary>
  public void readSamplesFromTrack(int Track)
  {
    frames.Clear();
    var track = audioTracks.Find(candidate => candidate.Number == Track);
    WalkSegment((reader, stream) =>
    {
      if (reader.ElementId.EncodedValue != ClusterId)
        return;
      long clusterTime = 0;
      reader.EnterContainer();
      while (reader.ReadNext())
      {
        if (reader.ElementId.EncodedValue == TimecodeId)
          clusterTime = (long)reader.ReadUInt();
        else if (reader.ElementId.EncodedValue == SimpleBlockId)
          ReadBlock(reader, stream, Track, clusterTime, track?.DefaultDuration ?? 0);
        else if (reader.ElementId.EncodedValue == BlockGroupId)
        {
          reader.EnterContainer();
          while (reader.ReadNext())
          {
            if (reader.ElementId.EncodedValue == BlockId)
              ReadBlock(reader, stream, Track, clusterTime, track?.DefaultDuration ?? 0);
          }
          reader.LeaveContainer();
        }
      }
      reader.LeaveContainer();
    });
  }

  /// <summary>
  /// A block is the track number (an EBML variable-size integer), a 16-bit time relative to the
  /// cluster, a flags byte whose bits 1 and 2 give the lacing, and the frames.
  /// </summary>
  void ReadBlock(EbmlReader reader, Stream stream, int trackNumber, long clusterTime, long defaultDuration)
  {
    long start = stream.Position;
    var data = new byte[reader.ElementSize];
    reader.ReadBinary(data, 0, data.Length);
    int position = 0;
    if (ReadVariableInteger(data, ref position, true) != trackNumber)
      return;
    long time = clusterTime + (short)(data[position] << 8 | data[position + 1]);
    int lacing = (data[position + 2] >> 1) & 3;
    position += 3;
    var sizes = new List<long>();
    if (lacing != 0)
    {
      int count = data[position++] + 1;
      long remaining = data.Length - position;
      for (int index = 0; index < count - 1; index++)
      {
        long size;
        if (lacing == 1)
        {
          size = 0;
          byte part;
          do size += part = data[position++]; while (part == 255);
        }
        else if (lacing == 3)
        {
          size = index == 0
            ? ReadVariableInteger(data, ref position, true)
            : sizes[index - 1] + ReadSignedVariableInteger(data, ref position);
        }
        else
          size = remaining / count;
        sizes.Add(size);
      }
      remaining = data.Length - position;
      foreach (var size in sizes)
        remaining -= size;
      sizes.Add(remaining);
    }
    else
      sizes.Add(data.Length - position);
    long scaleToMilliseconds = (long)timecodeScale;
    foreach (var size in sizes)
    {
      frames.Add(new Frame
      {
        Time = time * scaleToMilliseconds / 1000000,
        Duration = defaultDuration / 1000000,
        Size = size,
        Offset = start + position
      });
      position += (int)size;
      time += defaultDuration / scaleToMilliseconds;
    }
  }

  static long ReadVariableInteger(byte[] data, ref int position, bool dropMarker)
  {
    int length = 1;
    while (length <= 8 && (data[position] & (0x80 >> (length - 1))) == 0)
      length++;
    long value = dropMarker ? data[position] & (0xFF >> length) : data[position];
    for (int index = 1; index < length; index++)
      value = value << 8 | data[position + index];
    position += length;
    return value;
  }

  static long ReadSignedVariableInteger(byte[] data, ref int position)
  {
    int start = position;
    long value = ReadVariableInteger(data, ref position, true);
    int length = position - start;
    return value - ((1L << (7 * length - 1)) - 1);
  }

  /// <summary>The segment's duration in milliseconds.</summary>
  public void getDuration(ref int pVal) => pVal = (int)(duration * timecodeScale / 1000000);

  public void getSampleCount(ref int sampleCount) => sampleCount = frames.Count;

  /// <summary>A frame's time and duration in milliseconds, its size and its offset in the file.</summary>
  public void getSampleInfo(int index, ref int posTime, ref int duration, ref int size, ref int start)
  {
    var frame = frames[index];
    posTime = (int)frame.Time;
    duration = (int)frame.Duration;
    size = (int)frame.Size;
    start = (int)frame.Offset;
  }
}
