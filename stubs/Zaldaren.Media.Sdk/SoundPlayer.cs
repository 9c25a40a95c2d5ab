// Stands in for the maker's sound device wrapper Zaldaren.Media.SoundPlayer. A plain stand-in with
// no audio output: FileName opens the file and reads its length (WAV from its RIFF header, MP3
// through NLayer), and a clock advances the position while "playing".
using System;
using System.IO;
using System.Text;

namespace Zaldaren.Media
{
    public class SoundPlayer
    {
        private readonly MediaClock clock = new MediaClock();
        private string fileName;
        private bool paused;

        public string FileName
        {
            get { return this.fileName; }
            set
            {
                this.CloseAudioDevices();
                this.clock.Duration = ReadDuration(value);
                this.fileName = value;
            }
        }

        public float DurationInMS
        {
            get { return this.clock.Duration; }
        }

        public float PositionInMS
        {
            get { return this.clock.Position; }
        }

        /// <summary>"playing", "paused" or "stopped" (also once the end is reached).</summary>
        public string Status
        {
            get
            {
                if (this.clock.Running)
                    return "playing";
                return this.paused ? "paused" : "stopped";
            }
        }

        /// <summary>Plays from the current position.</summary>
        public void Play()
        {
            if (this.fileName == null)
                throw new InvalidOperationException("No file is open.");
            this.paused = false;
            this.clock.Start();
        }

        public void Pause()
        {
            if (this.clock.Running)
            {
                this.clock.Pause();
                this.paused = true;
            }
        }

        public void Resume()
        {
            if (this.paused)
                this.Play();
        }

        /// <summary>Stops and keeps the position.</summary>
        public void Stop()
        {
            this.clock.Pause();
            this.paused = false;
        }

        /// <summary>Moves to the position in milliseconds; a playing sound goes on playing from there.</summary>
        public void ChangePosition(int milliseconds)
        {
            this.clock.Position = milliseconds;
        }

        public void CloseAudioDevices()
        {
            this.Stop();
            this.fileName = null;
            this.clock.Duration = 0;
            this.clock.Position = 0;
        }

        private static long ReadDuration(string fileName)
        {
            if (string.Equals(Path.GetExtension(fileName), ".mp3", StringComparison.OrdinalIgnoreCase))
            {
                using (var mpeg = new NLayer.MpegFile(fileName))
                {
                    return (long)mpeg.Duration.TotalMilliseconds;
                }
            }
            using (var reader = new BinaryReader(File.OpenRead(fileName)))
            {
                if (Encoding.ASCII.GetString(reader.ReadBytes(4)) != "RIFF")
                    throw new InvalidDataException(fileName + " is not a RIFF WAVE file.");
                reader.ReadUInt32();
                if (Encoding.ASCII.GetString(reader.ReadBytes(4)) != "WAVE")
                    throw new InvalidDataException(fileName + " is not a RIFF WAVE file.");
                long byteRate = 0;
                Stream s = reader.BaseStream;
                while (s.Position + 8 <= s.Length)
                {
                    string id = Encoding.ASCII.GetString(reader.ReadBytes(4));
                    uint length = reader.ReadUInt32();
                    long next = s.Position + length + (length & 1);
                    if (id == "fmt ")
                    {
                        reader.ReadBytes(8);
                        byteRate = reader.ReadUInt32();
                    }
                    else if (id == "data")
                    {
                        if (byteRate <= 0)
                            throw new InvalidDataException(fileName + " has no format chunk before its data.");
                        return length * 1000L / byteRate;
                    }
                    s.Position = next;
                }
                throw new InvalidDataException(fileName + " has no data chunk.");
            }
        }
    }
}
