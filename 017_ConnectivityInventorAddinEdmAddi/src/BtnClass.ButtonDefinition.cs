using System;
using System.Drawing;
using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    partial class Button
    {
        /// <summary>
        /// Creates the host command under the given names and hooks its execute event to
        /// OnButtonExecute; Detach unhooks it again.
        /// </summary>
        public ButtonDefinition CreateButtonDefinition(string displayName, string internalName,
            CommandTypesEnum classification, string clientId, string description, string tooltip,
            Icon standardIcon, Icon largeIcon, ButtonDisplayEnum buttonDisplay)
        {
            ButtonDef = InventorApp.CommandManager.ControlDefinitions.AddButtonDefinition(displayName, internalName,
                classification, clientId, description, tooltip,
                IconToPicture(standardIcon), IconToPicture(largeIcon), buttonDisplay);
            ButtonHandler = new ButtonDefinitionSink_OnExecuteEventHandler(OnButtonExecute);
            ButtonDef.OnExecute += ButtonHandler;
            return ButtonDef;
        }
    }

    /// <summary>
    /// A picture object over a Windows Forms icon, as button definitions take their icons.
    /// Sizes are in HIMETRIC (0.01 mm), as picture objects report them.
    /// </summary>
    internal class IconPicture : stdole.IPictureDisp
    {
        private readonly Icon m_icon;

        public IconPicture(Icon icon)
        {
            m_icon = icon;
        }

        public Icon Icon
        {
            get { return m_icon; }
        }

        public int Handle
        {
            get { return unchecked((int)m_icon.Handle.ToInt64()); }
        }

        /// <summary>Icons carry no palette.</summary>
        public int hPal
        {
            get { return 0; }
            set { }
        }

        public short Type
        {
            // PICTYPE_ICON
            get { return 3; }
        }

        public int Width
        {
            get { return m_icon.Width * 2540 / 96; }
        }

        public int Height
        {
            get { return m_icon.Height * 2540 / 96; }
        }

        public void Render(int hdc, int x, int y, int cx, int cy, int xSrc, int ySrc, int cxSrc, int cySrc, IntPtr prcWBounds)
        {
            using (Graphics g = Graphics.FromHdc(new IntPtr(hdc)))
                g.DrawIcon(m_icon, new Rectangle(x, y, cx, cy));
        }
    }
}
