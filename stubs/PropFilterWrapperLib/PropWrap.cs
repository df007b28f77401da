// Stands in for the native COM property filter PropFilterWrapperLib (IPropWrap, PropWrapClass).
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace PropFilterWrapperLib
{
    public interface IPropWrap
    {
        void GetProperties(string path);
        int Size();
        void GetPropertyArray(out object sets, out object id, out object friendly, out object column, out object typeString,
            out object length, out object includeInDoc, out object searchSort, out object indexField, out object type, out object data);
    }

    /// <summary>
    /// Reads the properties it can from a file: the storage set (size, write and create time) of every file,
    /// and the OLE property sets (streams named "\u0005...") of a compound document (Office, 3D CAD files).
    /// </summary>
    public class PropWrapClass : IPropWrap
    {
        const string StorageSet = "b725f130-47ef-101a-a5f1-02608c9eebac";
        static readonly Dictionary<string, string[]> KnownNames = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase)
        {
            { "f29f85e0-4ff9-1068-ab91-08002b27b3d9", new[] { null, null, "Title", "Subject", "Author", "Keywords", "Comments", "Template", "LastAuthor", "Revision", "EditTime", "LastPrinted", "Created", "LastSaved", "PageCount", "WordCount", "CharCount", "Thumbnail", "AppName", "Security" } },
            { "d5cdd502-2e9c-101b-9397-08002b2cf9ae", new[] { null, null, "Category", "PresentationFormat", "ByteCount", "LineCount", "ParagraphCount", "SlideCount", "NoteCount", "HiddenCount", "MMClipCount", "ScaleCrop", "HeadingPairs", "TitlesOfParts", "Manager", "Company", "LinksUpToDate" } },
        };

        readonly List<Prop> props = new List<Prop>();

        class Prop
        {
            public string Set, Id, Name, TypeString;
            public uint Length, VType;
            public object Data;
        }

        public void GetProperties(string path)
        {
            props.Clear();
            FileInfo fi = new FileInfo(path);
            if (!fi.Exists) throw new FileNotFoundException(path);
            Add(StorageSet, 12, "FileSize", 20, fi.Length);
            Add(StorageSet, 14, "LastWrite", 64, fi.LastWriteTime.ToOADate());
            Add(StorageSet, 15, "CreateDate", 64, fi.CreationTime.ToOADate());
            byte[] bytes = System.IO.File.ReadAllBytes(path);
            try
            {
                foreach (byte[] stream in CompoundFile.PropertyStreams(bytes))
                    ReadPropertySet(stream);
            }
            catch (Exception)
            {
                // not a compound document or a damaged one: only the storage set is known
            }
        }

        public int Size()
        {
            return props.Count;
        }

        public void GetPropertyArray(out object sets, out object id, out object friendly, out object column, out object typeString,
            out object length, out object includeInDoc, out object searchSort, out object indexField, out object type, out object data)
        {
            int n = props.Count;
            string[] s = new string[n], i = new string[n], f = new string[n], c = new string[n], t = new string[n];
            uint[] l = new uint[n], vt = new uint[n];
            bool[] inc = new bool[n], ss = new bool[n], ix = new bool[n];
            object[] d = new object[n];
            for (int k = 0; k < n; k++)
            {
                Prop p = props[k];
                s[k] = p.Set; i[k] = p.Id; f[k] = p.Name; c[k] = p.Name; t[k] = p.TypeString;
                l[k] = p.Length; vt[k] = p.VType; d[k] = p.Data;
                inc[k] = true; ss[k] = true; ix[k] = p.VType == 30 || p.VType == 31 || p.VType == 8;
            }
            sets = s; id = i; friendly = f; column = c; typeString = t; length = l;
            includeInDoc = inc; searchSort = ss; indexField = ix; type = vt; data = d;
        }

        void Add(string set, uint pid, string name, uint vt, object value)
        {
            string ts;
            uint len;
            switch (vt)
            {
                case 2: case 3: case 16: case 17: case 18: case 19: case 22: ts = "int"; len = 4; break;
                case 20: case 21: ts = "bigint"; len = 8; break;
                case 4: case 5: case 6: ts = "float"; len = 8; break;
                case 11: ts = "bit"; len = 1; break;
                case 64: ts = "datetime"; len = 8; break;
                case 30: case 31: case 8: ts = "nvarchar"; len = (uint)((string)value).Length; break;
                default: ts = "image"; len = (uint)((byte[])value).Length; break;
            }
            props.Add(new Prop { Set = set, Id = pid.ToString(), Name = name, TypeString = ts, Length = len, VType = vt, Data = value });
        }

        void ReadPropertySet(byte[] b)
        {
            if (b.Length < 48 || BitConverter.ToUInt16(b, 0) != 0xFFFE) return;
            int sections = BitConverter.ToInt32(b, 24);
            for (int sct = 0; sct < sections && sct < 2; sct++)
            {
                Guid fmtid = new Guid(Slice(b, 28 + sct * 20, 16));
                int off = BitConverter.ToInt32(b, 44 + sct * 20);
                int count = BitConverter.ToInt32(b, off + 4);
                int codepage = 1252;
                var entries = new List<KeyValuePair<uint, int>>();
                for (int k = 0; k < count; k++)
                    entries.Add(new KeyValuePair<uint, int>(BitConverter.ToUInt32(b, off + 8 + k * 8), off + BitConverter.ToInt32(b, off + 12 + k * 8)));
                foreach (var e in entries)
                    if (e.Key == 1) codepage = BitConverter.ToUInt16(b, e.Value + 4);
                Dictionary<uint, string> dict = new Dictionary<uint, string>();
                foreach (var e in entries)
                    if (e.Key == 0) ReadDictionary(b, e.Value, codepage, dict);
                string set = fmtid.ToString();
                string[] known;
                KnownNames.TryGetValue(set, out known);
                if (sct == 1) known = null;
                foreach (var e in entries)
                {
                    if (e.Key < 2 || e.Key >= 0x80000000) continue;
                    string name;
                    if (!dict.TryGetValue(e.Key, out name))
                        name = known != null && e.Key < known.Length && known[e.Key] != null ? known[e.Key] : "Property" + e.Key;
                    uint vt = BitConverter.ToUInt16(b, e.Value);
                    int p = e.Value + 4;
                    object value;
                    switch (vt)
                    {
                        case 2: value = BitConverter.ToInt16(b, p); break;
                        case 3: case 22: value = BitConverter.ToInt32(b, p); break;
                        case 19: value = BitConverter.ToUInt32(b, p); break;
                        case 20: value = BitConverter.ToInt64(b, p); break;
                        case 4: value = BitConverter.ToSingle(b, p); break;
                        case 5: value = BitConverter.ToDouble(b, p); break;
                        case 11: value = BitConverter.ToInt16(b, p) != 0; break;
                        case 64:
                            long ft = BitConverter.ToInt64(b, p);
                            if (ft <= 0) continue;
                            DateTime dt = DateTime.FromFileTimeUtc(ft);
                            // editing time is a duration, not a date
                            if (dt.Year < 1900) continue;
                            value = dt.ToLocalTime().ToOADate(); break;
                        case 30:
                            value = Encoding.GetEncoding(codepage == 1200 ? 65001 : codepage).GetString(b, p + 4, BitConverter.ToInt32(b, p)).TrimEnd('\0'); break;
                        case 31:
                            value = Encoding.Unicode.GetString(b, p + 4, BitConverter.ToInt32(b, p) * 2).TrimEnd('\0'); break;
                        default: continue;
                    }
                    Add(set, e.Key, name, vt, value);
                }
            }
        }

        static void ReadDictionary(byte[] b, int p, int codepage, Dictionary<uint, string> dict)
        {
            int n = BitConverter.ToInt32(b, p);
            p += 4;
            for (int k = 0; k < n; k++)
            {
                uint pid = BitConverter.ToUInt32(b, p);
                int len = BitConverter.ToInt32(b, p + 4);
                p += 8;
                if (codepage == 1200)
                {
                    dict[pid] = Encoding.Unicode.GetString(b, p, len * 2).TrimEnd('\0');
                    p += len * 2;
                    p = (p + 3) & ~3;
                }
                else
                {
                    dict[pid] = Encoding.GetEncoding(codepage).GetString(b, p, len).TrimEnd('\0');
                    p += len;
                }
            }
        }

        static byte[] Slice(byte[] b, int start, int len)
        {
            byte[] r = new byte[len];
            Array.Copy(b, start, r, 0, len);
            return r;
        }
    }

    /// <summary>Minimal reader of the compound file (structured storage) format: the streams of the root storage.</summary>
    static class CompoundFile
    {
        public static IEnumerable<byte[]> PropertyStreams(byte[] f)
        {
            if (f.Length < 512 || BitConverter.ToUInt64(f, 0) != 0xE11AB1A1E011CFD0UL) yield break;
            int ss = 1 << BitConverter.ToUInt16(f, 30);
            int mss = 1 << BitConverter.ToUInt16(f, 32);
            int nFat = BitConverter.ToInt32(f, 44);
            int dirStart = BitConverter.ToInt32(f, 48);
            uint cutoff = BitConverter.ToUInt32(f, 56);
            int miniFatStart = BitConverter.ToInt32(f, 60);
            int difatStart = BitConverter.ToInt32(f, 68);
            // FAT sector list: 109 in the header, then the DIFAT chain
            var fatSectors = new List<int>();
            for (int k = 0; k < 109 && fatSectors.Count < nFat; k++) fatSectors.Add(BitConverter.ToInt32(f, 76 + k * 4));
            int d = difatStart;
            while (fatSectors.Count < nFat && d >= 0)
            {
                int o = 512 + d * ss;
                for (int k = 0; k < ss / 4 - 1 && fatSectors.Count < nFat; k++) fatSectors.Add(BitConverter.ToInt32(f, o + k * 4));
                d = BitConverter.ToInt32(f, o + ss - 4);
            }
            var fat = new List<int>();
            foreach (int s in fatSectors)
                for (int k = 0; k < ss / 4; k++) fat.Add(BitConverter.ToInt32(f, 512 + s * ss + k * 4));
            Func<int, byte[]> chain = start =>
            {
                var ms = new MemoryStream();
                for (int s = start, guard = 0; s >= 0 && s < fat.Count && guard < fat.Count; s = fat[s], guard++)
                    ms.Write(f, 512 + s * ss, Math.Min(ss, f.Length - (512 + s * ss)));
                return ms.ToArray();
            };
            byte[] dir = chain(dirStart);
            byte[] miniFatBytes = miniFatStart >= 0 ? chain(miniFatStart) : new byte[0];
            byte[] mini = chain(BitConverter.ToInt32(dir, 116));
            for (int e = 0; e + 128 <= dir.Length; e += 128)
            {
                int nameLen = BitConverter.ToUInt16(dir, e + 64);
                if (dir[e + 66] != 2 || nameLen < 4) continue;
                string name = Encoding.Unicode.GetString(dir, e, nameLen - 2);
                if (name[0] != '\u0005') continue;
                int start = BitConverter.ToInt32(dir, e + 116);
                long size = BitConverter.ToUInt32(dir, e + 120);
                byte[] data;
                if (size < cutoff)
                {
                    var ms = new MemoryStream();
                    for (int s = start, guard = 0; s >= 0 && s * 4 < miniFatBytes.Length && guard < miniFatBytes.Length; s = BitConverter.ToInt32(miniFatBytes, s * 4), guard++)
                        ms.Write(mini, s * mss, Math.Min(mss, mini.Length - s * mss));
                    data = ms.ToArray();
                }
                else data = chain(start);
                if (data.Length > size) Array.Resize(ref data, (int)size);
                yield return data;
            }
        }
    }
}
