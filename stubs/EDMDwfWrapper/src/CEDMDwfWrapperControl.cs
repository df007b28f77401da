// Stands in for the DWF view/markup ActiveX control: a managed control that shows a DWF file and saves it,
// raising the save events on every advised sink.
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace EDMDwfWrapper
{
    public class CEDMDwfWrapperControl : UserControl, IEDMDwfWrapperControl
    {
        /// <summary>Reason codes of SaveFileFailed.</summary>
        public const int ReasonCancelled = 1;
        public const int ReasonWriteFailed = 2;
        public const int ReasonReadOnly = 3;

        private readonly List<_IEDMDwfWrapperControlEvents> m_sinks = new List<_IEDMDwfWrapperControlEvents>();
        private readonly Label m_view = new Label();
        private string m_sourceFile;
        private bool m_allowEdit;
        private bool m_viewerCreated;

        public CEDMDwfWrapperControl()
        {
            m_view.Dock = DockStyle.Fill;
            m_view.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            Controls.Add(m_view);
        }

        public string SourceFile
        {
            get { return m_sourceFile; }
            set
            {
                m_sourceFile = value;
                Dirty = false;
                if (m_viewerCreated)
                    ShowFile();
            }
        }

        /// <summary>Set by the user's markups (or by the container); a save clears it.</summary>
        public bool Dirty { get; set; }

        public void CreateViewer(bool allowEdit)
        {
            m_allowEdit = allowEdit;
            m_viewerCreated = true;
            ShowFile();
        }

        /// <summary>
        /// Asks the sinks first (they may rename the target or cancel), then writes the viewed file
        /// to the target and reports the result.
        /// </summary>
        public void Save()
        {
            string fileName = m_sourceFile;
            if (!m_viewerCreated || !m_allowEdit)
            {
                RaiseFailed(fileName, ReasonReadOnly);
                return;
            }
            bool bContinue = true;
            foreach (_IEDMDwfWrapperControlEvents sink in m_sinks.ToArray())
            {
                bool sinkContinue;
                sink.BeginSaveFile(ref fileName, out sinkContinue);
                bContinue &= sinkContinue;
            }
            if (!bContinue)
            {
                RaiseFailed(fileName, ReasonCancelled);
                return;
            }
            try
            {
                if (!string.Equals(Path.GetFullPath(fileName), Path.GetFullPath(m_sourceFile), StringComparison.Ordinal))
                    File.Copy(m_sourceFile, fileName, true);
                else
                    File.SetLastWriteTimeUtc(fileName, DateTime.UtcNow);
            }
            catch (Exception)
            {
                RaiseFailed(fileName, ReasonWriteFailed);
                return;
            }
            Dirty = false;
            foreach (_IEDMDwfWrapperControlEvents sink in m_sinks.ToArray())
                sink.SaveFileComplete(fileName);
        }

        /// <summary>Connects an event sink (what a container's connection point does).</summary>
        public void Advise(_IEDMDwfWrapperControlEvents sink)
        {
            m_sinks.Add(sink);
        }

        public void Unadvise(_IEDMDwfWrapperControlEvents sink)
        {
            m_sinks.Remove(sink);
        }

        private void RaiseFailed(string fileName, int reason)
        {
            foreach (_IEDMDwfWrapperControlEvents sink in m_sinks.ToArray())
                sink.SaveFileFailed(fileName, reason);
        }

        private void ShowFile()
        {
            if (string.IsNullOrEmpty(m_sourceFile))
                m_view.Text = string.Empty;
            else if (!File.Exists(m_sourceFile))
                m_view.Text = "Cannot open " + m_sourceFile;
            else
                m_view.Text = Path.GetFileName(m_sourceFile) + (m_allowEdit ? " (markup)" : " (view only)");
        }
    }
}
