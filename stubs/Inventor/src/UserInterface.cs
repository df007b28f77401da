// Stands in for the 3D CAD host's user interface: command bars (menus), their controls and button definitions.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Inventor
{
    public enum CommandTypesEnum
    {
        kShapeEditCmdType = 1,
        kQueryOnlyCmdType = 2,
        kFilePropertyEditCmdType = 4,
        kUpdateWithReferencesCmdType = 8,
        kNonShapeEditCmdType = 16,
    }

    public enum ButtonDisplayEnum
    {
        kNoTextWithIcon = 33537,
        kAlwaysDisplayText = 33538,
        kDisplayTextInLearningMode = 33539,
    }

    public enum CommandBarTypeEnum
    {
        kRegularCommandBar = 27393,
        kPopUpCommandBar = 27394,
        kTrayableCommandBar = 27395,
    }

    public delegate void ButtonDefinitionSink_OnExecuteEventHandler(NameValueMap Context);

    public partial class CommandManager
    {
        public ControlDefinitions ControlDefinitions { get; } = new ControlDefinitions();
    }

    /// <summary>The host's commands, by internal name.</summary>
    public partial class ControlDefinitions : IEnumerable
    {
        /// <summary>
        /// Starts empty, whereas the host's command manager already holds the host's own built-in
        /// commands; so in this stub, looking up a built-in command by its internal name throws.
        /// </summary>
        private readonly List<ButtonDefinition> m_list = new List<ButtonDefinition>();

        /// <summary>Throws when the internal name is taken.</summary>
        public ButtonDefinition AddButtonDefinition(string DisplayName, string InternalName, CommandTypesEnum Classification,
            object ClientId, string DescriptionText, string ToolTipText, object StandardIcon, object LargeIcon,
            ButtonDisplayEnum ButtonDisplay)
        {
            if (m_list.Exists(b => b.InternalName == InternalName))
                throw new ArgumentException("A command named " + InternalName + " exists already.");
            // Classification and ButtonDisplay are ignored by this stub, while the host uses them
            // for the command's kind and for whether the button shows its text beside the icon.
            ButtonDefinition def = new ButtonDefinition(DisplayName, InternalName, Convert.ToString(ClientId), DescriptionText,
                ToolTipText, StandardIcon, LargeIcon);
            m_list.Add(def);
            return def;
        }

        /// <summary>Throws when no command has that internal name.</summary>
        public ButtonDefinition this[string InternalName]
        {
            get
            {
                ButtonDefinition def = m_list.Find(b => b.InternalName == InternalName);
                if (def == null)
                    throw new ArgumentException("No command named " + InternalName);
                return def;
            }
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return new List<ButtonDefinition>(m_list).GetEnumerator();
        }
    }

    public partial class ButtonDefinition
    {
        internal ButtonDefinition(string displayName, string internalName, string clientId, string description,
            string toolTip, object standardIcon, object largeIcon)
        {
            DisplayName = displayName;
            InternalName = internalName;
            ClientId = clientId;
            DescriptionText = description;
            ToolTipText = toolTip;
            StandardIcon = standardIcon;
            LargeIcon = largeIcon;
            Enabled = true;
        }

        public string DisplayName { get; private set; }
        public string InternalName { get; private set; }
        public string ClientId { get; private set; }
        public string DescriptionText { get; private set; }
        public string ToolTipText { get; private set; }
        public object StandardIcon { get; private set; }
        public object LargeIcon { get; private set; }
        public bool Enabled { get; set; }
        public bool Pressed { get; set; }

        public event ButtonDefinitionSink_OnExecuteEventHandler OnExecute;

        /// <summary>What a click does: raises OnExecute while the command is enabled.</summary>
        public bool Execute()
        {
            if (!Enabled)
                return false;
            Pressed = true;
            ButtonDefinitionSink_OnExecuteEventHandler handler = OnExecute;
            if (handler != null)
                handler(new NameValueMap());
            return true;
        }
    }

    public partial class UserInterfaceManager
    {
        public CommandBars CommandBars { get; } = new CommandBars();
    }

    /// <summary>The host's menus and toolbars by internal name; the file menus exist from the start.</summary>
    public partial class CommandBars : IEnumerable
    {
        private readonly List<CommandBar> m_list = new List<CommandBar>();

        internal CommandBars()
        {
            // Each file menu in this stub holds only these four plain controls, with no button
            // definitions behind them. The host's file menus hold many more commands.
            foreach (string menu in new[] { "AppFileMenu", "AssemblyFileMenu", "PartFileMenu", "PresentationFileMenu", "DrawingMangerFileMenu" })
            {
                CommandBar bar = new CommandBar("File", menu, CommandBarTypeEnum.kPopUpCommandBar);
                foreach (string cmd in new[] { "AppFileNewCmd", "AppFileOpenCmd", "AppProjectsCmd", "AppExitCmd" })
                    bar.Controls.AddPlain(cmd);
                m_list.Add(bar);
            }
        }

        /// <summary>Throws when there is no bar of that name.</summary>
        public CommandBar this[string InternalName]
        {
            get
            {
                CommandBar bar = m_list.Find(b => b.InternalName == InternalName);
                if (bar == null)
                    throw new ArgumentException("No command bar named " + InternalName);
                return bar;
            }
        }

        /// <summary>Throws when the internal name is taken.</summary>
        public CommandBar Add(string DisplayName, string InternalName, CommandBarTypeEnum BarType, object ClientId)
        {
            if (m_list.Exists(b => b.InternalName == InternalName))
                throw new ArgumentException("A command bar named " + InternalName + " exists already.");
            CommandBar bar = new CommandBar(DisplayName, InternalName, BarType);
            m_list.Add(bar);
            return bar;
        }

        public IEnumerator GetEnumerator()
        {
            return new List<CommandBar>(m_list).GetEnumerator();
        }
    }

    public partial class CommandBar
    {
        internal CommandBar(string displayName, string internalName, CommandBarTypeEnum type)
        {
            DisplayName = displayName;
            InternalName = internalName;
            BarType = type;
            Controls = new CommandBarControls();
        }

        public string DisplayName { get; private set; }
        public string InternalName { get; private set; }
        public CommandBarTypeEnum BarType { get; private set; }
        public CommandBarControls Controls { get; private set; }
    }

    /// <summary>Controls of one bar, in order; index is 1-based.</summary>
    public partial class CommandBarControls : IEnumerable
    {
        private readonly List<CommandBarControl> m_list = new List<CommandBarControl>();

        public int Count
        {
            get { return m_list.Count; }
        }

        /// <summary>Throws when no control has that internal name.</summary>
        public CommandBarControl this[string InternalName]
        {
            get
            {
                CommandBarControl ctl = m_list.Find(c => c.InternalName == InternalName);
                if (ctl == null)
                    throw new ArgumentException("No control named " + InternalName);
                return ctl;
            }
        }

        /// <summary>Enumerates a copy, so controls may be deleted meanwhile.</summary>
        public IEnumerator GetEnumerator()
        {
            return new List<CommandBarControl>(m_list).GetEnumerator();
        }

        /// <summary>Before is the index of the control to insert in front of; 0 appends.</summary>
        public CommandBarControl AddButton(ButtonDefinition ButtonDefinition, int Before)
        {
            return Insert(new CommandBarControl(this, ButtonDefinition.InternalName, ButtonDefinition.DisplayName, ButtonDefinition, null), Before);
        }

        public CommandBarControl AddPopup(CommandBar CommandBar, int Before)
        {
            return Insert(new CommandBarControl(this, CommandBar.InternalName, CommandBar.DisplayName, null, CommandBar), Before);
        }

        internal void AddPlain(string internalName)
        {
            Insert(new CommandBarControl(this, internalName, internalName, null, null), 0);
        }

        private CommandBarControl Insert(CommandBarControl ctl, int before)
        {
            if (before < 0 || before > m_list.Count)
                throw new ArgumentOutOfRangeException("Before");
            if (before == 0)
                m_list.Add(ctl);
            else
                m_list.Insert(before - 1, ctl);
            return ctl;
        }

        internal int IndexOf(CommandBarControl ctl)
        {
            return m_list.IndexOf(ctl) + 1;
        }

        internal void Remove(CommandBarControl ctl)
        {
            m_list.Remove(ctl);
        }
    }

    public partial class CommandBarControl
    {
        private CommandBarControls m_parent;

        internal CommandBarControl(CommandBarControls parent, string internalName, string displayName,
            ButtonDefinition button, CommandBar popup)
        {
            m_parent = parent;
            InternalName = internalName;
            DisplayName = displayName;
            ControlDefinition = button;
            CommandBar = popup;
        }

        public string InternalName { get; private set; }
        public string DisplayName { get; private set; }
        public ButtonDefinition ControlDefinition { get; private set; }
        public CommandBar CommandBar { get; private set; }

        /// <summary>1-based position in its bar.</summary>
        public int index
        {
            get
            {
                if (m_parent == null)
                    throw new InvalidOperationException("The control is deleted.");
                return m_parent.IndexOf(this);
            }
        }

        public void Delete()
        {
            if (m_parent == null)
                throw new InvalidOperationException("The control is deleted.");
            m_parent.Remove(this);
            m_parent = null;
        }
    }
}
