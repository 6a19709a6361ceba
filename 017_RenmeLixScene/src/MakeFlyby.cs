/*
 * Builds a camera animation track that flies along the first polyline found in the scene's feature
 * selection, optionally following a base surface at a fixed height above it. On load, the
 * selection is scanned once to fix the path, its distance unit and the surface. The speed and time
 * boxes are then kept consistent with each other through the path length, and a guard flag stops
 * the two handlers from feeding back into each other. Preview and Create both rebuild the track
 * from the current inputs by moving the live camera to each segment, capturing a keyframe and then
 * restoring the view. Preview plays the track and drops it, while Create adds it to the scene and
 * closes the dialog.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.Carto;

using RenmeLix.Analysis;
using Microsoft.VisualBasic.CompilerServices;

namespace RenmeLix.Scene
{
    public class MakeFlyby : Form
    {
        #region " Windows Form Designer generated code "

        /// <summary>
        /// The scene is stored first because later steps read it. Initialize must run after
        /// InitializeComponent, since it refills combo boxes that InitializeComponent creates.
        /// </summary>
        public MakeFlyby(IScene scene)
            : base()
        {
            // this call is required by the Windows Form Designer.
            _Scene = scene;
            InitializeComponent();
            Initialize();

            //Add any initialization after the InitializeComponent() call
            btnCreate.Click += new EventHandler(btnCreate_Click);
            btnPreview.Click += new EventHandler(btnPreview_Click);
            cboSpeedUnit.SelectedIndexChanged += new EventHandler(cboSpeedUnit_SelectedIndexChanged);
            // Typing a speed reuses the speed-unit handler, so either a new speed or a new unit
            // recomputes the time.
            txtSpeed.TextChanged += new EventHandler(cboSpeedUnit_SelectedIndexChanged);
            txtTime.TextChanged += new EventHandler(txtTime_TextChanged);
        }

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if ((components != null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.TextBox txtSpeed;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Label lblLength;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.ComboBox cboSpeedUnit;
        internal System.Windows.Forms.TextBox txtTime;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.Button btnCreate;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.TextBox txtName;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.Button btnPreview;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.TextBox txtHeight;
        internal System.Windows.Forms.ComboBox cboHeightUnit;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(MakeFlyby));
            this.txtSpeed = new System.Windows.Forms.TextBox();
            this.Label1 = new System.Windows.Forms.Label();
            this.lblLength = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.cboSpeedUnit = new System.Windows.Forms.ComboBox();
            this.txtTime = new System.Windows.Forms.TextBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label4 = new System.Windows.Forms.Label();
            this.btnCreate = new System.Windows.Forms.Button();
            this.Label5 = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnPreview = new System.Windows.Forms.Button();
            this.Label6 = new System.Windows.Forms.Label();
            this.txtHeight = new System.Windows.Forms.TextBox();
            this.cboHeightUnit = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // txtSpeed
            // 
            this.txtSpeed.Location = new System.Drawing.Point(108, 76);
            this.txtSpeed.Name = "txtSpeed";
            this.txtSpeed.TabIndex = 1;
            this.txtSpeed.Text = "";
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(8, 44);
            this.Label1.Name = "Label1";
            this.Label1.TabIndex = 1;
            this.Label1.Text = "Total Distance";
            // 
            // lblLength
            // 
            this.lblLength.Location = new System.Drawing.Point(108, 44);
            this.lblLength.Name = "lblLength";
            this.lblLength.Size = new System.Drawing.Size(220, 23);
            this.lblLength.TabIndex = 2;
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(8, 76);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(100, 20);
            this.Label2.TabIndex = 3;
            this.Label2.Text = "Speed";
            // 
            // cboSpeedUnit
            // 
            this.cboSpeedUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSpeedUnit.Items.AddRange(new object[] {
                                                              "meters per second",
                                                              "feet per second",
                                                              "miles per hour",
                                                              "km per hour"});
            this.cboSpeedUnit.Location = new System.Drawing.Point(212, 76);
            this.cboSpeedUnit.Name = "cboSpeedUnit";
            this.cboSpeedUnit.Size = new System.Drawing.Size(121, 21);
            this.cboSpeedUnit.TabIndex = 2;
            // 
            // txtTime
            // 
            this.txtTime.Location = new System.Drawing.Point(108, 100);
            this.txtTime.Name = "txtTime";
            this.txtTime.TabIndex = 3;
            this.txtTime.Text = "";
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(8, 100);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(100, 20);
            this.Label3.TabIndex = 6;
            this.Label3.Text = "Total Time";
            // 
            // Label4
            // 
            this.Label4.Location = new System.Drawing.Point(212, 104);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(100, 16);
            this.Label4.TabIndex = 7;
            this.Label4.Text = "seconds";
            // 
            // btnCreate
            // 
            this.btnCreate.Anchor = (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right));
            this.btnCreate.Location = new System.Drawing.Point(120, 164);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new System.Drawing.Size(100, 23);
            this.btnCreate.TabIndex = 5;
            this.btnCreate.Text = "Create Flyby";
            // 
            // Label5
            // 
            this.Label5.Location = new System.Drawing.Point(8, 16);
            this.Label5.Name = "Label5";
            this.Label5.TabIndex = 9;
            this.Label5.Text = "Animation Name";
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(108, 16);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(224, 20);
            this.txtName.TabIndex = 0;
            this.txtName.Text = "New Flyby";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(228, 164);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            // 
            // btnPreview
            // 
            this.btnPreview.Anchor = (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right));
            this.btnPreview.Location = new System.Drawing.Point(40, 164);
            this.btnPreview.Name = "btnPreview";
            this.btnPreview.TabIndex = 4;
            this.btnPreview.Text = "Preview";
            // 
            // Label6
            // 
            this.Label6.Location = new System.Drawing.Point(8, 124);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(100, 20);
            this.Label6.TabIndex = 11;
            this.Label6.Text = "Height off Ground";
            // 
            // txtHeight
            // 
            this.txtHeight.Location = new System.Drawing.Point(108, 124);
            this.txtHeight.Name = "txtHeight";
            this.txtHeight.TabIndex = 10;
            this.txtHeight.Text = "1";
            // 
            // cboHeightUnit
            // 
            this.cboHeightUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboHeightUnit.Items.AddRange(new object[] {
                                                               "meters",
                                                               "feet"});
            this.cboHeightUnit.Location = new System.Drawing.Point(212, 124);
            this.cboHeightUnit.Name = "cboHeightUnit";
            this.cboHeightUnit.Size = new System.Drawing.Size(121, 21);
            this.cboHeightUnit.TabIndex = 12;
            // 
            // MakeFlyby
            // 
            this.AcceptButton = this.btnCreate;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(338, 196);
            this.Controls.Add(this.cboHeightUnit);
            this.Controls.Add(this.Label6);
            this.Controls.Add(this.txtHeight);
            this.Controls.Add(this.btnPreview);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.Label5);
            this.Controls.Add(this.btnCreate);
            this.Controls.Add(this.Label4);
            this.Controls.Add(this.Label3);
            this.Controls.Add(this.txtTime);
            this.Controls.Add(this.cboSpeedUnit);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this.lblLength);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.txtSpeed);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MakeFlyby";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Create Flyby";
            this.ResumeLayout(false);

        }

        #endregion

        #region " local form variables "
        /// <summary>
        /// Base surface of the layer that holds the path, or null when none is found. When it is
        /// null, keyframe Z values are the height value alone rather than surface Z plus height.
        /// </summary>
        IFunctionalSurface _Base;

        IScene _Scene;
        /// <summary>
        /// Copy of the chosen polyline. It stays null if the selection has no polyline, in which
        /// case CalcLength disables the inputs.
        /// </summary>
        IPolyline _Path;
        /// <summary>
        /// Distance unit of the path's spatial reference. Its Factor is paired with the selected
        /// units' Factors when converting heights and computing speed or time.
        /// </summary>
        ICVUnit _PathUnit;
        CVUnits _Units;
        /// <summary>
        /// Set while one of the speed/time handlers writes into the other box. The TextChanged
        /// event raised by that write then returns at once instead of computing back.
        /// </summary>
        bool _bIgnoreChange;

        #endregion

        #region " Initialize form "

        /// <summary>
        /// Replaces the designer's plain-text unit items with ObjectComboItem entries that carry
        /// the unit objects. The handlers and CreateTrack read these back through SelectedItem.
        /// </summary>
        private void Initialize()
        {
            this.Icon = Resources.LoadIcon("CV.ico");

            _Units = CVUnits.Instance;

            cboHeightUnit.Items.Clear();
            cboHeightUnit.Items.Add(
                new ObjectComboItem("meters", _Units["meter"]));
            cboHeightUnit.Items.Add(
                new ObjectComboItem("feet", _Units["feet"]));

            cboSpeedUnit.Items.Clear();
            cboSpeedUnit.Items.Add(
                new ObjectComboItem("meters per second",
                _Units["meters per second"]));
            cboSpeedUnit.Items.Add(
                new ObjectComboItem("feet per second",
                _Units["feet per second"]));
            cboSpeedUnit.Items.Add(
                new ObjectComboItem("kilometers per hour",
                _Units["kph"]));
            cboSpeedUnit.Items.Add(
                new ObjectComboItem("miles per hour",
                _Units["mph"]));
        }

        /// <summary>
        /// Walks the scene selection and keeps the first feature whose shape is a polyline; setting
        /// f to null ends the loop at that match. The layer holding that feature's class supplies
        /// the base surface from its 3D properties. With no polyline, every input and both action
        /// buttons are disabled, leaving only Cancel.
        /// </summary>
        private void CalcLength()
        {
            CVUnits cvUnits = new CVUnits();
            IEnumFeature pEnumFeature = null;
            IFeature f = null;
            ILayer lay = null;

            pEnumFeature = (IEnumFeature)_Scene.FeatureSelection;
            pEnumFeature.Reset();
            f = pEnumFeature.Next();
            while (f != null)
            {
                if (f.Shape is IPolyline)
                {
                    _Path = (IPolyline)f.ShapeCopy;
                    lay = ArcHelper.FindObjectClass((IBasicMap)_Scene, f.Class);
                    if (lay != null)
                        _Base = ArcHelper.Get3DLayerProps(lay).BaseSurface;
                    f = null;
                }
                else
                    f = pEnumFeature.Next();
            }

            if (_Path != null)
            {
                _PathUnit = ArcHelper.GetDistanceUnit(_Path.SpatialReference);
                // The length is shown to two decimals, e.g. a length of 1234.567 in a unit whose
                // plural name is "meters" reads "1234.57 meters".
                lblLength.Text = System.Math.Round(
                    _Path.Length, 2).ToString() + " " +
                    _PathUnit.PluralName;
            }
            else
            {
                lblLength.Text = "No Line Features Selected";
                btnCreate.Enabled = false;
                btnPreview.Enabled = false;
                txtHeight.Enabled = false;
                txtName.Enabled = false;
                txtSpeed.Enabled = false;
                txtTime.Enabled = false;
                cboHeightUnit.Enabled = false;
                cboSpeedUnit.Enabled = false;
            }
        }

        #endregion

        #region " Create a flyby track from the scene line "

        /// <summary>
        /// Builds one keyframe per path segment by placing the camera at the segment start, looking
        /// at the segment end, and capturing the scene's camera properties. Because this moves the
        /// active viewer's camera, the original view is captured into a bookmark first and applied
        /// again before returning.
        /// </summary>
        private IAnimationTrack CreateTrack()
        {
            IPointCollection pLine = null;
            IPoint ptOrig = null;
            IPoint ptDest = null;
            IPoint pt1 = null;
            IPoint pt2 = null;
            int i;
            double dFirstDist = 0, dTotalDist = 0, dHeight;
            double dZOrig, dZDest;
            IKeyframe pKeyframe = null;
            IAnimationTrack pTrack = null;
            IAnimationType pType;
            IBookmark3D freebookmark;
            ICamera pCamera;

            // copy the viewpoint in
            pCamera = _Scene.SceneGraph.ActiveViewer.Camera;
            freebookmark = new Bookmark3DClass();
            freebookmark.Capture(pCamera);

            pType = new AnimationTypeCameraClass();
            pTrack = new AnimationTrackClass();
            pTrack.AnimationType = pType;
            // Each keyframe gets its own timestamp below, so even spacing is turned off.
            pTrack.EvenTimeStamps = false;
            pTrack.Name = txtName.Text;

            dTotalDist = _Path.Length;

            dHeight = 0;
            try
            {
                dHeight = System.Double.Parse(txtHeight.Text);
                // The height is multiplied by the chosen height unit's Factor and divided by the
                // path unit's Factor; a height of 1 with factors 2 and 1 becomes 2.
                dHeight = dHeight * ((ICVUnit)((ObjectComboItem)cboHeightUnit.SelectedItem).Object).Factor / _PathUnit.Factor;
            }
            catch (Exception)
            {
                // A blank or non-numeric height, or no selected unit, falls back to a height of 0.
                dHeight = 0;
            }

            // Without a base surface, these values are used unchanged as the absolute Z of every
            // point.
            dZOrig = dHeight;
            dZDest = dHeight;

            pLine = (IPointCollection)_Path;
            // Runs PointCount - 1 times, once per segment: a two-vertex line gives one keyframe
            // and a single-vertex line gives none.
            for (i = 0; i <= pLine.PointCount - 2; i++)
            {
                ptOrig = pLine.get_Point(i);
                // With a surface, the camera sits the given height above the surface at each
                // vertex.
                if (_Base != null)
                    dZOrig = _Base.get_Z(ptOrig.X, ptOrig.Y) + dHeight;
                pt1 = new PointClass();
                ((IZAware)pt1).ZAware = true;
                pt1.X = ptOrig.X;
                pt1.Y = ptOrig.Y;
                pt1.Z = dZOrig;

                ptDest = pLine.get_Point(i + 1);
                if (_Base != null)
                    dZDest = _Base.get_Z(ptDest.X, ptDest.Y) + dHeight;

                pt2 = new PointClass();
                ((IZAware)pt2).ZAware = true;
                pt2.X = ptDest.X;
                pt2.Y = ptDest.Y;
                pt2.Z = dZDest;

                pCamera.Target = pt2;
                pCamera.Observer = pt1;
                pCamera.RollAngle = 0;
                pCamera.ViewFieldAngle = 90;

                _Scene.SceneGraph.RefreshViewers();

                // Running total of 3D segment lengths, which fixes where each keyframe falls in
                // time.
                dFirstDist += this.Distance(ptOrig, ptDest);

                pKeyframe = new Bookmark3DClass();
                pKeyframe.CaptureProperties(_Scene, (object)pCamera);
                // The timestamp is the fraction of the path covered at the segment end; flat
                // segments of 30 and 70 on a 100-long path give 0.3 and 1.0.
                pKeyframe.TimeStamp = dFirstDist / dTotalDist;

                pTrack.InsertKeyframe(pKeyframe, -1);
            }
            pTrack.AttachObject(pCamera);
            pTrack.ApplyToAllViewers = true;

            // Restores the view captured at the start, undoing the camera moves made while
            // capturing keyframes.
            freebookmark.Apply(_Scene.SceneGraph.ActiveViewer, false, 0);
            _Scene.SceneGraph.RefreshViewers();
            return pTrack;
        }

        /// <summary>
        /// Previews a track over one second of wall-clock time without disturbing the scene's own
        /// animation. Existing tracks are disabled and their enabled states saved, the preview
        /// track is added and driven by repeated ApplyTracks calls, and afterwards it is removed.
        /// The saved states are then restored, and the camera view captured at the start is applied
        /// again.
        /// </summary>
        private void PlayTrack(IAnimationTrack track)
        {
            IAnimationTrack pCurrentTrack = null;
            int i = 0;
            IAnimationTracks pAnimation = null;
            System.Collections.Hashtable dictTracksState = new System.Collections.Hashtable();
            IBookmark3D pBookmark = null;

            pBookmark = new Bookmark3DClass();
            pBookmark.Capture(_Scene.SceneGraph.ActiveViewer.Camera);

            pAnimation = (IAnimationTracks)_Scene;
            for (i = 0; i < pAnimation.TrackCount; i++)
            {
                pCurrentTrack = (IAnimationTrack)pAnimation.Tracks.get_Element(i);
                // States are keyed by the track object, so each one can be looked up again after
                // the preview track is removed.
                dictTracksState[pCurrentTrack] = pCurrentTrack.IsEnabled;
                pCurrentTrack.IsEnabled = false;
            }

            pAnimation.AddTrack(track);
            track.IsEnabled = true;
            // The tracks are applied again at the time passed since the start, until the
            // duration of 1 second has run, so the camera moves along the whole path.
            System.DateTime dtStart = System.DateTime.Now;
            double dTime = 0;
            do
            {
                // Capping the time at 1.0 makes the last pass land exactly on the track's end and
                // ends the loop.
                dTime = System.Math.Min(System.DateTime.Now.Subtract(dtStart).TotalSeconds, 1.0);
                pAnimation.ApplyTracks(_Scene.SceneGraph.ActiveViewer, dTime, 1.0);
                _Scene.SceneGraph.RefreshViewers();
            } while (dTime < 1.0);

            pAnimation.RemoveTrack(track);
            // After RemoveTrack, only the original tracks remain, and each is found in the saved
            // table.
            for (i = 0; i < pAnimation.TrackCount; i++)
            {
                pCurrentTrack = (IAnimationTrack)pAnimation.Tracks.get_Element(i);
                pCurrentTrack.IsEnabled = System.Convert.ToBoolean(dictTracksState[pCurrentTrack]);
            }
            pBookmark.Apply(_Scene.SceneGraph.ActiveViewer, false, 0);
        }

        /// <summary>
        /// Straight-line distance between two points; the Z difference counts only when the first
        /// point is Z-aware. Points (0,0,0) and (3,4,0) give 5.
        /// </summary>
        private double Distance(IPoint pt1, IPoint pt2)
        {
            double X = 0, Y = 0, Z = 0;

            X = pt1.X - pt2.X;
            Y = pt1.Y - pt2.Y;
            if (((IZAware)pt1).ZAware == true)
                Z = pt1.Z - pt2.Z;
            else
                Z = 0;
            return System.Math.Sqrt((X * X) + (Y * Y) + (Z * Z));
        }

        #endregion

        #region " Event Handlers "

        // create button
        private void btnCreate_Click(object sender, EventArgs e)
        {
            IAnimationTrack pTrack = null;

            // The track is built at click time, so the current name, height and surface settings
            // are used.
            pTrack = this.CreateTrack();
            ((IAnimationTracks)_Scene).AddTrack(pTrack);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        // preview button
        private void btnPreview_Click(object sender, EventArgs e)
        {
            IAnimationTrack pTrack = null;

            // The preview track is added to the scene only temporarily inside PlayTrack.
            pTrack = this.CreateTrack();
            this.PlayTrack(pTrack);
        }

        // speed unit has changed, update time
        private void cboSpeedUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Time equals the path length times the path unit's Factor, divided by the speed times
            // the speed unit's Factor; a length of 100, a speed of 5 and both factors 1 give 20
            // seconds.
            if (!_bIgnoreChange)
            {
                double dLength = 0, dSpeed = 0;
                ICVUnit unitSpeed = null;

                if (txtSpeed.TextLength > 0)
                {
                    // Set before writing txtTime, so txtTime_TextChanged skips its own recompute.
                    _bIgnoreChange = true;
                    try
                    {
                        dSpeed = System.Double.Parse(txtSpeed.Text);
                        unitSpeed = (ICVUnit)((ObjectComboItem)cboSpeedUnit.SelectedItem).Object;
                        dSpeed *= unitSpeed.Factor;
                        dLength = _Path.Length * _PathUnit.Factor;
                        dLength /= dSpeed;
                        txtTime.Text = System.Math.Round(dLength, 2).ToString();
                    }
                    catch (Exception) { }
                    // The flag is cleared even when the calculation fails, because the catch
                    // swallows parse errors, a missing unit or a missing path and leaves the time
                    // box unchanged.
                    _bIgnoreChange = false;
                }
            }
        }

        // time has changed, update speed
        private void txtTime_TextChanged(object sender, EventArgs e)
        {
            // Inverse of the speed handler: speed equals the scaled path length divided by time
            // and then by the speed unit's Factor. A length of 100, a time of 20 and factors of 1
            // give 5.
            if (!_bIgnoreChange)
            {
                double dTime = 0, dSpeed = 0;
                ICVUnit unitSpeed = null;

                if (txtTime.TextLength > 0)
                {
                    _bIgnoreChange = true;
                    try
                    {
                        dTime = System.Double.Parse(txtTime.Text);
                        unitSpeed = (ICVUnit)((ObjectComboItem)cboSpeedUnit.SelectedItem).Object;
                        dSpeed = _Path.Length * _PathUnit.Factor;
                        dSpeed /= dTime;
                        dSpeed /= unitSpeed.Factor;
                        txtSpeed.Text = System.Math.Round(dSpeed,2).ToString();
                    }
                    catch (Exception) { }
                    // Cleared whether or not the calculation succeeded, so later edits are handled
                    // again.
                    _bIgnoreChange = false;
                }
            }
        }

        // load the form, set defaults
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // The path and its unit are fixed first, because setting the selected indices and the
            // speed text below fires the handlers that read them.
            CalcLength();
            cboHeightUnit.SelectedIndex = 0;
            cboSpeedUnit.SelectedIndex = 0;
            // Writing the default speed fires the speed handler, which fills in the time for the
            // whole path.
            txtSpeed.Text = "5";
            txtHeight.Text = "1";
        }
        #endregion

    }
}
