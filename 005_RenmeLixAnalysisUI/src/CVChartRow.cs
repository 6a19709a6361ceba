/*
 * Hosts one chart control beside a 16-pixel header strip that holds an expand toggle, the chart's
 * name and an options menu button. Assigning Chart swaps in a new CVChartControl, copies its title
 * into the header and lays everything out again. Most public actions and menu choices are handed
 * straight to that hosted control. Two flags drive the layout: orientation puts the header along
 * the top or the left edge, and expansion keeps the row square or shrinks it to the header's
 * thickness. The row also listens for component renames from the analysis so the shown title stays
 * current.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Geodatabase;
using System.Windows.Forms.DataVisualization.Charting;
using RenmeLix.Utility;
using ESRI.ArcGIS.Geometry;
using RenmeLix.BasicUI;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// The formsmgr passed to the constructor must have a non-null Analysis, because the
    /// constructor subscribes to its rename event straight away.
    /// </summary>
    public class CVChartRow : System.Windows.Forms.Panel
    {
        /// <summary>
        /// Null until Chart is first set, and replaced whole on each later set. The forwarding
        /// methods below use it without a null check, so Chart must be assigned before they are
        /// called.
        /// </summary>
        private CVChartControl _ChartCtrl;
        private ICVFormsManager _FormsMgr;
        private ICVAnalysis _Analysis;

        // Row is either horozontal (default) or vertical
        private bool _bHorizontal = true;

        // Controls
        private Panel pnlHeader = new Panel();
        /// <summary>
        /// The label and pctName share the same bounds. Horizontal layout puts the label in front,
        /// and vertical layout puts pctName in front, showing a rotated bitmap of the title.
        /// </summary>
        private LinkLabel lblName = new LinkLabel();
        private PictureBox pctName = new PictureBox();
        /// <summary>
        /// Shows minus.gif while expanded and plus.gif while collapsed; clicking it flips Expanded.
        /// </summary>
        private PictureBox pctExpand = new PictureBox();
        /// <summary>
        /// Some menu items are hidden for good in the constructor; the rest are enabled, shown and
        /// checked again each time the menu opens.
        /// </summary>
        private CVChartOptionsButton btnMenu = new CVChartOptionsButton();

        /// <summary>
        /// Starts true, so a new row is made square by its first layout.
        /// </summary>
        private bool _bExpanded = true;

        /// <summary>
        /// Raised on every set of Expanded, even when the value does not change.
        /// </summary>
        public delegate void ExpandedChangedEventHandler(object sender, EventArgs e);
        public event ExpandedChangedEventHandler ExpandedChanged;
    
        public CVChartRow(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            // Cached so the rename subscription below and later calls use the same analysis
            // object.
            _Analysis = formsmgr.Analysis;

            // Add our controls...
            this.Controls.AddRange(new System.Windows.Forms.Control[]  {pnlHeader});
            // The order in which these are added sets their starting z-order. LayoutControls then
            // changes it with SendToBack, depending on orientation.
            pnlHeader.Controls.AddRange(new System.Windows.Forms.Control[] {lblName,pctExpand,btnMenu,pctName});

            // Set our initial state
            pnlHeader.BackColor =  CVResourceLoader.GetColor("logogrey");
            

            pctExpand.Image = (Image) CVResourceLoader.LoadBitmap("minus.gif");
            pctExpand.Size = new Size(16,16);

            btnMenu.Size = new Size(50,16);
            // A 6-point font keeps the button text inside the 16-pixel header.
            btnMenu.Font = new System.Drawing.Font(btnMenu.Font.FontFamily, 6);
            // The name label starts at x=16 and runs to the header's far edge, so it overlaps the
            // button. BringToFront keeps the button clickable above it.
            btnMenu.BringToFront();
            // The menu is set up for a row that holds a single chart.
            btnMenu.ChartOptionsMenu.MultipleCharts = false;

            // Clicking the picture shows chart info just as the link does, so it gets the same
            // hand cursor.
            pctName.Cursor = Cursors.Hand;

            // No chart exists yet, so this run only sizes the header strip and makes the expanded
            // row square.
            LayoutControls();

            // Setup our handlers
            pctExpand.Click +=new EventHandler(pctExpand_Click);
            lblName.LinkClicked +=new LinkLabelLinkClickedEventHandler(lblName_LinkClicked);
            pctName.Click +=new EventHandler(pctName_Click);

            _Analysis.ComponentRenamed +=new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);




            //Hide 
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.IndicatorProperties, false); //IndicatorProperties
            // SetupOptionsMenu never touches these items, so they stay hidden for the life of the
            // row.
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AttributeProperties, false); //AttributeProperties
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AssumptionProperties, false); //AssumptionProperties
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CollapseAll, false);
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ExpandAll, false); //ExpandAll
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CloseFullScreen, false); 
            // Attached once here and detached in Dispose.
            AddOptionsMenuHandlers();
        }

        private void AddOptionsMenuHandlers()
        {
            btnMenu.ChartOptionsMenu.Opening += new System.ComponentModel.CancelEventHandler(ChartOptionsMenu_Opening);
            btnMenu.ChartOptionsMenu.OptionItemClicked += new CVChartOptionClickedEventHandler(ChartOptionsMenu_OptionItemClicked);
        }

        private void RemoveOptionsMenuHandlers()
        {
            if (btnMenu != null && btnMenu.ChartOptionsMenu != null)
            {
                // Removing with a new delegate works because delegates compare equal when their
                // target and method match.
                btnMenu.ChartOptionsMenu.Opening -= new System.ComponentModel.CancelEventHandler(ChartOptionsMenu_Opening);
                btnMenu.ChartOptionsMenu.OptionItemClicked -= new CVChartOptionClickedEventHandler(ChartOptionsMenu_OptionItemClicked);
            }
        }

        private void ChartOptionsMenu_OptionItemClicked(object sender, CVChartOptionsEventArgs e)
        {
            // The flag is the inverse of the reported check state: a Checked item gives false, and
            // Unchecked or Indeterminate gives true. Actions that take no flag ignore it, and
            // items with no case do nothing.
            var newState = e.ItemCheckState == CheckState.Checked ? false : true;

            switch (e.OptionItem)
            {
                case ecv_ChartOptionsMenuItems.FullScreen:
                    OpenChartInNewWindow(FormWindowState.Normal);
                    break;
                case ecv_ChartOptionsMenuItems.ShowPrevious:
                    ShowPreviousValuesOnChart();
                    break;
                case ecv_ChartOptionsMenuItems.ClearPrevious:
                    ClearValuesOnChart();
                    break;
                case ecv_ChartOptionsMenuItems.ShowValues:
                    ShowValuesOnChart(newState);
                    break;
                case ecv_ChartOptionsMenuItems.ShowLegend:
                    ShowLegendOnChart(newState);
                    break;
                case ecv_ChartOptionsMenuItems.ThreeD:
                    ShowChart3D(newState);
                    break;
                case ecv_ChartOptionsMenuItems.VerticalLabels:
                    ShowChartVerticalLabels(newState);
                    break;
                case ecv_ChartOptionsMenuItems.OutsideLabels:
                    ShowChartOutsideLabels(newState);
                    break;
                case ecv_ChartOptionsMenuItems.RangeMarkers:
                    ShowChartRangeMarkers(newState);
                    break;
                case ecv_ChartOptionsMenuItems.SaveImage:
                    SaveChartImage();
                    break;
                case ecv_ChartOptionsMenuItems.Properties:
                    ShowChartProperties();
                    break;
                case ecv_ChartOptionsMenuItems.ShowAssumptions:
                    ViewChartAssumptions();
                    break;
            }
        }

        private void ChartOptionsMenu_Opening(object sender, EventArgs e)
        {
            // The menu state is rebuilt on every opening, so it matches the chart's current
            // settings. This reads Chart, so a chart must be assigned before the menu can open.
            SetupOptionsMenu(this.Chart);
        }

        private void SetupOptionsMenu(ICVChart chart)
        {
            // Turn things off

            btnMenu.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowPrevious, chart.AllowShowPreviousValues);
            // The previous-value items stay visible but are disabled when not allowed, while the
            // label and value items below are hidden outright.
            btnMenu.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ClearPrevious, chart.AllowShowPreviousValues);
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.VerticalLabels, chart.AllowShowVerticalLabels);
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.OutsideLabels, chart.AllowShowOutsideLabels);
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ShowValues, chart.AllowShowValues);
            // Range markers are offered only for range charts.
            btnMenu.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.RangeMarkers, chart.Type == ecv_ChartType.Range);

            // Set the state
            btnMenu.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowAssumptions, this.ChartHasAssumptions);

            // These check marks mirror the chart's live flags. That lets the inverse taken in
            // ChartOptionsMenu_OptionItemClicked turn a checked option off and an unchecked one
            // on.
            var newState = this.Chart.Chart3D ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ThreeD, newState);
            newState = this.Chart.ShowLegend ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowLegend, newState);
            newState = this.Chart.ShowValues ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowValues, newState);
            newState = this.Chart.VerticalLabels ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.VerticalLabels, newState);
            newState = this.Chart.OutsideLabels ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.OutsideLabels, newState);
            newState = this.Chart.RangeMarkers ? CheckState.Checked : CheckState.Unchecked;
            btnMenu.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.RangeMarkers, newState);
        }   

        public CVChartWindow OpenChartInNewWindow(System.Windows.Forms.FormWindowState winState)
        {
            // Returns the new window so callers can keep working with it.
            return _ChartCtrl.OpenInNewWindow(winState);
        }
        public void ShowPreviousValuesOnChart()
        {
            _ChartCtrl.ShowPreviousChartValues();
        }
        public void ClearValuesOnChart()
        {
            _ChartCtrl.ClearPreviousValues();
        }
        public void ShowValuesOnChart(bool show)
        {
            _ChartCtrl.ShowValuesOnChart(show);
        }
        public void ShowLegendOnChart(bool show)
        {
            _ChartCtrl.ShowLegendOnChart(show);
        }

        public void ShowChart3D(bool show3D)
        {
            _ChartCtrl.ShowChartIn3D(show3D);
        }

        public void ShowChartVerticalLabels(bool labelsOn)
        {
            _ChartCtrl.ShowVerticalLabelsOnChart(labelsOn);
        }
        public void ShowChartOutsideLabels(bool labelsOn)
        {
            _ChartCtrl.ShowOutsideLabelsOnChart(labelsOn);
        }
        public void ShowChartRangeMarkers(bool markersOn)
        {
            _ChartCtrl.ShowRangeMarkersOnChart(markersOn);
        }

        public void SaveChartImage()
        {
            _ChartCtrl.SaveChartAsImage();
        }
        /// <summary>
        /// Unlike the parameterless overload, this passes the target file name and image format
        /// through to the control.
        /// </summary>
        public void SaveChartImage(string filename, System.Drawing.Imaging.ImageFormat type)
        {
            _ChartCtrl.SaveImage(filename, type);
        }
        public void ShowChartProperties()
        {
            _ChartCtrl.ShowChartInfo();
        }
        public void ViewChartAssumptions ()
        {
            _ChartCtrl.ShowAssumptions();
        }
        // Methods

        public void Dispose()
        {
            // Menu handlers are detached first. Then the chart is removed and disposed, and the
            // header is disposed, which also disposes the header's child controls, before the base
            // panel is disposed.
            RemoveOptionsMenuHandlers();

            if (_ChartCtrl != null)
            {
                this.Controls.Remove(_ChartCtrl);
                _ChartCtrl.Dispose();
            }
            // Once this is null, Chart returns null and the members that check for null do
            // nothing.
            _ChartCtrl = null;
            pnlHeader.Dispose();
            this.Controls.Clear();
            base.Dispose();
        }

        // Properties

        public bool Expanded
        {
            set
            {
                // toggle
                _bExpanded = value;

                // Rebuilding the layout below either collapses the row to the header's 16-pixel
                // thickness or squares it. For example, a horizontal 200x200 row collapses to
                // 200x16.
                if (_bExpanded)
                    pctExpand.Image = (Image) CVResourceLoader.LoadBitmap("minus.gif"); 
                else
                    pctExpand.Image = (Image) CVResourceLoader.LoadBitmap("plus.gif"); 

                LayoutControls();
     
                // Listeners are told after the layout, so they see the row's new size.
                if (ExpandedChanged != null)
                    ExpandedChanged(this, EventArgs.Empty);
            }
            get
            {
                return _bExpanded;
            }
        }

        public bool Horizontal
        {
            set
            {
                _bHorizontal = value;
                // Switching to vertical also rebuilds the rotated name bitmap, since
                // LayoutControls calls CreateVertName in that branch.
                LayoutControls();
            }
            get
            {
                return _bHorizontal;
            }
        }

        // Resize our container and our setting size of child controls

        private void ResizeControls()
        {
            // Runs from OnSizeChanged. It sets only the lengths along the header and the chart
            // size, never the row's own size, so it cannot start another size-change event.
            int newWidth = 0;
            int newHeight = 0;

            // Get our new size
            newWidth = this.Width;
            newHeight = this.Height;

            // Handle orientation updates
        if (_bHorizontal)
        {
            pnlHeader.Width = newWidth;

            // The first 16 pixels belong to the expand icon, so a 200-wide row gives a label 184
            // wide.
            lblName.Width = newWidth - 16;
            pctName.Width = lblName.Width;

                // The button is right-aligned with a 2-pixel margin: 200 - 50 - 2 puts it at
                // x=148.
                btnMenu.Location = new Point(pnlHeader.Width -  btnMenu.Width  - 2,0);
            }
            else
            {
                pnlHeader.Height = newHeight;

            lblName.Height = newHeight - 16;
            pctName.Height = lblName.Height;

            // In vertical mode the button sits at the bottom of the header, again with a 2-pixel
            // margin.
            btnMenu.Location = new Point(0,  pnlHeader.Height -  btnMenu.Height   - 2);
        }

        // A collapsed row leaves the chart's size alone. An expanded horizontal 200x200 row gives
        // the chart 200x184.
        if (_bExpanded && _ChartCtrl != null)
        {
                if (_bHorizontal)
                    _ChartCtrl.Size = new Size(newWidth, newHeight - pnlHeader.Height);
                else
                    _ChartCtrl.Size = new Size(newWidth - pnlHeader.Width, newHeight);
            }
        }

        // Position our child controls

        private void LayoutControls()
        {
            // Sets the size and position of every child from the row's current size, then changes
            // the row's own size. That change fires OnSizeChanged, which then runs ResizeControls.
            int newWidth = 0;
            int newHeight = 0;

            // Get our current size
            newWidth = this.Width;
            newHeight = this.Height;


            if (_bHorizontal)
            {
                pctName.SendToBack();

                // The header runs along the top, 16 high, and the chart starts just below it at
                // y=16.
                pnlHeader.Size = new Size(newWidth, 16);

                lblName.Location = new Point(16,0);
                lblName.Size = new Size(newWidth - 16, 16);

                if (_ChartCtrl != null)
                {
                    _ChartCtrl.Location = new Point(0,16);                   
                    _ChartCtrl.Size = new Size(newWidth, newHeight - pnlHeader.Height);              
                }
            }
            else
            {
                // The bitmap is rebuilt before the layout, because the label cannot draw vertical
                // text. Sending the label back leaves the rotated picture in front.
                CreateVertName();
                lblName.SendToBack();

                // The header runs down the left edge, 16 wide, and the chart starts just right of
                // it at x=16.
                pnlHeader.Size = new Size(16, newHeight);

                lblName.Location = new Point(0,16);
                lblName.Size = new Size(16,newHeight - 16);
                
                if (_ChartCtrl != null)
                {
                    _ChartCtrl.Location = new Point(16,0);
                    _ChartCtrl.Size = new Size(newWidth - pnlHeader.Width, newHeight);
                }
            }

            // Lets the button match the header's direction.
            btnMenu.SetOrientation(_bHorizontal);

            // Sync up our name container
            pctName.Size = lblName.Size;
            // With the size set just above, the picture box takes the label's exact bounds, so
            // whichever is in front sits in the same place.
            pctName.Location = lblName.Location;


            // now resize the parent...

            // If collapsed to keep height in sync
            if (!_bExpanded)
            {
                // A collapsed row shrinks to the header's 16-pixel thickness across the header.
                if (_bHorizontal)
                    this.Height = pnlHeader.Height;
                else
                    this.Width = pnlHeader.Width;
            }

            // Keep us square
            if (_bExpanded)
            {
                // An expanded row is squared from its length along the header. A horizontal row
                // 300 wide becomes 300 tall, leaving the chart 300x284.
                if (_bHorizontal)
                    this.Height =  this.Width;
                else
                    this.Width = this.Height;
            }
        }

        // LinkLabel sucks for vertical display so if we want vertical we need to create
        // a bitmap representation of our text
        private void CreateVertName()
        {
            // Measures the title in the label's font and draws it in the link colour onto a bitmap
            // of that size filled with the label's back colour. It then rotates the bitmap and
            // puts it in pctName.
            Image myBitmap = null;

            // Calculates the size of the area that the text will fill
            SizeF textArea = new SizeF();
            SolidBrush textSB = new SolidBrush(lblName.LinkColor);

            Graphics g1 = lblName.CreateGraphics();
            textArea = g1.MeasureString(lblName.Text, lblName.Font);
            g1.Dispose();


            // Each side is rounded up and held at least 1, so a title that measures zero wide
            // still gives a valid bitmap. For example, a 83.4x13.2 measurement becomes an 84x14
            // bitmap.
            myBitmap = new Bitmap(Math.Max(1, (int) Math.Ceiling(textArea.Width)), Math.Max(1, (int) Math.Ceiling(textArea.Height)));

            Graphics g = Graphics.FromImage(myBitmap);
            SolidBrush bitmapSB = new SolidBrush(lblName.BackColor);

            // Clear bitmap
            g.FillRectangle(bitmapSB, 0, 0, myBitmap.Width, myBitmap.Height);

            // Draw text
            g.DrawString(lblName.Text, lblName.Font, textSB, new PointF(0, 0));

            g.Dispose();
            textSB.Dispose();
            bitmapSB.Dispose();

            // Rotate for vertical and set as PictureBox Image
            myBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
            // The old image is disposed only after the new one is in place, so the picture box
            // never shows a disposed image.
            Image oldImage = pctName.Image;
            pctName.Image = myBitmap;
            if (oldImage != null)
                oldImage.Dispose();
            pctName.Refresh();
        }

        // Handle clicks to our expand toggle control
        private void pctExpand_Click(object sender, EventArgs e)
        {
            // Toggle our state
            Expanded = !Expanded;
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // Once expanded it will stay square...
            if (_bExpanded && this.Height != this.Width)
            {
                if (_bHorizontal)
                    this.Height = this.Width;
                else
                    this.Width = this.Height;
            }
            else
            {
                ResizeControls();
                base.OnSizeChanged(e);
            }
        }

        private void lblName_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The name link and the picture lead to the same chart info, and both do nothing when
            // no chart is set.
            if (_ChartCtrl != null)
                _ChartCtrl.ShowChartInfo();
        }

        private void pctName_Click(object sender, EventArgs e)
        {
            if (_ChartCtrl != null)
                _ChartCtrl.ShowChartInfo();
        }

        public ICVChart Chart
        {
            set
            {
                // Out with the old
                if (_ChartCtrl != null)
                {
                    // The old control is removed and disposed before the new one is built, so the
                    // row holds only one chart at a time.
                    this.Controls.Remove(_ChartCtrl);
                    _ChartCtrl.Dispose();
                }

                // In with the new
                _ChartCtrl = new CVChartControl(value,_FormsMgr );
                this.Controls.Add(_ChartCtrl);

                // The title is assigned before the layout runs. In vertical mode, the rotated name
                // bitmap is built during this layout.
                this.lblName.Text = value.Title;

                // Places the new chart under or beside the header and sizes it to the row.
                LayoutControls();
            }
            get
            {
                if (_ChartCtrl != null)
                    return _ChartCtrl.Chart;
                else
                    return null;
            }
        }

        public ICVScenario Scenario
        {
            set
            {
                // Write-only, and ignored while no chart is set, so assign Chart first. ChartMode
                // below works the same way.
                if (_ChartCtrl != null)
                    _ChartCtrl.Scenario = value;
            }
        }
        public ecv_ChartMode ChartMode
        {
            set
            {
                if (_ChartCtrl != null)
                    _ChartCtrl.ChartMode = value;
            }
        }
        public bool ChartHasAssumptions
        {
            get
            {
                // SetupOptionsMenu uses this value to enable the Show Assumptions item.
                if (_ChartCtrl != null)
                    return _ChartCtrl.ChartHasAssumptions;
                else
                    return true; // to be safe
            }
        }
        private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
        {
            // Casting both sides to object compares references, so only the row holding that exact
            // chart object updates its title.
            if ((object)e.Component == (object)this.Chart)
            {
                lblName.Text = ((ICVChart)e.Component).Title;
                // In horizontal mode the label shows the new text directly. In vertical mode the
                // picture in front must be redrawn.
                if (!_bHorizontal)
                    CreateVertName();
            }
        }

    }
}
