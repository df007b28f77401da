// Stands in for the 3D CAD host's change manager: change definitions by client id, replay events, processors.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Inventor
{
    public delegate void ChangeDefinitionSink_OnReplayEventHandler(NameValueMap Context, out ChangeProcessor changeProcessor);

    public interface ChangeDefinitionSink_Event
    {
        event ChangeDefinitionSink_OnReplayEventHandler OnReplay;
    }

    /// <summary>Change definitions grouped by the client id of the add-in that made them.</summary>
    public partial class ChangeManager
    {
        private readonly Dictionary<string, ChangeDefinitions> m_byClient = new Dictionary<string, ChangeDefinitions>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The client's definitions; created on first use.</summary>
        public ChangeDefinitions Add(string ClientId)
        {
            ChangeDefinitions defs;
            if (!m_byClient.TryGetValue(ClientId, out defs))
            {
                defs = new ChangeDefinitions(ClientId);
                m_byClient.Add(ClientId, defs);
            }
            return defs;
        }

        /// <summary>Throws when the client has no definitions.</summary>
        public ChangeDefinitions this[string ClientId]
        {
            get
            {
                ChangeDefinitions defs;
                if (!m_byClient.TryGetValue(ClientId, out defs))
                    throw new ArgumentException("No change definitions for client " + ClientId);
                return defs;
            }
        }
    }

    public partial class ChangeDefinitions
    {
        private readonly List<ChangeDefinition> m_list = new List<ChangeDefinition>();

        internal ChangeDefinitions(string clientId)
        {
            ClientId = clientId;
        }

        public string ClientId { get; private set; }

        /// <summary>Throws when the internal name is taken.</summary>
        public ChangeDefinition Add(string InternalName, string DisplayName)
        {
            if (m_list.Exists(d => d.InternalName == InternalName))
                throw new ArgumentException("A change definition named " + InternalName + " exists already.");
            ChangeDefinition def = new ChangeDefinition(this, InternalName, DisplayName);
            m_list.Add(def);
            return def;
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        /// <summary>Throws when no definition has that internal name.</summary>
        public ChangeDefinition this[string InternalName]
        {
            get
            {
                ChangeDefinition def = m_list.Find(d => d.InternalName == InternalName);
                if (def == null)
                    throw new ArgumentException("No change definition named " + InternalName);
                return def;
            }
        }
    }

    public partial class ChangeDefinition : ChangeDefinitionSink_Event
    {
        internal ChangeDefinition(ChangeDefinitions parent, string internalName, string displayName)
        {
            ClientId = parent.ClientId;
            InternalName = internalName;
            DisplayName = displayName;
        }

        public string ClientId { get; private set; }
        public string InternalName { get; private set; }
        public string DisplayName { get; private set; }

        public event ChangeDefinitionSink_OnReplayEventHandler OnReplay;

        public ChangeProcessor CreateChangeProcessor()
        {
            return new ChangeProcessor(this);
        }

        /// <summary>What a transcript replay does: raises OnReplay; null when nobody handles it.</summary>
        public ChangeProcessor Replay(NameValueMap context)
        {
            ChangeDefinitionSink_OnReplayEventHandler handler = OnReplay;
            ChangeProcessor processor = null;
            if (handler != null)
                handler(context, out processor);
            // Only OnReplay is raised here, and the processor it yields is handed back without
            // being run, whereas the host goes on to drive the processor through its own events.
            return processor;
        }
    }

    public partial class ChangeProcessor
    {
        private static readonly Dictionary<int, ChangeProcessor> s_byId = new Dictionary<int, ChangeProcessor>();
        private static int s_lastId;

        internal ChangeProcessor(ChangeDefinition definition)
        {
            Definition = definition;
            Transact = true;
            lock (s_byId)
            {
                Id = ++s_lastId;
                s_byId.Add(Id, this);
            }
        }

        /// <summary>What native code knows the processor by.</summary>
        public int Id { get; private set; }
        public ChangeDefinition Definition { get; private set; }
        public bool Transact { get; set; }

        /// <summary>The processor with that id, or null.</summary>
        public static ChangeProcessor FromId(int id)
        {
            lock (s_byId)
            {
                ChangeProcessor processor;
                return s_byId.TryGetValue(id, out processor) ? processor : null;
            }
        }

        public static implicit operator ChangeProcessorObject(ChangeProcessor processor)
        {
            return processor == null ? null : new ChangeProcessorObject(processor);
        }
    }

    /// <summary>The processor as handed to native code: a struct holding its id.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public partial class ChangeProcessorObject
    {
        private int m_id;

        internal ChangeProcessorObject(ChangeProcessor processor)
        {
            m_id = processor.Id;
        }
    }
}
