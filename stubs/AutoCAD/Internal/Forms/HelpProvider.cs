// Stands in for the CAD host's Internal.Forms.HelpProvider: help for a dialog's controls, shown as a plain message.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Internal.Forms
{
	public partial class HelpProvider
	{
		readonly Dictionary<object, int> ids = new Dictionary<object, int>();

		public HelpProvider() { }
		public string HelpFileName { get; set; }
		public string HelpPrefix { get; set; }
		public string HelpTopic { get; set; }

		public void Add(object control, int helpId) { ids[control] = helpId; }

		public void InvokeHelp() { InvokeHelp(HelpTopic); }

		// There is no help file here: the topic that would be shown is named.
		public void InvokeHelp(string topic)
		{
			string name = (HelpPrefix ?? "") + (topic ?? "");
			MessageBox.Show("Help topic: " + name + (string.IsNullOrEmpty(HelpFileName) ? "" : " (" + HelpFileName + ")"), "Help");
		}
	}
}
