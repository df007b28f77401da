// Stands in for the 3D CAD host program: loads add-in assemblies, activates their ApplicationAddInServer classes
// and runs console commands (press a button by name, record and replay a transcript, open a document, list the menus).
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace InventorHost
{
    public class Host
    {
        private readonly Inventor.Application m_application = new Inventor.Application();
        private readonly List<Inventor.ApplicationAddInServer> m_addIns = new List<Inventor.ApplicationAddInServer>();
        private readonly TextWriter m_out;
        private readonly Transcript m_transcript;

        public Host(TextWriter output)
        {
            m_out = output;
            m_transcript = new Transcript(m_application, output);
        }

        public Inventor.Application Application
        {
            get { return m_application; }
        }

        /// <summary>Activates every public ApplicationAddInServer class of the assembly file; returns how many.</summary>
        public int Load(string assemblyPath)
        {
            // The host finds an add-in through its registration and creates only the class named
            // there. This stub instead creates every public, non-abstract class in the assembly
            // that implements ApplicationAddInServer.
            Assembly assembly = Assembly.LoadFrom(Path.GetFullPath(assemblyPath));
            int count = 0;
            foreach (Type type in assembly.GetExportedTypes())
            {
                if (!type.IsClass || type.IsAbstract || !typeof(Inventor.ApplicationAddInServer).IsAssignableFrom(type))
                    continue;
                Activate((Inventor.ApplicationAddInServer)Activator.CreateInstance(type));
                m_out.WriteLine("activated " + type.FullName);
                count++;
            }
            return count;
        }

        public void Activate(Inventor.ApplicationAddInServer addIn)
        {
            // Passes true for FirstTime on every activation. The host passes true only the first
            // time an add-in is loaded, which is when the add-in is meant to create its lasting
            // user interface.
            addIn.Activate(new Inventor.ApplicationAddInSite(m_application), true);
            m_addIns.Add(addIn);
        }

        /// <summary>Deactivates the add-ins, last first.</summary>
        public void Unload()
        {
            m_transcript.Stop();
            for (int i = m_addIns.Count - 1; i >= 0; i--)
                m_addIns[i].Deactivate();
            m_addIns.Clear();
        }

        /// <summary>Runs one console command; false for "quit".</summary>
        public bool Run(string line)
        {
            string[] words = line.Trim().Split(new[] { ' ' }, 2);
            string arg = words.Length > 1 ? words[1].Trim() : string.Empty;
            try
            {
                switch (words[0].ToLowerInvariant())
                {
                    case "":
                        break;
                    case "quit":
                    case "exit":
                        return false;
                    case "load":
                        if (Load(arg) == 0)
                            m_out.WriteLine("no add-in in " + arg);
                        break;
                    case "buttons":
                        foreach (Inventor.ButtonDefinition def in m_application.CommandManager.ControlDefinitions)
                            m_out.WriteLine(string.Format("{0}\t{1}\t{2}", def.InternalName, def.DisplayName, def.Enabled ? "enabled" : "disabled"));
                        break;
                    case "menu":
                        PrintBar(m_application.UserInterfaceManager.CommandBars[arg == "" ? "AppFileMenu" : arg], "");
                        break;
                    case "press":
                        Inventor.ButtonDefinition button = FindButton(arg);
                        if (button == null)
                            m_out.WriteLine("no button " + arg);
                        else if (!button.Execute())
                            m_out.WriteLine(button.DisplayName + " is disabled");
                        break;
                    case "record":
                        m_transcript.Stop();
                        m_transcript.Record(arg);
                        break;
                    case "stop":
                        if (!m_transcript.Recording)
                            m_out.WriteLine("not recording");
                        m_transcript.Stop();
                        break;
                    case "replay":
                        if (m_transcript.Recording)
                            m_out.WriteLine("stop recording first");
                        else
                            m_out.WriteLine("replayed " + m_transcript.Replay(arg) + " change(s)");
                        break;
                    case "open":
                        Inventor.Document doc = m_application.Documents.Open(arg, true);
                        m_out.WriteLine("opened " + doc.DisplayName + " (" + doc.DocumentType + ")");
                        break;
                    case "close":
                        if (m_application.ActiveDocument == null)
                            m_out.WriteLine("no document");
                        else
                            m_application.ActiveDocument.Close(true);
                        break;
                    default:
                        m_out.WriteLine("commands: load <dll> | buttons | menu [bar] | press <name> | record <file> | stop | replay <file> | open <file> | close | quit");
                        break;
                }
            }
            catch (Exception e)
            {
                m_out.WriteLine("error: " + e.Message);
            }
            return true;
        }

        /// <summary>By internal name, else by display name without the dots ("Log In").</summary>
        private Inventor.ButtonDefinition FindButton(string name)
        {
            foreach (Inventor.ButtonDefinition def in m_application.CommandManager.ControlDefinitions)
                if (def.InternalName == name || def.DisplayName.TrimEnd('.') == name.TrimEnd('.'))
                    return def;
            return null;
        }

        private void PrintBar(Inventor.CommandBar bar, string indent)
        {
            foreach (Inventor.CommandBarControl ctl in bar.Controls)
            {
                string state = ctl.ControlDefinition == null ? "" : (ctl.ControlDefinition.Enabled ? "" : " (disabled)");
                m_out.WriteLine(indent + ctl.index + " " + ctl.DisplayName + state);
                if (ctl.CommandBar != null)
                    PrintBar(ctl.CommandBar, indent + "  ");
            }
        }
    }
}
