/*
 * A draggable note control: a khaki title strip with a time stamp label and a close button, above
 * a multiline text box. The constructor builds the child controls and stamps the current time. The
 * strip and its label share the same mouse handlers, so a left-button drag on either moves the
 * whole note. The close button only hides the note, and SetId creates an ID only once.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// One sticky note on the StickyNotes panel: a title bar with the note's time stamp and a close
    /// button (which hides the note), and the note's text. The note is moved by dragging its title
    /// bar.
    /// </summary>
    public class StickyNoteControl : UserControl
    {
        private Panel pnlTitle;
        private Label lblTimeStamp;
        private Button btnClose;
        private TextBox txtNote;
        private Guid _Id = Guid.Empty;
        private string _sDateTimeStamp;
        private Point _DragStart;

        public StickyNoteControl()
        {
            InitializeComponent();
            DateTimeStamp = DateTime.Now.ToString();
        }

        private void InitializeComponent()
        {
            this.pnlTitle = new Panel();
            this.lblTimeStamp = new Label();
            this.btnClose = new Button();
            this.txtNote = new TextBox();
            this.pnlTitle.SuspendLayout();
            this.SuspendLayout();

            this.pnlTitle.BackColor = Color.Khaki;
            this.pnlTitle.Controls.Add(this.lblTimeStamp);
            this.pnlTitle.Controls.Add(this.btnClose);
            this.pnlTitle.Dock = DockStyle.Top;
            this.pnlTitle.Height = 20;
            this.pnlTitle.Name = "pnlTitle";
            this.pnlTitle.MouseDown += new MouseEventHandler(pnlTitle_MouseDown);
            this.pnlTitle.MouseMove += new MouseEventHandler(pnlTitle_MouseMove);

            this.lblTimeStamp.Dock = DockStyle.Fill;
            this.lblTimeStamp.Name = "lblTimeStamp";
            this.lblTimeStamp.TextAlign = ContentAlignment.MiddleLeft;
            this.lblTimeStamp.MouseDown += new MouseEventHandler(pnlTitle_MouseDown);
            this.lblTimeStamp.MouseMove += new MouseEventHandler(pnlTitle_MouseMove);

            this.btnClose.Dock = DockStyle.Right;
            this.btnClose.FlatStyle = FlatStyle.Flat;
            this.btnClose.Name = "btnClose";
            this.btnClose.Text = "x";
            this.btnClose.Width = 20;
            this.btnClose.Click += new EventHandler(btnClose_Click);

            this.txtNote.BackColor = Color.LightYellow;
            this.txtNote.BorderStyle = BorderStyle.None;
            this.txtNote.Dock = DockStyle.Fill;
            this.txtNote.Multiline = true;
            this.txtNote.Name = "txtNote";
            this.txtNote.ScrollBars = ScrollBars.Vertical;

            this.BackColor = Color.LightYellow;
            this.BorderStyle = BorderStyle.FixedSingle;
            this.Controls.Add(this.txtNote);
            this.Controls.Add(this.pnlTitle);
            this.Name = "StickyNoteControl";
            this.Size = new Size(160, 140);
            this.pnlTitle.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public Guid Id
        {
            get { return _Id; }
            set { _Id = value; }
        }

        /// <summary>
        /// Gives the note an ID if it has none yet and returns it as text.
        /// </summary>
        public string SetId()
        {
            // Guid.Empty means no ID yet, so repeated calls return the same ID.
            if (_Id == Guid.Empty)
                _Id = Guid.NewGuid();
            return _Id.ToString();
        }

        public string DateTimeStamp
        {
            get { return _sDateTimeStamp; }
            set
            {
                _sDateTimeStamp = value;
                lblTimeStamp.Text = value;
            }
        }

        public string ControlText
        {
            get { return txtNote.Text; }
        }

        public void SetNoteText(string sText)
        {
            txtNote.Text = sText;
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Visible = false;
        }

        private void pnlTitle_MouseDown(object sender, MouseEventArgs e)
        {
            _DragStart = e.Location;
            this.BringToFront();
            // Raises the note's own MouseDown, so listeners on the note also see presses on its
            // title.
            this.OnMouseDown(e);
        }

        private void pnlTitle_MouseMove(object sender, MouseEventArgs e)
        {
            // The offset is measured from the press point: pressed at (30,5) and moved to (40,8),
            // the note moves by (10,3).
            if (e.Button == MouseButtons.Left)
                this.Location = new Point(this.Left + e.X - _DragStart.X, this.Top + e.Y - _DragStart.Y);
        }
    }
}
