// Stands in for the 3D CAD host's transcripts: records the changes add-ins execute and replays them through
// their change definitions and the native transcript helper (stubs/EdmTranscriptWrapper).
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace InventorHost
{
    /// <summary>
    /// A transcript file holds one line per change: client id, internal name and what the change wrote to
    /// the script, tab-separated (backslash, tab and line breaks escaped).
    /// </summary>
    public class Transcript
    {
        private delegate void Recorder(int processorId, IntPtr script);

        // The add-ins' native helper; loaded by the add-in that uses it (found beside it or by its name).
        private const string Helper = "EdmTranscriptWrapper.dll";

        [DllImport(Helper)]
        private static extern void TranscriptRecorder(Recorder recorder);

        [DllImport(Helper)]
        private static extern int TranscriptReplay(int processorId, IntPtr inputs);

        private readonly Inventor.Application m_application;
        private readonly TextWriter m_out;
        private Recorder m_recorder; // kept here: native code calls it
        private string m_file;

        public Transcript(Inventor.Application application, TextWriter output)
        {
            m_application = application;
            m_out = output;
        }

        public bool Recording
        {
            get { return m_file != null; }
        }

        /// <summary>Starts a new transcript file; the changes executed from now on go into it.</summary>
        public void Record(string file)
        {
            File.WriteAllText(file, string.Empty);
            m_recorder = new Recorder(OnRecord);
            TranscriptRecorder(m_recorder);
            m_file = Path.GetFullPath(file);
            m_out.WriteLine("recording to " + m_file);
        }

        public void Stop()
        {
            if (m_file == null)
                return;
            TranscriptRecorder(null);
            m_out.WriteLine("recorded " + m_file);
            m_file = null;
            m_recorder = null;
        }

        private void OnRecord(int processorId, IntPtr script)
        {
            string inputs = script == IntPtr.Zero ? string.Empty : Marshal.PtrToStringBSTR(script);
            if (script != IntPtr.Zero)
                Marshal.FreeBSTR(script);
            Inventor.ChangeProcessor processor = Inventor.ChangeProcessor.FromId(processorId);
            if (processor == null || m_file == null)
                return;
            Inventor.ChangeDefinition def = processor.Definition;
            File.AppendAllText(m_file, def.ClientId + "\t" + def.InternalName + "\t" + Escape(inputs) + "\n");
            m_out.WriteLine("recorded change " + def.InternalName);
        }

        /// <summary>
        /// Replays each change of the file: the change definition's OnReplay gives a processor, which reads
        /// the recorded inputs, executes and terminates. Returns how many changes were replayed.
        /// </summary>
        public int Replay(string file)
        {
            if (!File.Exists(file))
            {
                m_out.WriteLine("no transcript " + file);
                return 0;
            }
            int replayed = 0;
            foreach (string line in File.ReadAllLines(file))
            {
                if (line.Length == 0)
                    continue;
                string[] parts = line.Split('\t');
                if (parts.Length != 3)
                {
                    m_out.WriteLine("not a transcript line: " + line);
                    continue;
                }
                Inventor.ChangeDefinition def;
                try
                {
                    def = m_application.ChangeManager[parts[0]][parts[1]];
                }
                catch (ArgumentException e)
                {
                    m_out.WriteLine("skipped: " + e.Message);
                    continue;
                }
                Inventor.ChangeProcessor processor = def.Replay(new Inventor.NameValueMap());
                if (processor == null)
                {
                    m_out.WriteLine("skipped: nobody replays " + def.InternalName);
                    continue;
                }
                string inputs = Unescape(parts[2]);
                IntPtr script = inputs.Length == 0 ? IntPtr.Zero : Marshal.StringToBSTR(inputs);
                try
                {
                    if (TranscriptReplay(processor.Id, script) == 0)
                    {
                        m_out.WriteLine("skipped: " + def.InternalName + " gave its processor no callbacks");
                        continue;
                    }
                }
                finally
                {
                    if (script != IntPtr.Zero)
                        Marshal.FreeBSTR(script);
                }
                m_out.WriteLine("replayed " + def.InternalName);
                replayed++;
            }
            return replayed;
        }

        private static string Escape(string s)
        {
            return s.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");
        }

        private static string Unescape(string s)
        {
            StringBuilder b = new StringBuilder(s.Length);
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '\\' && i + 1 < s.Length)
                {
                    c = s[++i];
                    c = c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c;
                }
                b.Append(c);
            }
            return b.ToString();
        }
    }
}
