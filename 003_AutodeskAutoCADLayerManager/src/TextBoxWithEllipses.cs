using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterGridTextBox : System.Windows.Forms.TextBox
	{
		/// <summary>
		/// Sends key messages straight to the key event path, so the hosting grid does not act on
		/// them first.
		/// </summary>
		protected override bool ProcessKeyMessage(ref Message m)
		{
			return ProcessKeyEventArgs(ref m);
		}
	}


	internal class TextBoxWithEllipses : System.Windows.Forms.UserControl
    {
        const int WM_GETDLGCODE = 0x0087;
        const int DLGC_WANTALLKEYS = 0x0004;
        const int WM_SETFOCUS = 0x0007;
        private System.Windows.Forms.Button button_;
		private FilterGridTextBox textBox_;
		private System.Windows.Forms.Button hiddenButton_;
		private System.ComponentModel.Container components = null;
        public TextBoxWithEllipses()
        {

            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			this.textBox_ = new FilterGridTextBox();
			this.button_ = new System.Windows.Forms.Button();
			this.hiddenButton_ = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// textBox_
			// 
			this.textBox_.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.textBox_.Cursor = System.Windows.Forms.Cursors.IBeam;
			this.textBox_.Location = new System.Drawing.Point(0, 0);
			this.textBox_.Name = "textBox_";
			this.textBox_.Size = new System.Drawing.Size(144, 13);
			this.textBox_.TabIndex = 0;
			this.textBox_.TabStop = false;
			this.textBox_.Text = "";
			// 
			// button_
			// 
			this.button_.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.button_.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_.Location = new System.Drawing.Point(144, 0);
			this.button_.Name = "button_";
			this.button_.Size = new System.Drawing.Size(24, 24);
			this.button_.TabIndex = 1;
			this.button_.Text = "...";
			// 
			// hiddenButton_
			// 
			this.hiddenButton_.Location = new System.Drawing.Point(0, 0);
			this.hiddenButton_.Name = "hiddenButton_";
			this.hiddenButton_.Size = new System.Drawing.Size(1, 1);
			this.hiddenButton_.TabIndex = 2;
			this.hiddenButton_.Text = "button1";
			this.hiddenButton_.Visible = false;
			// 
			// TextBoxWithEllipses
			// 
			this.Controls.Add(this.hiddenButton_);
			this.Controls.Add(this.button_);
			this.Controls.Add(this.textBox_);
			this.Name = "TextBoxWithEllipses";
			this.Size = new System.Drawing.Size(168, 32);
			this.ResumeLayout(false);

		}
        #endregion
        #region size
        ///<summary>
        ///We have to override this method - cause we are also setting the sizes of
        ///child controls on changing we size of the control. Look at code below..
        ///</summary>

        protected override void OnSizeChanged(EventArgs e)
        {
            // The button is kept square with the control's height and sits right of the text box,
            // e.g. 168 x 24 gives a 144-wide box and a 24 x 24 button at x 144.
            textBox_.Height = this.Height; 
            button_.Height = this.Height; //  button_ have Height := Me.Height
        
            int h = this.Height; 

            textBox_.Top = 0; // TextBox.Location = new Point(0,0)
            textBox_.Left = 0; // TextBox.Location.X = 0 
            textBox_.Width = this.Width - h; // Width of TextBox is equal to Width of UserControl minus h 

            button_.Width = h; // Width of button is equal to h
            button_.Left = textBox_.Right; // Button.Left is equal to TextBox.Right
            button_.Top = textBox_.Top;// Button.Top is equal to Textbox.Top, that is 0
            base.OnSizeChanged (e);
        }
        // We need access to TextBox object inside the User Control
        public TextBox TextBox
        {
            get{return this.textBox_; }
        }

        // We need access to Button object inside the User Control
        public Button Button
        {
            get{return this.button_; }
        }
        #endregion
        #region focus and GetDlgCode
        // 	Actually on visiting any row, we need to focus textBox in order to edit the content
        //	 on pressing Return , we need to activate Button, in order to invoke Click Event 

        protected override void OnVisibleChanged(EventArgs e)
        {
            button_.BackColor = Color.FromKnownColor(KnownColor.Control);
            // When neither child is enabled, the 1x1 hidden button is shown only long enough to
            // hold focus so keys still reach this control.
            hiddenButton_.Visible = false;
            if (this.Visible)
            {
                if (Button.Enabled)
                {
                    // Focus button
                    this.ActiveControl = Button;
                }
                else if (TextBox.Enabled)
                {
                    // Focus textbox
                    this.ActiveControl = TextBox;
                }
                else
                {
                    // Focus hidden button
                    hiddenButton_.Visible =
                        true;
                    this.ActiveControl = hiddenButton_;
                }
            }
            base.OnVisibleChanged (e);
        }

        // On getting DlgCode Msg, return DLGC_WANTALLKEYS - ie-activate focus to UserControl

        protected override void WndProc(ref Message m)
        {
            // Claiming every key keeps the dialog from taking Tab, Return and arrows for its own
            // navigation.
            if (m.Msg == WM_GETDLGCODE)
            {
                m.Result = (IntPtr) DLGC_WANTALLKEYS; 
                return;
            }

            base.WndProc (ref m);
        }
        #endregion
        #region Process Keyboard Actions


        // Register This Event, in calling form, to perform action as in Property Grid

        ///<summary>
        /// On Keydown of Return key, raise KeyPressed Event
        ///</summary>

        public event System.EventHandler EnterKeyPressed;

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Return is eaten here even with no EnterKeyPressed handler, so it never reaches the
            // dialog's default button.
            if (keyData == Keys.Return && this.ActiveControl == TextBox)
            {
                if (EnterKeyPressed != null)
                {
                    EnterKeyPressed(this, new System.EventArgs());
                }
                return true; 
            }

            if (keyData == Keys.F2)
            {
                TextBox.Select();
                return true;
            }

            // Right and Left move focus forward and back as Tab and Shift+Tab do, as in a property
            // grid.
            if (keyData == Keys.Right)
            {
                SendKeys.Send("{Tab}");
                return true;
            }

            if (keyData == Keys.Left)
            {
                SendKeys.Send("+{Tab}");
                return true;
            }

            return base.ProcessDialogKey (keyData);
        }

        protected override bool ProcessKeyMessage(ref Message m)
        {
            return ProcessKeyEventArgs(ref m);
        }

        protected override bool ProcessKeyPreview(ref Message m)
        {
            return ProcessKeyEventArgs(ref m);
        }
        #endregion
    }
}
