// Stand-in for Syncfusion.Compression.Zip (not to use): a zip archive kept in memory, read and written
// through System.IO.Compression.
using System;
using System.Collections.Generic;
using System.IO;
using SysZip = System.IO.Compression;

namespace Syncfusion.Compression
{
    public enum CompressionLevel
    {
        NoCompression = 0,
        BestSpeed = 1,
        Normal = 6,
        Best = 9
    }
}

namespace Syncfusion.Compression.Zip
{
    public class ZipArchiveItem
    {
        public ZipArchiveItem(string itemName, Stream dataStream)
        {
            ItemName = itemName;
            DataStream = dataStream;
        }

        public string ItemName { get; }
        public Stream DataStream { get; }
    }

    public class ZipArchive
    {
        private readonly List<ZipArchiveItem> _items = new List<ZipArchiveItem>();

        public CompressionLevel DefaultCompressionLevel { get; set; } = CompressionLevel.Normal;

        public int Count => _items.Count;

        public ZipArchiveItem this[int index] => _items[index];

        /// <summary>Adds the file under its own name.</summary>
        public ZipArchiveItem AddFile(string fileName)
        {
            var item = new ZipArchiveItem(Path.GetFileName(fileName), new MemoryStream(File.ReadAllBytes(fileName)));
            _items.Add(item);
            return item;
        }

        /// <summary>Reads every entry of the zip stream into memory.</summary>
        public void Open(Stream stream, bool closeStream)
        {
            _items.Clear();
            using (var archive = new SysZip.ZipArchive(stream, SysZip.ZipArchiveMode.Read, !closeStream))
            {
                foreach (var entry in archive.Entries)
                {
                    if (string.IsNullOrEmpty(entry.Name))
                        continue;
                    var data = new MemoryStream();
                    using (var entryStream = entry.Open())
                        entryStream.CopyTo(data);
                    data.Position = 0;
                    _items.Add(new ZipArchiveItem(entry.FullName, data));
                }
            }
        }

        public void Save(string outputFileName, bool createFilePath)
        {
            if (createFilePath)
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(outputFileName)));
            using (var output = File.Create(outputFileName))
                Save(output, false);
        }

        public void Save(Stream stream, bool closeStream)
        {
            // Normal and Best both map to Optimal, so in this stub the two levels give the same
            // output, whereas Syncfusion's own compressor applies each level it is given.
            var level = DefaultCompressionLevel == CompressionLevel.NoCompression ? SysZip.CompressionLevel.NoCompression
                : DefaultCompressionLevel == CompressionLevel.BestSpeed ? SysZip.CompressionLevel.Fastest
                : SysZip.CompressionLevel.Optimal;
            using (var archive = new SysZip.ZipArchive(stream, SysZip.ZipArchiveMode.Create, !closeStream))
            {
                foreach (var item in _items)
                {
                    var entry = archive.CreateEntry(item.ItemName, level);
                    using (var entryStream = entry.Open())
                    {
                        item.DataStream.Position = 0;
                        item.DataStream.CopyTo(entryStream);
                    }
                }
            }
        }

        public void Close()
        {
            foreach (var item in _items)
                item.DataStream.Dispose();
            _items.Clear();
        }
    }
}
