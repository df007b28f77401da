/*
 * Builds a small compound file in memory, writes it to a temp file and checks the properties
 * IndexFiles.Index returns for it, and also for a plain text file. The helper lays out five
 * 512-byte blocks, the header and then sectors 0 to 3, so that a SummaryInformation stream holding
 * a title sits in the mini stream. The first test reads back the storage size and the title. The
 * second checks that a file with no property streams yields only storage-set properties, and that
 * a deleted path throws.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Connectivity.Indexing;
using Xunit;

public class IndexFilesTests
{
    [Fact]
    public void IndexReadsStorageAndSummaryPropertiesOfACompoundFile()
    {
        string path = Path.GetTempFileName();
        try
        {
            System.IO.File.WriteAllBytes(path, CompoundFileWithTitle("Bracket drawing"));
            FileProperties props = IndexFiles.Index(path);
            var list = props.Cast<FileProperty>().ToList();
            // Property 12 of the storage set is the size: the built file is 512 * 5 = 2560 bytes,
            // read back as a bigint.
            FileProperty size = list.Single(p => p.PropertySetID == "b725f130-47ef-101a-a5f1-02608c9eebac" && p.PropertyID == "12");
            Assert.Equal("bigint", size.DataType);
            Assert.Equal(2560L, size.Data.ValueI8);
            FileProperty title = list.Single(p => p.PropertySetID == "f29f85e0-4ff9-1068-ab91-08002b27b3d9" && p.PropertyID == "2");
            Assert.Equal("Title", title.ColumnName);
            Assert.Equal("nvarchar", title.DataType);
            Assert.Equal("Bracket drawing", title.Data.ValueLPSTR);
        }
        finally { System.IO.File.Delete(path); }
    }

    [Fact]
    public void IndexOfAPlainFileGivesOnlyTheStorageSetAndAMissingFileThrows()
    {
        string path = Path.GetTempFileName();
        try
        {
            System.IO.File.WriteAllText(path, "plain text");
            var list = IndexFiles.Index(path).Cast<FileProperty>().ToList();
            // A file with no property set streams yields three properties, every one from the
            // storage set.
            Assert.Equal(3, list.Count);
            Assert.All(list, p => Assert.Equal("b725f130-47ef-101a-a5f1-02608c9eebac", p.PropertySetID));
        }
        finally { System.IO.File.Delete(path); }
        // The finally block has already deleted the path, so Index reads a missing file; ThrowsAny
        // also accepts subclasses of IOException.
        Assert.ThrowsAny<IOException>(() => IndexFiles.Index(path));
    }

    // header, FAT (sector 0), directory (1), mini FAT (2), mini stream (3)
    static byte[] CompoundFileWithTitle(string title)
    {
        // Sector n starts at byte 512 * (n + 1), so the FAT is at 512, the directory at 1024, the
        // mini FAT at 1536 and the mini stream at 2048.
        byte[] f = new byte[512 * 5];
        // Writes the low n bytes of v at offset o, little-endian; a negative v fills the high
        // bytes with 0xFF, so -2 becomes FE FF FF FF.
        Action<int, long, int> put = (o, v, n) => { for (int k = 0; k < n; k++) f[o + k] = (byte)(v >> (8 * k)); };
        put(0, unchecked((long)0xE11AB1A1E011CFD0UL), 8);
        // Header signature above, then the format fields: 512-byte sectors (shift 9) and 64-byte
        // mini sectors (shift 6).
        put(24, 0x3E, 2); put(26, 3, 2); put(28, 0xFFFE, 2); put(30, 9, 2); put(32, 6, 2);
        // One FAT sector, the directory at sector 1, a mini stream cutoff of 4096, one mini FAT
        // sector at sector 2, and no DIFAT sectors (-2 ends the chain).
        put(44, 1, 4); put(48, 1, 4); put(56, 4096, 4); put(60, 2, 4); put(64, 1, 4); put(68, -2, 4); put(72, 0, 4);
        // The first DIFAT slot points at sector 0, the FAT; the other 108 slots are -1, unused.
        put(76, 0, 4);
        for (int k = 1; k < 109; k++) put(76 + k * 4, -1, 4);
        int fat = 512;
        // Sector 0 is marked -3 as a FAT sector, sectors 1 to 3 are each a one-sector chain ended
        // by -2, and the rest are -1, free.
        put(fat, -3, 4); put(fat + 4, -2, 4); put(fat + 8, -2, 4); put(fat + 12, -2, 4);
        for (int k = 4; k < 128; k++) put(fat + k * 4, -1, 4);
        // property set stream
        var ps = new MemoryStream();
        var w = new BinaryWriter(ps);
        // Byte order, version, system id, an all-zero class id and one section: 2 + 2 + 4 + 16 + 4
        // plus the 16-byte format id and the 4-byte offset make 48, the section offset written
        // next.
        w.Write((ushort)0xFFFE); w.Write((ushort)0); w.Write(0x00020005); w.Write(new byte[16]); w.Write(1);
        w.Write(new Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9").ToByteArray()); w.Write(48);
        byte[] text = Encoding.ASCII.GetBytes(title + "\0");
        // Rounds up to a multiple of 4: "Bracket drawing" plus its terminator is 16 bytes, so
        // textLen is 16.
        int textLen = (text.Length + 3) & ~3;
        // Section size: 8 for size and count, 16 for two id/offset pairs, 8 for the code page
        // value, 8 for the string's type and length, plus the text; that is 56 for this title, so
        // the stream is 104 bytes.
        w.Write(8 + 16 + 8 + 8 + textLen); w.Write(2);
        // Property 1 sits at section offset 24 (after 8 + 16), and property 2, the title, at 32
        // (after the 8-byte code page value).
        w.Write(1); w.Write(24); w.Write(2); w.Write(32);
        w.Write(2); w.Write((short)1252); w.Write((short)0);
        // Type 30 is a length-prefixed 8-bit string whose length counts the terminator; the
        // padding keeps the section at its declared size.
        w.Write(30); w.Write(text.Length); w.Write(text); w.Write(new byte[textLen - text.Length]);
        byte[] stream = ps.ToArray();
        int dir = 1024;
        // Writes a 128-byte directory entry: the UTF-16 name with terminator, its byte length at
        // +64, the object type at +66, no siblings or child (-1), the start sector at +116 and the
        // size at +120.
        Action<int, string, int, int, int> entry = (o, name, type, start, size) =>
        {
            byte[] n = Encoding.Unicode.GetBytes(name + "\0");
            Array.Copy(n, 0, f, o, n.Length); put(o + 64, n.Length, 2); f[o + 66] = (byte)type;
            put(o + 68, -1, 4); put(o + 72, -1, 4); put(o + 76, -1, 4); put(o + 116, start, 4); put(o + 120, size, 4);
        };
        entry(dir, "Root Entry", 5, 3, 512);
        // Makes entry 1, the summary stream, the root's child.
        put(dir + 76, 1, 4);
        // A stream entry (type 2) starting at mini sector 0; at 104 bytes it is below the 4096
        // cutoff, so it is read from the mini stream.
        entry(dir + 128, "\u0005SummaryInformation", 2, 0, stream.Length);
        int minifat = 1536;
        int chunks = (stream.Length + 63) / 64;
        // Chains the mini sectors: 104 bytes need 2 chunks, so entry 0 points to 1, entry 1 ends
        // with -2, and the rest are -1, free.
        for (int k = 0; k < 128; k++) put(minifat + k * 4, k < chunks - 1 ? k + 1 : (k == chunks - 1 ? -2 : -1), 4);
        Array.Copy(stream, 0, f, 2048, stream.Length);
        return f;
    }
}
