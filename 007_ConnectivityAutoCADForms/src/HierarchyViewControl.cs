using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// Holds the model a HierarchyTreeView shows, the images of its item types and the check
	/// box view itself. Checks made in the view are written to the model; a change of the model
	/// (SetChecked) is reported through ModelChanged so the view follows it.
	/// </summary>
	public class HierarchyViewControl : UserControl
	{
		public delegate void ModelChangedHandlder(IEnumerator models, EventArgs e);

		private static readonly string[] m_types = { "Folder", "File", "Drawing", "Xref", "Component" };
		private static ImageList m_imageList;
		private IModel m_model;
		private readonly HierarchyTreeView m_view;

		public event ModelChangedHandlder ModelChanged;

		public HierarchyViewControl(IModel model)
		{
			m_model = model;
			m_view = new HierarchyTreeView(this);
			m_view.Dock = DockStyle.Fill;
			m_view.NodeStateChanged += OnNodeStateChanged;
			Controls.Add(m_view);
		}

		public IModel Model
		{
			get { return m_model; }
		}

		public HierarchyTreeView View
		{
			get { return m_view; }
		}

		public ImageList ImageList
		{
			get
			{
				if (m_imageList == null)
				{
					m_imageList = new ImageList();
					m_imageList.Images.Add(FrameworkImages.Draw(System.Drawing.Color.Goldenrod, "F"));
					m_imageList.Images.Add(FrameworkImages.Draw(System.Drawing.Color.SteelBlue, "f"));
					m_imageList.Images.Add(FrameworkImages.Draw(System.Drawing.Color.SeaGreen, "D"));
					m_imageList.Images.Add(FrameworkImages.Draw(System.Drawing.Color.MediumPurple, "X"));
					m_imageList.Images.Add(FrameworkImages.Draw(System.Drawing.Color.DarkOrange, "C"));
				}
				return m_imageList;
			}
		}

		/// <summary>The image of an item type; unknown types show as files.</summary>
		public static int GetImageIndex(string type)
		{
			int index = Array.IndexOf(m_types, type);
			return index < 0 ? 1 : index;
		}

		/// <summary>Sets items' check state in the model and tells the view.</summary>
		public void SetChecked(IList models, bool state)
		{
			foreach (IModel model in models)
				model.Checked = state;
			ModelChangedHandlder handler = ModelChanged;
			if (handler != null)
				handler(models.GetEnumerator(), EventArgs.Empty);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			m_view.ActivateView();
		}

		private void OnNodeStateChanged(object sender, NodeStateChangedEventArgs e)
		{
			if (e.Model != null)
				e.Model.Checked = e.State;
		}
	}
}
