using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System.IO;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>Summary description for StickyNotes.</summary>
	public partial class StickyNotes : CVBasicForm, ICVDockableWindowContent
	{
		#region Data Members
        private ICVFormsManager _formsMgr = null;
        private ICVAnalysis _analysis = null;
        private ICVApplication _extension = null;
        private string _stickyNotesFolder = null;
        private List<StickyNoteControl> _allNotes = null;
        private Point _initLocation;
        private int _positionOffset = 30;
		#endregion

		#region Constructors

        /// <summary>
        /// StickyNotes constructor. It is the parent form for all the StickyNoteControl instances.
        /// </summary>
        /// <param name="formsmgr"></param>
        public StickyNotes(ICVFormsManager formsmgr)
		{
			InitializeComponent();

            _formsMgr = formsmgr;
            _analysis = _formsMgr.Analysis;
            _extension = _formsMgr.Extension;

            Initialize();
		}
		#endregion

        /// <summary>
        /// StickyNotes initialize routine.
        /// </summary>
        private void Initialize()
        {
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
            this.BackColor = CVResourceLoader.GetColor("formbg");

            AddEventHandlers();

            // Init the location so that it can be used to move new notes for offset...
            _initLocation = new Point(-_positionOffset, -_positionOffset);

            // Create the list that will hold all the notes
            _allNotes = new List<StickyNoteControl>();
        }

        /// <summary>
        /// Public method to load an analysis' sticky notes. This is called by an event handler for newly loaded analyses.
        /// </summary>
        public void LoadAnalysisStickyNotes()
        {
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, external DTDs and entities in the file are not fetched while
            // parsing.
            xmlDoc.XmlResolver = null;
            string stickyNotesFullPath = string.Empty;

            // Load the most recently saved xml file into an XmlDocument...
            if (_analysis != null)
            {
                _stickyNotesFolder = Path.Combine(_analysis.Path, "Sticky Notes");

                stickyNotesFullPath = Path.Combine(_stickyNotesFolder, "all_notes.xml");

                // Create the Sticky Notes folder if it does not exist...
                if (!Directory.Exists(_stickyNotesFolder))
                {
                    try
                    {
                        Directory.CreateDirectory(_stickyNotesFolder);
                    }
                    catch (Exception ex)
                    {
                      RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while creating your Sticky Notes directory: " + ex.Message, "Sticky Notes", 
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Hand,
                          MessageBoxDefaultButton.Button1,
                          ex.StackTrace,
                          400,
                          true);
                    }
                }

                // Just in case directory was not created/exists...
                if (!Directory.Exists(_stickyNotesFolder))
                {
                    return;
                }

                // Get an array of FileInfos...
                DirectoryInfo d = new DirectoryInfo(_stickyNotesFolder);
                FileInfo[] Files = d.GetFiles("all_notes.xml");

                if (Files.Length == 1)
                {
                    // GetFiles also matches by 8.3 short names, so the name is checked again here.
                    if(Files[0].Name == "all_notes.xml")
                    {
                        try
                        {
                            // Read the file as a string to pass along to XmlDocument.LoadXml
                            string fileXml = File.ReadAllText(stickyNotesFullPath);
                            xmlDoc.LoadXml(fileXml);
                        }
                        catch (Exception ex)
                        {
                          RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while reading your last sticky note file: " + ex.Message, "Sticky Notes", 
                              MessageBoxButtons.OK,
                              MessageBoxIcon.Hand,
                              MessageBoxDefaultButton.Button1,
                              ex.StackTrace,
                              400,
                              true);
                        }
                    }
                }

                // If there is valid XML in the Xml document, create the notes and add them to the panel...
                try
                {
                    // InnerXml is empty when no file was found or the read failed, so nothing is
                    // loaded and the current notes are kept.
                    if (xmlDoc.InnerXml.Length > 0)
                    {
                        // ChildNodes[0] is taken to be the XML declaration written by
                        // SaveStickyNotes. A file without a declaration puts the root at index 0,
                        // so nothing loads. A file with only a root element makes this index
                        // throw, which the catch below reports.
                        XmlNode notesNode = xmlDoc.ChildNodes[1];// doc node is [0];

                        if (notesNode.Name == "Notes")
                        {
                            // Because this is the load operation, we set _allNotes to empty...
                            _allNotes.Clear();

                            // Create a control for each note node child and load text...
                            foreach (XmlNode noteNode in notesNode)
                            {
                                StickyNoteControl noteCtrl = new StickyNoteControl();
                                // InnerText is read here, matching the save, so escaped
                                // characters such as & come back as they were written.
                                noteCtrl.SetNoteText(noteNode.InnerText);

                                if (noteNode.Attributes["TimeStamp"] != null)
                                {
                                  noteCtrl.DateTimeStamp = noteNode.Attributes["TimeStamp"].Value;
                                }
                                // IsVisible and ID are required. A missing attribute throws a
                                // NullReferenceException and a bad value throws a FormatException.
                                // Either one stops the loop, so the notes already read stay loaded
                                // and the rest of the file is skipped.
                                noteCtrl.Visible = Convert.ToBoolean(noteNode.Attributes["IsVisible"].Value);
                                Guid id = new Guid(noteNode.Attributes["ID"].Value);
                                noteCtrl.Id = id;

                                // Always add the note to the list whether the note is visible or not...
                                _allNotes.Add(noteCtrl);

                                // Add to panel if note current is visible...
                                if (noteCtrl.Visible == true)
                                {
                                    // Set Size and Location properties then add control to panel...
                                    if (noteNode.Attributes["W"] != null &&
                                      noteNode.Attributes["H"] != null)
                                    {
                                      noteCtrl.Size = new Size(ConvertAttributeToInt(noteNode, "W"), ConvertAttributeToInt(noteNode, "H"));
                                    }

                                    Point location;
                                    if (noteNode.Attributes["X"] != null &&
                                      noteNode.Attributes["Y"] != null)
                                    {
                                      // Saved X/Y are used as stored and do not move
                                      // _initLocation, so later notes without a position continue
                                      // the cascade from the last generated slot rather than from
                                      // the saved ones.
                                      location = new Point(ConvertAttributeToInt(noteNode, "X"), ConvertAttributeToInt(noteNode, "Y"));
                                    }
                                    else
                                    {
                                      // Notes with no saved position take the next cascade slot.
                                      // The first such note lands at (0,0) because _initLocation
                                      // starts at (-30,-30), the next at (30,30), and so on.
                                      _initLocation.Offset(_positionOffset, _positionOffset);
                                      location = _initLocation;
                                    }
                                    noteCtrl.Location = location;

                                    // Add control to panel...
                                    pnlNotes.Controls.Add(noteCtrl);

                                    // Add event handlers...
                                    AddNoteControlHandlers(noteCtrl);
                                }
                            }
                        }
                    }
                }
              catch (Exception ex)
              {
                RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while reading your sticky notes XML file: " + ex.Message, "Sticky Notes", 
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Hand,
                    MessageBoxDefaultButton.Button1,
                    ex.StackTrace,
                    400,
                    true);
              }
            }
        }

      private int ConvertAttributeToInt(XmlNode node, string attributeName)
      {
        // Throws if the attribute is missing or not an integer. Callers check for null first, and
        // a bad number is caught by the load's outer catch.
        return Convert.ToInt32(node.Attributes[attributeName].Value);
      }

        /// <summary>
        /// Private method that saves sticky notes in XML format.
        /// </summary>
        private void SaveStickyNotes()
        {
            if (_analysis == null)
            {
                return;
            }

            // In the event that an analysis was closed and another one opened, we reck
            // the _stickyNotesFolder property since it is assigned here AND on analysis
            // loaded event
            if (_stickyNotesFolder == null && _analysis != null)
            {
                // _stickyNotesFolder is only set on load. If it is still null here, the path is
                // built without checking that the folder exists, and a missing folder makes the
                // writer throw into the catch below.
                _stickyNotesFolder = System.IO.Path.Combine(_analysis.Path, "Sticky Notes");
            }

            XmlDocument doc = new XmlDocument();

            // Now create the xml file in sticky notes folder...
            string fileName = "all_notes.xml";
            string fullname = Path.Combine(_stickyNotesFolder, fileName);

            // If the file exists, delete it, and then write out new file...
            if(File.Exists(fullname))
            {
                try
                {
                    // If the delete fails, it is only logged. The writer below then overwrites the
                    // file or reports the error itself.
                    File.Delete(fullname);
                }
                catch (Exception)
                {
                  LogFile.Log("Error deleting sticky notes XML file.");
                }
            }

            try
            {
                // The writer creates or truncates the file right away, so the old notes are gone
                // even if a later step throws.
                XmlTextWriter writer = new XmlTextWriter(fullname, System.Text.Encoding.UTF8);

                XmlDeclaration xmldecl;
                xmldecl = doc.CreateXmlDeclaration("1.0", "UTF-8", null);
                XmlElement root = doc.DocumentElement;

                doc.InsertBefore(xmldecl, root);
                // Root
                root = doc.CreateElement("Notes");
                doc.AppendChild(root);

                // Iterate throught the notes panel's Control collection and create
                // an element of for each StickyNoteControl...
                for (int i = 0; i < pnlNotes.Controls.Count; i++)
                {
                  XmlElement Note = CreateStickyNoteNode(doc, (StickyNoteControl)pnlNotes.Controls[i]);
                  root.AppendChild(Note);
                }

                // Process all the hidden notes...
                foreach (StickyNoteControl ctrl in _allNotes)
                {
                    if(ctrl.Visible == false)
                    {
                        XmlElement Note = CreateStickyNoteNode(doc, ctrl);
                        root.AppendChild(Note);
                    }
                }

                writer.Formatting = Formatting.Indented;
                doc.WriteTo(writer);
                writer.Close();
                // The file is written twice, first indented through the writer and then by Save,
                // which overwrites it. The writer has to be closed first or Save cannot open the
                // file.
                doc.Save(fullname);
            }
          catch (Exception ex)
          {
            RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while saving your sticky notes XML file: " + ex.Message, "Sticky Notes", 
                MessageBoxButtons.OK,
                MessageBoxIcon.Hand,
                MessageBoxDefaultButton.Button1,
                ex.StackTrace,
                400,
                true);
          }
        }

        /// <summary>
        /// Private helper method to create an XmlElement from a specified StickyNote UserControl.
        /// </summary>
        private XmlElement CreateStickyNoteNode(XmlDocument parentDoc, StickyNoteControl ctrl)
        {
            XmlElement Note = parentDoc.CreateElement("Note");
            Note.InnerText = ctrl.ControlText;
            // SetId is called for the value, so any ID assignment it makes happens at save time.
            Note.SetAttribute("ID", ctrl.SetId());
            Note.SetAttribute("IsVisible", ctrl.Visible.ToString());
            // A note with a null DateTimeStamp gets no TimeStamp attribute, which the load accepts
            // because TimeStamp is optional.
            Note.SetAttribute("TimeStamp", ctrl.DateTimeStamp);
            // Location and Size are written for hidden notes too, but the load applies them only
            // to visible notes.
            Note.SetAttribute("X", ctrl.Location.X.ToString());
            Note.SetAttribute("Y", ctrl.Location.Y.ToString());
            Note.SetAttribute("W", ctrl.Size.Width.ToString());
            Note.SetAttribute("H", ctrl.Size.Height.ToString());

            return Note;
        }

        /// <summary>
        /// This sets up handlers for Event Handler members for StickyNotes, Extension and Forms Manager.
        /// </summary>
        private void AddEventHandlers()
        {
            // These handlers tie this form's lifetime to the forms manager and the extension until
            // RemoveEventHandlers runs.
            _formsMgr.AnalysisClosed += new AnalysisClosedEventHandler(_formsMgr_AnalysisClosed);
            _extension.AnalysisLoaded += new AnalysisLoadedEventHandler(_extension_AnalysisLoaded);
            _extension.SavingDocument += new SavingDocumentEventHandler(_extension_SavingDocument);
            _formsMgr.LoadState += new LoadStateEventHandler(_formsMgr_LoadState);
            _formsMgr.SaveState += new SaveStateEventHandler(_formsMgr_SaveState);
        }

        /// <summary>
        /// Remove the event handlers for StickyNotes, Extension and Forms Manager members.
        /// </summary>
        private void RemoveEventHandlers()
        {
            try
            {
                // Removing with a fresh delegate works because delegates compare by target and
                // method.
                _formsMgr.AnalysisClosed -= new AnalysisClosedEventHandler(_formsMgr_AnalysisClosed);
                _extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_extension_AnalysisLoaded);
                _extension.SavingDocument -= new SavingDocumentEventHandler(_extension_SavingDocument);
                _formsMgr.LoadState -= new LoadStateEventHandler(_formsMgr_LoadState);
                _formsMgr.SaveState -= new SaveStateEventHandler(_formsMgr_SaveState);
            }
            catch
            {
            }
        }

        protected override void OnLoad(System.EventArgs e)
        {
          base.OnLoad (e);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            
        }

        private void StickyNotes_VisibleChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Helper method which add all StickControl event handlers to the specified StickyNoteControl.
        /// </summary>
        /// <param name="noteCtrl"></param>
        private void AddNoteControlHandlers(StickyNoteControl noteCtrl)
        {
            noteCtrl.VisibleChanged += new EventHandler(ctrl_VisibleChanged);
            noteCtrl.MouseDown += new MouseEventHandler(ctrl_MouseDown);
        }

        /// <summary>
        /// This event handler is called when a StickyNoteControl is removed from pnlNotes control collection.
        /// </summary>
        private void pnlNotes_ControlRemoved(object sender, ControlEventArgs e)
        {
            // Auto Layout is disabled whenever the panel holds no visible notes.
            btnLayout.Enabled = pnlNotes.Controls.Count > 0;
        }

        /// <summary>
        /// This Event handler is called each time a new StickyNotesControl is added to pnlNotes control collection.
        /// </summary>
        private void pnlNotes_ControlAdded(object sender, ControlEventArgs e)
        {
            btnLayout.Enabled = pnlNotes.Controls.Count > 0;
        }

        /// <summary>
        /// Event handler that is raised from the extension when a new analysis is loaded. There may be sticky notes in the xml
        /// file that need to be added to the sticky note panel controls. This event allows us to do that.
        /// </summary>
        private void _extension_AnalysisLoaded(object sender, AnalysisEventArgs e)
        {
            _analysis = e.Analysis;
            LoadAnalysisStickyNotes();
        }

        /// <summary>
        /// This event handler is raised when an analysis is closed.
        /// </summary>
        private void _formsMgr_AnalysisClosed(object sender)
        {
            // We set the analysis member field to null so that analysis functions
            // will NOT be called should a user save a sticky note when no analysis is open...
            _analysis = null;

            // Clear all the notes...
            pnlNotes.Controls.Clear();
            _allNotes.Clear();

            // Reset _initLocation...
            _initLocation = new Point(-_positionOffset, -_positionOffset);
        }

        private void _extension_SavingDocument(object sender, EventArgs e)
        {
            if (_analysis != null)
            {
                // The panel saves its state only during an analysis save, not on every document
                // save.
                if (_analysis.Saving == true)
                {
                    SaveState();
                }
            }
        }

        /// <summary>
        /// Event handler fired by Forms Manager when it is time for forms to save their position
        /// and visibility states.
        /// </summary>
        private void _formsMgr_SaveState(IDictionary state)
        {
            SaveState(state);
        }

        /// <summary>
        /// Event handler fired by the Forms Manager. It sets the position and visibility state
        /// from a xml dictionary file in the analysis project folder.</summary>
        private void _formsMgr_LoadState(IDictionary state)
        {
            LoadState(state);
        }

        private void LoadState(IDictionary state)
        {
            // A null state means the caller has none to pass, so the per-analysis window state
            // file is used. With no analysis open, nothing is restored.
            if (state == null && _analysis != null)
            {
                state = GUIHelper.LoadWindowState(this.Name, _analysis);
            }
            if (state != null)
            {
                GUIHelper.LoadWindowPos(this, state);
            }
        }

        /// <summary>
        /// Saves Sticky notes data and forms position/visibility state.
        /// </summary>
        private void SaveState()
        {
            SaveState(null);
        }

        private void SaveState(IDictionary state)
        {
            bool saveNeeded = false;

            // if null, probably called from save document
            if (state == null && _analysis != null)
            {
                // When no state dictionary is passed, it is loaded from the analysis and written
                // back after the position is updated. A passed-in dictionary is left for the
                // caller to persist.
                state = GUIHelper.LoadWindowState(this.Name, _analysis);
                saveNeeded = true;
            }
            if (state != null)
            {
                GUIHelper.SaveWindowPos(this, state);
                if (saveNeeded)
                {
                    GUIHelper.SaveWindowState(this.Name, _analysis, state);
                }
                // Notes are saved only when a state exists, so with no analysis open and no
                // dictionary passed, nothing is written.
                SaveStickyNotes();
            }
        }

        /// <summary>
        /// Event handler tied into each StickyNoteControl MouseDown event. This brings the note to
        /// the front.
        /// </summary>
        private void ctrl_MouseDown(object sender,  MouseEventArgs e)
        {
            Control ctrl = (Control)sender;

            // Bring the note ot the front...
            ctrl.BringToFront();

            // Merely clicking a note marks the analysis as needing a save.
            if (_analysis != null)
            {
                // Dirty project so set save status indicator to show analysis file save is needed...
                _analysis.Dirty = true;
            }
        }

        /// <summary>
        /// This event handler removes a hidden StickyNoteControl from the pnlNotes Controls collection.
        /// </summary>
        private void ctrl_VisibleChanged(object sender, EventArgs e)
        {
            StickyNoteControl ctrl = (StickyNoteControl)sender;

            if (ctrl != null)
            {
                // If there contro is not visible and is a member of the pnlNotes controls collection, remove it...
                if (ctrl.Visible == false && pnlNotes.Controls.Contains(ctrl) == true)
                {
                    // Removing the control keeps it in _allNotes, which is how hidden notes
                    // survive until saved.
                    pnlNotes.Controls.Remove(ctrl);

                    // Adjust initlocation each time a StickyNotesControl is deleted...
                    _initLocation.Offset(-_positionOffset, -_positionOffset);
                }
            }

            if (_analysis != null)
            {
                // Dirty project so set save status indicator to show analysis file save is needed...
                _analysis.Dirty = true;
            }
        }

        /// <summary>
        /// This event handler adds a new Sticky Note Control to the panel controls collection and _allNotes.
        /// </summary>
        private void btnNewNote_Click(object sender, EventArgs e)
        {
            StickyNoteControl ctrl = new StickyNoteControl();

            // Add the control...
            pnlNotes.Controls.Add(ctrl);

            // Position the Sticky Note and move the _initLocation point off by the positionOffset constant...
            _initLocation.Offset(_positionOffset, _positionOffset);
            ctrl.Location = _initLocation;

            // Bring the new note to the front...
            ctrl.BringToFront();
            
            // Add new note
            AddNoteControlHandlers(ctrl);
            // Every note goes into _allNotes, and the panel holds only the visible ones.
            // SaveStickyNotes depends on this split.
            _allNotes.Add(ctrl);

            if (_analysis != null)
            {
                // Dirty project so set save status indicator to show analysis file save is needed...
                _analysis.Dirty = true;
            }
        }

        /// <summary>
        /// This event handler sorts the sticky notes in pnlNote control collection...
        /// </summary>
        private void btnLayout_Click(object sender, EventArgs e)
        {
            IOrderedEnumerable<StickyNoteControl> sortedVisibleNotes =
              _allNotes.Where(c => c.Visible == true).OrderBy(c => DateTime.Parse(c.DateTimeStamp));

            // The cascade restarts at the panel origin, leaving _initLocation one step past the
            // last note for the next Add Note. For example, 3 visible notes sit at (0,0), (30,30)
            // and (60,60), and the next new note goes to (120,120), since Add Note applies its own
            // offset first.
            _initLocation = new Point(0, 0);

            // Walk the list and arrange the notes as a "waterfall"..
            foreach (StickyNoteControl ctrl in sortedVisibleNotes)
            {
                ctrl.Location = _initLocation;
                // Calling BringToFront in time order leaves the newest note on top.
                ctrl.BringToFront();
                _initLocation.Offset(_positionOffset, _positionOffset);
            }
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            CVHtmlHelper.DisplayTopic(991);
        }
		#region ICVDockableWindowContent Members

		public ecv_Form CVFormType
		{
			get { return ecv_Form.StickyNotes; }
		}

		public void ParentVisibilityChanged(bool visible)
		{
		}

		#endregion
	}
}
