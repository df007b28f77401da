/*
 * Defines what an explorer view offers, plus three controls that build views from other views.
 * MultiViewControl holds several views in one panel and lists each view's caption in its
 * SelectedItemBar. When the user picks a caption, the bar raises SelectedViewChanged.
 * MultiViewControl then deactivates the old view, swaps visibility through Show, and activates the
 * new view with the object it remembered. Every IExplorerControl member of MultiViewControl
 * forwards to the view now shown. PopupMessageBar attaches itself to a parent as a hidden strip.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	/// <summary>A view of the explorer: shows an object and keeps a selection of its own.</summary>
	public interface IExplorerControl
	{
		Control Control { get; }
		void Activate(IExplorerObject activatedObject);
		void Deactivate();
		void Refresh();
		ExplorerSelectionSet SelectionSet { get; }
		ISelectionProvider SelectionProvider { get; }
		void SetSelection(IExplorerObject selection, SetSelectionCallback callback);
		ICustomizer Customizer { get; }
		CommandProviderSet CommandProviders { get; }
	}

	/// <summary>A window (not a view) whose selection the explorer's commands work on.</summary>
	public interface ActiveControlObject
	{
		Control Control { get; }
		ICustomizer Customizer { get; }
		CommandProviderSet CommandProviders { get; }
		ExplorerSelectionSet SelectionSet { get; }
	}

	public interface IExplorerControlHelpContextProvider
	{
		string HelpContext { get; }
	}

	/// <summary>A view that a MultiViewControl shows and hides.</summary>
	public interface IMultiViewCompatibleControl
	{
		bool NeedsRefresh { get; set; }
		/// <summary>
		/// Show calls these in a fixed order: PreHide on the old view, PreShow on the new one, the
		/// visibility swap, PostHide on the old view, then PostShow on the new one.
		/// </summary>
		void PreShow();
		void PostShow();
		void PreHide();
		void PostHide();
	}

	/// <summary>Decides which grid cells act as links, and what a click on one does.</summary>
	public interface IHotCellHandler
	{
		bool IsHotCell(IExplorerObject row, PropertyDefinition propDef, object value);
		void OnHotCellClicked(IExplorerObject row, PropertyDefinition propDef, object value);
		string GetHotCellToolTip(IExplorerObject row, PropertyDefinition propDef, object value, string currentToolTip);
	}

	public class SelectedViewChangedEventArgs : EventArgs
	{
		public SelectedViewChangedEventArgs(string name)
		{
			Name = name;
		}

		public string Name { get; private set; }
	}

	/// <summary>
	/// The bar above a view: the shown object's image and names, and a chooser of the views
	/// (shown when there are several, or always with ShowSingleViewName).
	/// </summary>
	public class SelectedItemBar : UserControl
	{
		private readonly PictureBox m_image = new PictureBox();
		private readonly PictureBox m_image2 = new PictureBox();
		private readonly PictureBox m_supplementaryImage = new PictureBox();
		private readonly System.Windows.Forms.Label m_label = new System.Windows.Forms.Label();
		private readonly System.Windows.Forms.Label m_label2 = new System.Windows.Forms.Label();
		private readonly ComboBox m_views = new ComboBox();
		private readonly ToolTip m_toolTip = new ToolTip();
		private bool m_showSingleViewName;
		/// <summary>
		/// Set while the bar fills or empties its list, so that index changes made by code don't
		/// raise SelectedViewChanged.
		/// </summary>
		private bool m_filling;

		public event EventHandler<SelectedViewChangedEventArgs> SelectedViewChanged;

		public SelectedItemBar()
		{
			Height = 24;
			Dock = DockStyle.Top;
			BackColor = SystemColors.ControlDark;
			ForeColor = SystemColors.ControlLightLight;
			m_image.Size = m_image2.Size = m_supplementaryImage.Size = new Size(16, 16);
			m_image.Location = new Point(4, 4);
			m_label.AutoSize = true;
			m_label.Font = new Font(Font, FontStyle.Bold);
			m_label.Location = new Point(24, 5);
			m_label2.AutoSize = true;
			m_views.DropDownStyle = ComboBoxStyle.DropDownList;
			m_views.Width = 160;
			m_views.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			// Anchored right, the chooser keeps its 2-pixel gap from the right edge as the bar is
			// resized.
			m_views.Location = new Point(Width - m_views.Width - 2, 1);
			m_views.Visible = false;
			m_views.SelectedIndexChanged += OnViewChosen;
			// The second image, second label and supplementary image are placed after the first
			// label's width, so a new label text must rearrange them. The Label setter relies on
			// this handler instead of calling Arrange itself.
			m_label.TextChanged += delegate { Arrange(); };
			Controls.AddRange(new Control[] { m_image, m_label, m_image2, m_label2, m_supplementaryImage, m_views });
		}

		public string Label
		{
			get { return m_label.Text; }
			set { m_label.Text = value; }
		}

		public string Label2
		{
			get { return m_label2.Text; }
			set { m_label2.Text = value; Arrange(); }
		}

		public Image Image
		{
			get { return m_image.Image; }
			set { m_image.Image = value; }
		}

		public Image Image2
		{
			get { return m_image2.Image; }
			set { m_image2.Image = value; Arrange(); }
		}

		public Image SupplementaryImage
		{
			get { return m_supplementaryImage.Image; }
			set { m_supplementaryImage.Image = value; Arrange(); }
		}

		public string ToolTip
		{
			get { return m_toolTip.GetToolTip(m_label); }
			set { m_toolTip.SetToolTip(m_label, value); }
		}

		public string ToolTip2
		{
			get { return m_toolTip.GetToolTip(m_label2); }
			set { m_toolTip.SetToolTip(m_label2, value); }
		}

		public string SupplementaryImageToolTip
		{
			get { return m_toolTip.GetToolTip(m_supplementaryImage); }
			set { m_toolTip.SetToolTip(m_supplementaryImage, value); }
		}

		public bool ShowSingleViewName
		{
			get { return m_showSingleViewName; }
			set { m_showSingleViewName = value; UpdateChooser(); }
		}

		/// <summary>The name of the chosen view, or null.</summary>
		public string SelectedView
		{
			get { return m_views.SelectedItem as string; }
			// Assigning a listed name outside filling raises SelectedViewChanged, so a
			// MultiViewControl switches views as if the user had chosen it.
			set { m_views.SelectedItem = value; }
		}

		public void AddView(string name)
		{
			m_filling = true;
			m_views.Items.Add(name);
			// The first name added becomes selected while m_filling is set, so no event is raised
			// for it. MultiViewControl shows its first view on its own.
			if (m_views.SelectedIndex < 0)
				m_views.SelectedIndex = 0;
			m_filling = false;
			UpdateChooser();
		}

		public void RemoveAllViews()
		{
			m_filling = true;
			m_views.Items.Clear();
			m_filling = false;
			UpdateChooser();
		}

		private void UpdateChooser()
		{
			// For example, with one view and ShowSingleViewName false, the chooser is hidden. With
			// no views, it is hidden in every case.
			m_views.Visible = m_views.Items.Count > 1 || (m_showSingleViewName && m_views.Items.Count == 1);
		}

		private void Arrange()
		{
			// Worked example: the label sits at Left 24 with a preferred width of 100, so x is
			// 132. The second image is placed at 132, and the second label at 152 if that image is
			// set, else at 132. The supplementary image goes 4 pixels past the second label's
			// text.
			int x = m_label.Left + m_label.PreferredWidth + 8;
			m_image2.Location = new Point(x, 4);
			m_image2.Visible = m_image2.Image != null;
			if (m_image2.Image != null)
				x += 20;
			m_label2.Location = new Point(x, 5);
			m_supplementaryImage.Location = new Point(m_label2.Left + m_label2.PreferredWidth + 4, 4);
		}

		private void OnViewChosen(object sender, EventArgs e)
		{
			EventHandler<SelectedViewChangedEventArgs> handler = SelectedViewChanged;
			// Only choices made outside filling are passed on, and none while nothing is selected,
			// as after the list is cleared.
			if (!m_filling && handler != null && m_views.SelectedItem != null)
				handler(this, new SelectedViewChangedEventArgs((string)m_views.SelectedItem));
		}
	}

	/// <summary>
	/// A view that holds several views of one object (for a folder: its files, its products ...):
	/// the caption bar chooses the one shown; the others are hidden and deactivated.
	/// </summary>
	public class MultiViewControl : UserControl, IExplorerControl
	{
		private class View
		{
			public IExplorerControl Control;
			/// <summary>
			/// The caption is the key OnSelectedViewChanged matches the bar's choice against.
			/// </summary>
			public string Caption;
			public Type ObjectType;
		}

		private readonly SelectedItemBar m_captionBar = new SelectedItemBar();
		private readonly Panel m_body = new Panel();
		private readonly ArrayList m_views = new ArrayList();
		private View m_active;
		/// <summary>
		/// The object last activated is kept so that a view chosen later can be activated with it.
		/// </summary>
		private IExplorerObject m_object;

		public MultiViewControl()
		{
			m_body.Dock = DockStyle.Fill;
			// The body is added before the bar so that docking gives the bar the top strip and
			// lets the body fill what remains.
			Controls.Add(m_body);
			Controls.Add(m_captionBar);
			m_captionBar.SelectedViewChanged += OnSelectedViewChanged;
		}

		public SelectedItemBar CaptionBar
		{
			get { return m_captionBar; }
		}

		/// <summary>Adds a view of objects of objectType; the first view added is shown first.</summary>
		public void AddView(IExplorerControl control, string caption, Type objectType, bool enabled)
		{
			View view = new View();
			view.Control = control;
			view.Caption = caption;
			view.ObjectType = objectType;
			m_views.Add(view);
			control.Control.Dock = DockStyle.Fill;
			// Each view starts hidden. Only the first one added is shown at once, and it is not
			// activated until Activate is called.
			control.Control.Visible = false;
			m_body.Controls.Add(control.Control);
			m_captionBar.AddView(caption);
			if (m_active == null)
				Show(view);
		}

		public IExplorerControl GetActiveControl()
		{
			return m_active == null ? null : m_active.Control;
		}

		public Control Control
		{
			get { return this; }
		}

		public void Activate(IExplorerObject activatedObject)
		{
			// Only the view shown is activated. The others get the object only when they are
			// chosen.
			m_object = activatedObject;
			if (m_active != null)
				m_active.Control.Activate(activatedObject);
		}

		public void Deactivate()
		{
			if (m_active != null)
				m_active.Control.Deactivate();
			m_object = null;
		}

		/// <summary>
		/// Implemented explicitly because Control.Refresh already exists. Calling Refresh through a
		/// MultiViewControl reference repaints the control instead of refreshing the active view.
		/// </summary>
		void IExplorerControl.Refresh()
		{
			if (m_active != null)
				m_active.Control.Refresh();
		}

		public ExplorerSelectionSet SelectionSet
		{
			// These forwarding members return null until a view has been added.
			get { return m_active == null ? null : m_active.Control.SelectionSet; }
		}

		public ISelectionProvider SelectionProvider
		{
			get { return m_active == null ? null : m_active.Control.SelectionProvider; }
		}

		public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
		{
			if (m_active != null)
				m_active.Control.SetSelection(selection, callback);
		}

		public ICustomizer Customizer
		{
			get { return m_active == null ? null : m_active.Control.Customizer; }
		}

		public CommandProviderSet CommandProviders
		{
			get { return m_active == null ? null : m_active.Control.CommandProviders; }
		}

		/// <summary>Raised when another view is shown.</summary>
		public event EventHandler ActiveViewChanged;

		private void OnSelectedViewChanged(object sender, SelectedViewChangedEventArgs e)
		{
			foreach (View view in m_views)
			{
				// Choosing the caption already shown does nothing. With duplicate captions, the
				// first one that isn't active wins.
				if (view.Caption == e.Name && view != m_active)
				{
					IExplorerObject shown = m_object;
					// The old view is deactivated only when an object is shown, so every Activate
					// stays paired with a Deactivate.
					if (m_active != null && shown != null)
						m_active.Control.Deactivate();
					Show(view);
					if (shown != null)
					{
						try
						{
							view.Control.Activate(shown);
						}
						catch (Exception ex)
						{
							// A failing Activate is reported, yet the switch still completes and
							// ActiveViewChanged is still raised.
							Connectivity.Common.CommonMessageBox.Show(ex);
						}
					}
					EventHandler handler = ActiveViewChanged;
					if (handler != null)
						handler(this, EventArgs.Empty);
					return;
				}
			}
		}

		private void Show(View view)
		{
			IMultiViewCompatibleControl oldView = m_active == null ? null : m_active.Control as IMultiViewCompatibleControl;
			IMultiViewCompatibleControl newView = view.Control as IMultiViewCompatibleControl;
			if (oldView != null)
				oldView.PreHide();
			if (newView != null)
				newView.PreShow();
			// The old view is hidden before the new one is shown.
			if (m_active != null)
				m_active.Control.Control.Visible = false;
			view.Control.Control.Visible = true;
			if (oldView != null)
				oldView.PostHide();
			// m_active changes before PostShow, so GetActiveControl already returns the new view
			// during that call.
			m_active = view;
			if (newView != null)
				newView.PostShow();
		}
	}

	/// <summary>A message strip shown at the top of a control; it may push the control's contents down.</summary>
	public class PopupMessageBar : System.Windows.Forms.Label
	{
		public PopupMessageBar(Control parent)
		{
			AutoSize = false;
			Height = 22;
			Dock = DockStyle.Top;
			BackColor = SystemColors.Info;
			ForeColor = SystemColors.InfoText;
			TextAlign = ContentAlignment.MiddleLeft;
			Cursor = Cursors.Hand;
			Visible = false;
			parent.Controls.Add(this);
			// BringToFront puts the bar at the front of the parent's children, so it covers them
			// when undocked.
			BringToFront();
		}

		public string Message
		{
			get { return Text; }
			set { Text = value; }
		}

		/// <summary>When set, the bar takes its own space (docked) instead of covering the parent's contents.</summary>
		public bool ResizeParent
		{
			get { return Dock == DockStyle.Top; }
			// Undocked, the bar no longer stretches, so it takes the parent's width. For example,
			// with ResizeParent false on a 300-pixel parent, it overlays the contents at a width
			// of 300. Without a parent, its width is kept.
			set { Dock = value ? DockStyle.Top : DockStyle.None; Width = Parent == null ? Width : Parent.Width; }
		}
	}
}
