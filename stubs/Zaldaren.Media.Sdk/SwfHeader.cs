// Stands in for the maker's Zaldaren.SwfSource.SwfHeader: reads the header of an .swf file
// (uncompressed FWS or zlib-compressed CWS): version, frame size in twips, frame rate and count.
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;

namespace Zaldaren.SwfSource
{
    public sealed class SwfHeader
    {
        public int Version { get; private set; }
        public bool Compressed { get; private set; }
        /// <summary>The frame rectangle in twips (20 to the pixel).</summary>
        public Rectangle FrameSize { get; private set; }
        public float FrameRate { get; private set; }
        public int FrameCount { get; private set; }

        public static SwfHeader FromFile(string fileName)
        {
            using (var file = File.OpenRead(fileName))
            {
                return FromStream(file);
            }
        }

        public static SwfHeader FromStream(Stream stream)
        {
            var head = new byte[8];
            if (stream.Read(head, 0, 8) != 8 || head[1] != 'W' || head[2] != 'S' || (head[0] != 'F' && head[0] != 'C'))
            {
                throw new InvalidDataException("Not an SWF file (FWS or CWS signature expected).");
            }
            var header = new SwfHeader { Version = head[3], Compressed = head[0] == 'C' };
            Stream body = stream;
            if (header.Compressed)
            {
                // A zlib stream: two header bytes, then raw deflate data.
                stream.ReadByte();
                stream.ReadByte();
                body = new DeflateStream(stream, CompressionMode.Decompress, true);
            }
            var bits = new BitReader(body);
            int nbits = (int)bits.Read(5);
            int xmin = bits.ReadSigned(nbits);
            int xmax = bits.ReadSigned(nbits);
            int ymin = bits.ReadSigned(nbits);
            int ymax = bits.ReadSigned(nbits);
            header.FrameSize = Rectangle.FromLTRB(xmin, ymin, xmax, ymax);
            var rest = new byte[4];
            for (int i = 0; i < 4; i++)
            {
                int b = body.ReadByte();
                if (b < 0)
                    throw new InvalidDataException("SWF header is cut short.");
                rest[i] = (byte)b;
            }
            header.FrameRate = rest[1] + rest[0] / 256f;
            header.FrameCount = rest[2] | (rest[3] << 8);
            return header;
        }

        private sealed class BitReader
        {
            private readonly Stream stream;
            private int current;
            private int left;

            public BitReader(Stream stream)
            {
                this.stream = stream;
            }

            public uint Read(int count)
            {
                uint v = 0;
                for (int i = 0; i < count; i++)
                {
                    if (this.left == 0)
                    {
                        this.current = this.stream.ReadByte();
                        if (this.current < 0)
                            throw new InvalidDataException("SWF header is cut short.");
                        this.left = 8;
                    }
                    this.left--;
                    v = (v << 1) | (uint)((this.current >> this.left) & 1);
                }
                return v;
            }

            public int ReadSigned(int count)
            {
                uint v = this.Read(count);
                if (count > 0 && (v & (1u << (count - 1))) != 0)
                    v |= ~0u << count;
                return (int)v;
            }
        }
    }
}
