/*
 * Wraps a TomSawyer TSGraphEditor in a Windows Forms control, so a form can host the editor like
 * any other control. The constructor creates the editor bound to this control and makes an
 * AxTSGraphEditorControlEventMulticaster its Sink. The editor's events then come back through the
 * internal Raise methods and out through the public events. Window overrides turn each resize,
 * paint, mouse and key message into the editor's calls, with buttons and modifiers packed into the
 * editor's bit fields. The key handlers let the editor consume a key by zeroing it. Most
 * properties and methods pass straight through to the editor, and Dispose clears the Sink again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TomSawyer;

namespace ObriTix
{
/// <summary>
/// AxTSGraphEditorControl is the graph editor control: a window that shows the graphs of its graph
/// manager through the TomSawyer graph editor, passes it the window's size, paint, mouse and key
/// input, and raises the editor's events through AxTSGraphEditorControlEventMulticaster.
/// </summary>
[DefaultEvent("doubleClickOnObject")]
[DesignTimeVisible( true )]
public class AxTSGraphEditorControl : Control, ISupportInitialize
{
  /// <summary>
  /// The editor that holds the graphs and does the drawing, hit testing and tools.
  /// </summary>
  private TSGraphEditor ocx;
  /// <summary>
  /// Receives the editor's events as its Sink and hands each one to the matching Raise method of
  /// this control. It is created once in the constructor and lives as long as the control.
  /// </summary>
  private AxTSGraphEditorControlEventMulticaster eventMulticaster;
  /// <summary>
  /// The Windows Forms tooltip that actually appears. OnMouseMove sets its text to the tooltip text
  /// of the object under the mouse, and the setToolTip color and delay methods copy their values
  /// onto it.
  /// </summary>
  private ToolTip toolTip;

  /// <summary>
  /// Initializes a new instance of AxTSGraphEditorControl.
  /// </summary>
  public AxTSGraphEditorControl()
  {
    // AllPaintingInWmPaint with OptimizedDoubleBuffer routes all drawing through OnPaint into a
    // buffered Graphics, so the editor's drawing does not flicker. ResizeRedraw repaints the whole
    // client area after a resize. Selectable lets OnMouseDown give the control focus, so key
    // messages reach the key overrides.
    SetStyle( ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true );
    ocx = new TSGraphEditor( this );
    // The multicaster must exist before it is assigned as the Sink on the next line. From that
    // point, events the editor raises reach the public events of this control.
    eventMulticaster = new AxTSGraphEditorControlEventMulticaster( this );
    ocx.Sink = eventMulticaster;
    toolTip = new ToolTip();
    // Gives the editor the starting client size. OnResize sends every later size, so the editor's
    // device size follows the window.
    ocx.SetDeviceSize( ClientSize.Width, ClientSize.Height );
  }

  /// <summary>
  /// The saved state of the ActiveX version of the control. It is kept and not read.
  /// </summary>
  [Browsable( false )]
  [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
  public AxHost.State OcxState { get; set; }

  /// <summary>
  /// Both are empty, so designer code that calls them in pairs defers nothing: every property set
  /// between them reaches the editor at once.
  /// </summary>
  void ISupportInitialize.BeginInit() { }
  void ISupportInitialize.EndInit() { }

  /// <summary>
  /// Each of these events fires only from its Raise method below, on an editor callback. The Event
  /// suffix on the mouse and key events keeps them apart from Control's own MouseUp, KeyDown and
  /// the rest, which still fire because every override calls its base method.
  /// </summary>
  public event _DTSGraphEditorEvents_MouseUpEventHandler MouseUpEvent;
  public event _DTSGraphEditorEvents_MouseMoveEventHandler MouseMoveEvent;
  public event _DTSGraphEditorEvents_MouseDownEventHandler MouseDownEvent;
  public event _DTSGraphEditorEvents_KeyUpEventHandler KeyUpEvent;
  public event _DTSGraphEditorEvents_KeyPressEventHandler KeyPressEvent;
  public event _DTSGraphEditorEvents_KeyDownEventHandler KeyDownEvent;
  public event _DTSGraphEditorEvents_OLEDragOverEventHandler OLEDragOver;
  /// <summary>
  /// The only editor event here that uses the plain EventHandler, so its handlers get an EventArgs
  /// rather than an editor event object.
  /// </summary>
  public event System.EventHandler OLEDragLeave;
  public event _DTSGraphEditorEvents_OLEDragEnterEventHandler OLEDragEnter;
  public event _DTSGraphEditorEvents_OLEDragDropEventHandler OLEDragDrop;
  public event _DTSGraphEditorEvents_postInPlaceEditEventHandler postInPlaceEdit;
  public event _DTSGraphEditorEvents_writeDataEventHandler writeData;
  public event _DTSGraphEditorEvents_readDataEventHandler readData;
  public event _DTSGraphEditorEvents_graphBoundsChangeEventHandler graphBoundsChange;
  public event _DTSGraphEditorEvents_postDropObjectsEventHandler postDropObjects;
  public event _DTSGraphEditorEvents_postReconnectEdgeEventHandler postReconnectEdge;
  public event _DTSGraphEditorEvents_preReconnectEdgeEventHandler preReconnectEdge;
  public event _DTSGraphEditorEvents_postResizeObjectEventHandler postResizeObject;
  public event _DTSGraphEditorEvents_preResizeObjectEventHandler preResizeObject;
  public event _DTSGraphEditorEvents_postMoveObjectsEventHandler postMoveObjects;
  public event _DTSGraphEditorEvents_preMoveObjectsEventHandler preMoveObjects;
  public event _DTSGraphEditorEvents_postTransferObjectsEventHandler postTransferObjects;
  public event _DTSGraphEditorEvents_preTransferObjectsEventHandler preTransferObjects;
  public event _DTSGraphEditorEvents_postPasteEventHandler postPaste;
  public event _DTSGraphEditorEvents_postDeleteObjectsEventHandler postDeleteObjects;
  public event _DTSGraphEditorEvents_preDeleteObjectEventHandler preDeleteObject;
  public event _DTSGraphEditorEvents_preAddEdgeEventHandler preAddEdge;
  public event _DTSGraphEditorEvents_postAddObjectEventHandler postAddObject;
  public event _DTSGraphEditorEvents_dialogCloseEventHandler dialogClose;
  public event _DTSGraphEditorEvents_switchToStandardToolEventHandler switchToStandardTool;
  public event _DTSGraphEditorEvents_postDrawMarqueeEventHandler postDrawMarquee;
  public event _DTSGraphEditorEvents_postScrollZoomEventHandler postScrollZoom;
  public event _DTSGraphEditorEvents_preScrollZoomEventHandler preScrollZoom;
  public event _DTSGraphEditorEvents_postSelectEventHandler postSelect;
  public event _DTSGraphEditorEvents_preSelectEventHandler preSelect;
  public event _DTSGraphEditorEvents_postLayoutEventHandler postLayout;
  public event _DTSGraphEditorEvents_preLayoutEventHandler preLayout;
  public event _DTSGraphEditorEvents_layoutPropertyChangeEventHandler layoutPropertyChange;
  public event _DTSGraphEditorEvents_mouseMoveOnObjectEventHandler mouseMoveOnObject;
  /// <summary>
  /// This is the class's DefaultEvent, so double-clicking the control in the designer wires a
  /// handler to it.
  /// </summary>
  public event _DTSGraphEditorEvents_doubleClickOnObjectEventHandler doubleClickOnObject;
  public event _DTSGraphEditorEvents_rightMouseUpOnObjectEventHandler rightMouseUpOnObject;
  public event _DTSGraphEditorEvents_rightMouseDownOnObjectEventHandler rightMouseDownOnObject;
  public event _DTSGraphEditorEvents_leftMouseUpOnObjectEventHandler leftMouseUpOnObject;
  public event _DTSGraphEditorEvents_leftMouseDownOnObjectEventHandler leftMouseDownOnObject;

  // Properties

  [Browsable( false )]
  public virtual int hWnd { get { return Handle.ToInt32(); } }
  [Browsable( false )]
  public virtual TSGraph graph { get { return ocx.graph; } set { ocx.graph = value; } }
  [Browsable( false )]
  public virtual TSGraphManager graphManager { get { return ocx.graphManager; } set { ocx.graphManager = value; } }
  [Browsable( false )]
  public virtual TSGraph mainDisplayGraph { get { return ocx.mainDisplayGraph; } set { ocx.mainDisplayGraph = value; } }
  [Browsable( false )]
  public virtual TSGraph selectedGraph { get { return ocx.selectedGraph; } }
  [Browsable( false )]
  public virtual TSObjectFactory factory { get { return ocx.factory; } set { ocx.factory = value; } }
  [Browsable( false )]
  public virtual TSToolManager toolManager { get { return ocx.toolManager; } set { ocx.toolManager = value; } }
  [Browsable( false )]
  public virtual TSRangeModel rangeModel { get { return ocx.rangeModel; } }
  [Browsable( false )]
  public virtual TSTransform transform { get { return ocx.transform; } }
  [Browsable( false )]
  public virtual TSGraphDisplay graphDisplay { get { return ocx.graphDisplay; } }
  [Browsable( false )]
  public virtual TSDisplayPreferences displayPreferences { get { return ocx.displayPreferences; } set { ocx.displayPreferences = value; } }
  [Browsable( false )]
  public virtual TSDisplayPreferencesDialog displayPreferencesDialog { get { return ocx.displayPreferencesDialog; } set { ocx.displayPreferencesDialog = value; } }
  [Browsable( false )]
  public virtual TSLayoutConstraintsDialog layoutConstraintsDialog { get { return ocx.layoutConstraintsDialog; } set { ocx.layoutConstraintsDialog = value; } }
  [Browsable( false )]
  public virtual TSLayoutPropertiesDialog layoutPropertiesDialog { get { return ocx.layoutPropertiesDialog; } set { ocx.layoutPropertiesDialog = value; } }
  [Browsable( false )]
  public virtual TSObjectInspector objectInspector { get { return ocx.objectInspector; } set { ocx.objectInspector = value; } }
  [Browsable( false )]
  public virtual TSOverviewWindow overviewWindow { get { return ocx.overviewWindow; } set { ocx.overviewWindow = value; } }
  [Browsable( false )]
  public virtual TSCutCopyPasteControl cutCopyPasteControl { get { return ocx.cutCopyPasteControl; } set { ocx.cutCopyPasteControl = value; } }
  /// <summary>
  /// Write-only: the value goes to the editor and cannot be read back through this control. The
  /// same holds for externalOverviewWindow, disableMouseMoveEvents and updateImmediatelyOnScroll.
  /// </summary>
  [Browsable( false )]
  public virtual int externalObjectInspector { set { ocx.externalObjectInspector = value; } }
  [Browsable( false )]
  public virtual int externalOverviewWindow { set { ocx.externalOverviewWindow = value; } }
  /// <summary>
  /// Besides reaching the editor, this flag is read by IsInputKey on every key. While it is true,
  /// navigation keys such as Tab and the arrows reach OnKeyDown instead of moving focus.
  /// </summary>
  public virtual bool catchAllKeys { get { return ocx.catchAllKeys; } set { ocx.catchAllKeys = value; } }
  public virtual bool disableMouseMoveEvents { set { ocx.disableMouseMoveEvents = value; } }
  public virtual bool disableWarningOnDelete { get { return ocx.disableWarningOnDelete; } set { ocx.disableWarningOnDelete = value; } }
  public virtual bool enableKeyEventsDuringDrag { get { return ocx.enableKeyEventsDuringDrag; } set { ocx.enableKeyEventsDuringDrag = value; } }
  public virtual bool updateImmediatelyOnScroll { set { ocx.updateImmediatelyOnScroll = value; } }
  public virtual string licenseErrorText { get { return ocx.licenseErrorText; } set { ocx.licenseErrorText = value; } }
  [Browsable( false )]
  public virtual object nothingVariant { get { return ocx.nothingVariant; } }
  /// <summary>
  /// The handle of the tooltip window, 0 until a tooltip has been shown.
  /// </summary>
  [Browsable( false )]
  public virtual int toolTipControl { get { return 0; } }

  // Methods

  public virtual void AboutBox() { ocx.AboutBox(); }
  /// <summary>
  /// The license, name and version calls below go straight to the editor and return whatever it
  /// returns.
  /// </summary>
  public virtual void addLicense( string keyString ) { ocx.addLicense( keyString ); }
  public virtual bool checkLicense( TSLicenseFeature featureName ) { return ocx.checkLicense( featureName ); }
  public virtual void clearLicenses() { ocx.clearLicenses(); }
  public virtual void setAppName( string appName ) { ocx.setAppName( appName ); }
  public virtual string getAppName() { return ocx.getAppName(); }
  public virtual string getBuildString() { return ocx.getBuildString(); }
  public virtual string getTierString() { return ocx.getTierString(); }
  public virtual string getTrackString() { return ocx.getTrackString(); }
  public virtual string getVersionString() { return ocx.getVersionString(); }

  public virtual double zoomLevel() { return ocx.zoomLevel(); }
  public virtual void zoom( double zoomLevel ) { ocx.zoom( zoomLevel ); }
  public virtual void zoomToRect( TSRect rect ) { ocx.zoomToRect( rect ); }
  public virtual void fitInWindow() { ocx.fitInWindow(); }
  public virtual void centerPageAt( double x, double y ) { ocx.centerPageAt( x, y ); }
  /// <summary>
  /// The page center comes back through the two ref parameters. Whatever values the caller passes
  /// in are handed to the editor as they are.
  /// </summary>
  public virtual void getPageCenter( ref double x, ref double y ) { ocx.getPageCenter( ref x, ref y ); }
  public virtual void scrollBy( double dx, double dy ) { ocx.scrollBy( dx, dy ); }
  /// <summary>
  /// Passes the flag through. The editor decides how the scroll ranges are fitted to the graph.
  /// </summary>
  public virtual void updateScrollRanges( bool fitRangeToGraph ) { ocx.updateScrollRanges( fitRangeToGraph ); }
  public virtual void enableScrollBars( TSScrollBarType scrollBarType, bool bEnable ) { ocx.enableScrollBars( scrollBarType, bEnable ); }
  public virtual bool isScrollBarEnabled( TSScrollBarType scrollBarType ) { return ocx.isScrollBarEnabled( scrollBarType ); }
  public virtual TSPoint devicePoint() { return ocx.devicePoint(); }
  public virtual TSPoint logicalPoint() { return ocx.logicalPoint(); }

  public virtual void setRedraw( bool redraw ) { ocx.setRedraw( redraw ); }
  /// <summary>
  /// Spelled with the Ctl prefix, this method does not collide with Control.Invalidate. It forwards
  /// the immediate-update flag to the editor.
  /// </summary>
  public virtual void Ctlinvalidate( bool immediateUpdate ) { ocx.Ctlinvalidate( immediateUpdate ); }
  public virtual void invalidateDeviceRect( TSRect rect, bool immediateUpdate ) { ocx.invalidateDeviceRect( rect, immediateUpdate ); }
  public virtual void invalidateLogicalRect( TSRect logicalRect, bool immediateUpdate ) { ocx.invalidateLogicalRect( logicalRect, immediateUpdate ); }
  /// <summary>
  /// Colors are Win32 integers here, as setToolTipBkColor shows by reading them with
  /// ColorTranslator.FromWin32.
  /// </summary>
  public virtual void makeTransparent( int color ) { ocx.makeTransparent( color ); }
  public virtual void makeOpaque( int color ) { ocx.makeOpaque( color ); }
  public virtual bool isTransparent( int color ) { return ocx.isTransparent( color ); }

  /// <summary>
  /// The hit tests take the point and start graph as given. OnMouseMove calls graphObjectAtPoint
  /// with client pixel coordinates, a null start graph and deep set to true.
  /// </summary>
  public virtual TSNode nodeAtPoint( int x, int y, TSGraph startGraph, bool deep ) { return ocx.nodeAtPoint( x, y, startGraph, deep ); }
  public virtual TSEdge edgeAtPoint( int x, int y, TSGraph startGraph, bool deep ) { return ocx.edgeAtPoint( x, y, startGraph, deep ); }
  public virtual TSLabel labelAtPoint( int x, int y, TSGraph startGraph, bool deep ) { return ocx.labelAtPoint( x, y, startGraph, deep ); }
  public virtual TSConnector connectorAtPoint( int x, int y, TSGraph startGraph, bool deep ) { return ocx.connectorAtPoint( x, y, startGraph, deep ); }
  public virtual TSGraphObject graphObjectAtPoint( int x, int y, TSGraph startGraph, bool deep ) { return ocx.graphObjectAtPoint( x, y, startGraph, deep ); }
  public virtual TSGraph graphAtPoint( int x, int y ) { return ocx.graphAtPoint( x, y ); }
  /// <summary>
  /// Builds its list from the editor for the given rectangle and graph. The graph parameter hides
  /// the graph property inside this method.
  /// </summary>
  public virtual TSDList buildListTouchingRect( TSRect rect, TSGraph graph ) { return ocx.buildListTouchingRect( rect, graph ); }

  public virtual void deleteSelected() { ocx.deleteSelected(); }
  public virtual void blinkSelectedObjects() { ocx.blinkSelectedObjects(); }
  public virtual void inPlaceTextEdit( TSGraphObject graphObject, TSPoint logicalPoint ) { ocx.inPlaceTextEdit( graphObject, logicalPoint ); }
  public virtual void sendMouseEvent( TSMouseEventType eventType ) { ocx.sendMouseEvent( eventType ); }
  public virtual void setQuickKey( TSQuickKeyAction action, int key, TSModKey modKeys ) { ocx.setQuickKey( action, key, modKeys ); }
  public virtual void setAlternateQuickKey( TSQuickKeyAction action, int key, TSModKey modKeys ) { ocx.setAlternateQuickKey( action, key, modKeys ); }
  public virtual void getQuickKey( TSQuickKeyAction action, ref int key, ref TSModKey modKeys ) { ocx.getQuickKey( action, ref key, ref modKeys ); }

  /// <summary>
  /// The save methods report failure through the editor's error code, string or bool return value.
  /// They throw nothing of their own.
  /// </summary>
  public virtual TSSaveImageErrorCode saveAsBMP( string fileName, TSRect logicalGraphRect, int imageWidth, int imageHeight, bool selectedObjectsOnly, short biBits, short biCompression )
  {
    return ocx.saveAsBMP( fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, biBits, biCompression );
  }
  public virtual TSSaveImageErrorCode saveAsJPG( string fileName, TSRect logicalGraphRect, int imageWidth, int imageHeight, bool selectedObjectsOnly, short qualityPercent )
  {
    return ocx.saveAsJPG( fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent );
  }
  public virtual TSSaveImageErrorCode saveAsEMF( string fileName, TSRect logicalGraphRect, int imageWidth, int imageHeight, bool selectedObjectsOnly, bool transparent, string emfDescription )
  {
    return ocx.saveAsEMF( fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, transparent, emfDescription );
  }
  public virtual string saveAsJPGWithHTML( string fileName, TSRect logicalGraphRect, int imageWidth, int imageHeight, bool selectedObjectsOnly, short qualityPercent, string imageAttributes, string mapAttributes, string areaAttributes, bool addHTTP )
  {
    return ocx.saveAsJPGWithHTML( fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, mapAttributes, areaAttributes, addHTTP );
  }
  /// <summary>
  /// Returns the editor's result for the copy, with the rectangle, size and flags passed through
  /// unchanged.
  /// </summary>
  public virtual bool copyToClipboard( TSRect logicalGraphRect, int imageWidth, int imageHeight, bool selectedObjectsOnly, bool enhancedMetafile, bool transparent )
  {
    return ocx.copyToClipboard( logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, enhancedMetafile, transparent );
  }
  public virtual string loadSaveAsImageDialog( string initialFilename, bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName )
  {
    return ocx.loadSaveAsImageDialog( initialFilename, showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName );
  }

  /// <summary>
  /// Printing, preview and the print dialogs are shown by the editor. This control only forwards
  /// the titles and flags.
  /// </summary>
  public virtual void printGraph( string documentTitle, bool showPrintDialog, bool showProgressDialog ) { ocx.printGraph( documentTitle, showPrintDialog, showProgressDialog ); }
  public virtual void printPreview( string windowTitle, string documentTitle, bool canMoveParent ) { ocx.printPreview( windowTitle, documentTitle, canMoveParent ); }
  public virtual void loadSystemPrintDialog() { ocx.loadSystemPrintDialog(); }
  public virtual void loadPrintSetupDialog( bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName )
  {
    ocx.loadPrintSetupDialog( showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName );
  }
  public virtual void loadPrintSetupDialogWithDefaults( bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName,
    TSPrintArea defaultPrintArea, TSPrintScaleBy defaultScaleBy, int defaultNumberOfPageColumns, int defaultNumberOfPageRows, bool defaultPrintCaption,
    string defaultCaption, int defaultCaptionColor, stdole.StdFont defaultCaptionLogFont, TSPrintCaptionPosition defaultCaptionPosition, bool defaultPrintBorder,
    double defaultMarginSize, double defaultBorderWidth, int defaultBorderColor, bool defaultPrintCropMarks, bool defaultPrintPageNumbers,
    bool defaultPrintBackground, bool defaultPrintGrid )
  {
    // Forwards every default in the same order it is received. An argument added on one side must
    // be added in the same position on the other.
    ocx.loadPrintSetupDialogWithDefaults( showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy,
      defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont,
      defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks,
      defaultPrintPageNumbers, defaultPrintBackground, defaultPrintGrid );
  }
  /// <summary>
  /// The text the user typed comes back through buffer, and the bool is the editor's result. The
  /// dialog type, min and max are passed through for the editor to use.
  /// </summary>
  public virtual bool loadInputDialog( string caption, string prompt, ref string buffer, TSInputDialogType dialogType, double min, double max )
  {
    return ocx.loadInputDialog( caption, prompt, ref buffer, dialogType, min, max );
  }

  /// <summary>
  /// Stored on the editor and also applied to the Windows Forms tooltip that OnMouseMove shows.
  /// FromWin32 reads the low byte as red, so 0x0000FF gives a red background.
  /// </summary>
  public virtual void setToolTipBkColor( int backgroundColor ) { ocx.toolTipBkColor = backgroundColor; toolTip.BackColor = ColorTranslator.FromWin32( backgroundColor ); }
  /// <summary>
  /// Reads the editor's stored value, not the tooltip's BackColor. The two agree only while
  /// setToolTipBkColor is the way the color is changed.
  /// </summary>
  public virtual int getToolTipBkColor() { return ocx.toolTipBkColor; }
  /// <summary>
  /// Like the background color: 0x00FF00 gives green text on both the editor and the tooltip.
  /// </summary>
  public virtual void setToolTipTextColor( int textColor ) { ocx.toolTipTextColor = textColor; toolTip.ForeColor = ColorTranslator.FromWin32( textColor ); }
  public virtual int getToolTipTextColor() { return ocx.toolTipTextColor; }
  /// <summary>
  /// The delay in milliseconds goes to both the editor and the tooltip's InitialDelay.
  /// </summary>
  public virtual void setToolTipInitialDelayTime( int milliseconds ) { ocx.toolTipInitialDelayTime = milliseconds; toolTip.InitialDelay = milliseconds; }
  public virtual int getToolTipInitialDelayTime() { return ocx.toolTipInitialDelayTime; }
  /// <summary>
  /// Unlike the color and delay, the maximum width reaches only the editor and not the Windows
  /// Forms tooltip.
  /// </summary>
  public virtual void setToolTipMaxWidth( int maxWidth ) { ocx.toolTipMaxWidth = maxWidth; }
  public virtual int getToolTipMaxWidth() { return ocx.toolTipMaxWidth; }
  /// <summary>
  /// The four values go into the TSRect in left, top, right, bottom order. The getter returns the
  /// rectangle the editor holds.
  /// </summary>
  public virtual void setToolTipMargins( int left, int top, int right, int bottom ) { ocx.toolTipMargins = new TSRect( left, top, right, bottom ); }
  public virtual TSRect getToolTipMargins() { return ocx.toolTipMargins; }

  // Window input: the editor hears the window's size, paint, mouse and keys.

  /// <summary>
  /// Mouse buttons as the editor's bit field: 0x1 left, 0x2 right, 0x4 middle.
  /// </summary>
  private static short ButtonBits( MouseButtons buttons )
  {
    // Each set button adds its bit. Left and Right pressed together give 1 | 2 = 3, and a middle
    // click alone gives 4. XButton1 and XButton2 add nothing, so they give 0.
    return (short) (((buttons & MouseButtons.Left) != 0 ? 1 : 0) | ((buttons & MouseButtons.Right) != 0 ? 2 : 0) | ((buttons & MouseButtons.Middle) != 0 ? 4 : 0));
  }

  /// <summary>
  /// Modifier keys as the editor's bit field: 0x1 SHIFT, 0x2 CTRL, 0x4 ALT.
  /// </summary>
  private static short ShiftBits( Keys modifiers )
  {
    // Each set modifier adds its bit. SHIFT plus CTRL gives 1 | 2 = 3, and CTRL plus ALT gives 2 |
    // 4 = 6.
    return (short) (((modifiers & Keys.Shift) != 0 ? 1 : 0) | ((modifiers & Keys.Control) != 0 ? 2 : 0) | ((modifiers & Keys.Alt) != 0 ? 4 : 0));
  }

  protected override void OnResize( EventArgs e )
  {
    // The editor gets the new size before base.OnResize raises Resize, so Resize handlers already
    // see the editor at the new size.
    ocx.SetDeviceSize( ClientSize.Width, ClientSize.Height );
    base.OnResize( e );
  }

  protected override void OnPaint( PaintEventArgs e )
  {
    // The editor draws into the Graphics of this paint message, which is the double buffer set up
    // in the constructor. base.OnPaint runs afterwards, so Paint subscribers draw on top of the
    // graph.
    ocx.Paint( e.Graphics );
    base.OnPaint( e );
  }

  protected override void OnMouseDown( MouseEventArgs e )
  {
    base.OnMouseDown( e );
    // Taking focus on every press is what routes later key messages to OnKeyDown, OnKeyUp and
    // OnKeyPress. CanFocus is false while the control is disabled or hidden.
    if ( CanFocus ) Focus();
    // The second press of a double click has Clicks equal to 2 and is not sent as a press. The
    // editor receives that click through OnMouseDown-free OnMouseDoubleClick instead.
    if ( e.Clicks < 2 )
    {
      ocx.MouseDown( ButtonBits( e.Button ), ShiftBits( ModifierKeys ), e.X, e.Y );
    }
  }

  protected override void OnMouseUp( MouseEventArgs e )
  {
    base.OnMouseUp( e );
    // Every release is forwarded, including the one that ends a double click. ModifierKeys is the
    // live keyboard state at the time this message is handled.
    ocx.MouseUp( ButtonBits( e.Button ), ShiftBits( ModifierKeys ), e.X, e.Y );
  }

  protected override void OnMouseMove( MouseEventArgs e )
  {
    base.OnMouseMove( e );
    // The editor gets every move with the current buttons, so drags with a button held are
    // reported to it as well.
    ocx.MouseMove( ButtonBits( e.Button ), ShiftBits( ModifierKeys ), e.X, e.Y );
    // Hit-tests the object under the mouse on each move, searching all graphs deeply from the top.
    // With nothing hit, the tooltip text is the empty string.
    TSGraphObject obj = ocx.graphObjectAtPoint( e.X, e.Y, null, true );
    string tip = obj == null ? "" : obj.toolTipText;
    // SetToolTip is called only when the text changes, so moving within one object leaves the
    // tooltip as it is.
    if ( toolTip.GetToolTip( this ) != tip )
    {
      toolTip.SetToolTip( this, tip );
    }
  }

  protected override void OnMouseDoubleClick( MouseEventArgs e )
  {
    base.OnMouseDoubleClick( e );
    // Only a left double click is forwarded. It carries the modifiers and position but no button
    // bits.
    if ( e.Button == MouseButtons.Left )
    {
      ocx.DoubleClick( ShiftBits( ModifierKeys ), e.X, e.Y );
    }
  }

  protected override void OnKeyDown( KeyEventArgs e )
  {
    base.OnKeyDown( e );
    short keyCode = (short) e.KeyCode;
    // The editor gets the key code by reference. Zeroing it means the key is consumed, and Handled
    // then keeps it from further handling.
    ocx.KeyDown( ref keyCode, ShiftBits( e.Modifiers ) );
    if ( keyCode == 0 ) e.Handled = true;
  }

  protected override void OnKeyUp( KeyEventArgs e )
  {
    base.OnKeyUp( e );
    short keyCode = (short) e.KeyCode;
    // Works like OnKeyDown: a code the editor sets to 0 marks the release as handled.
    ocx.KeyUp( ref keyCode, ShiftBits( e.Modifiers ) );
    if ( keyCode == 0 ) e.Handled = true;
  }

  protected override void OnKeyPress( KeyPressEventArgs e )
  {
    base.OnKeyPress( e );
    short keyAscii = (short) e.KeyChar;
    // The editor may consume the character by setting it to 0 or replace it. A replacement is
    // written back, so if the editor returns 65, the control receives 'A'.
    ocx.KeyPress( ref keyAscii );
    if ( keyAscii == 0 ) e.Handled = true; else e.KeyChar = (char) keyAscii;
  }

  protected override bool IsInputKey( Keys keyData )
  {
    // With catchAllKeys set, every key counts as input, even those the form would otherwise use
    // for dialog navigation. Otherwise the base rules apply.
    return ocx.catchAllKeys || base.IsInputKey( keyData );
  }

  protected override void Dispose( bool disposing )
  {
    // Only a managed dispose releases the tooltip and clears the Sink. After this the editor's
    // events no longer reach the multicaster or this control's events.
    if ( disposing )
    {
      toolTip.Dispose();
      ocx.Sink = null;
    }
    base.Dispose( disposing );
  }

  // Raising the events: AxTSGraphEditorControlEventMulticaster calls these for the editor's events.

  internal void RaiseOnMouseUpEvent( object sender, _DTSGraphEditorEvents_MouseUpEvent e )
  {
    // The sender and event object are passed on exactly as the multicaster supplied them. With no
    // subscriber, the null-conditional call does nothing; every Raise method below works this way.
    MouseUpEvent?.Invoke( sender, e );
  }

  internal void RaiseOnMouseMoveEvent( object sender, _DTSGraphEditorEvents_MouseMoveEvent e )
  {
    MouseMoveEvent?.Invoke( sender, e );
  }

  internal void RaiseOnMouseDownEvent( object sender, _DTSGraphEditorEvents_MouseDownEvent e )
  {
    MouseDownEvent?.Invoke( sender, e );
  }

  internal void RaiseOnKeyUpEvent( object sender, _DTSGraphEditorEvents_KeyUpEvent e )
  {
    KeyUpEvent?.Invoke( sender, e );
  }

  internal void RaiseOnKeyPressEvent( object sender, _DTSGraphEditorEvents_KeyPressEvent e )
  {
    KeyPressEvent?.Invoke( sender, e );
  }

  internal void RaiseOnKeyDownEvent( object sender, _DTSGraphEditorEvents_KeyDownEvent e )
  {
    KeyDownEvent?.Invoke( sender, e );
  }

  internal void RaiseOnOLEDragOver( object sender, _DTSGraphEditorEvents_OLEDragOverEvent e )
  {
    OLEDragOver?.Invoke( sender, e );
  }

  /// <summary>
  /// The only Raise method that takes a plain EventArgs, matching the EventHandler type of
  /// OLEDragLeave.
  /// </summary>
  internal void RaiseOnOLEDragLeave( object sender, System.EventArgs e )
  {
    OLEDragLeave?.Invoke( sender, e );
  }

  internal void RaiseOnOLEDragEnter( object sender, _DTSGraphEditorEvents_OLEDragEnterEvent e )
  {
    OLEDragEnter?.Invoke( sender, e );
  }

  internal void RaiseOnOLEDragDrop( object sender, _DTSGraphEditorEvents_OLEDragDropEvent e )
  {
    OLEDragDrop?.Invoke( sender, e );
  }

  internal void RaiseOnpostInPlaceEdit( object sender, _DTSGraphEditorEvents_postInPlaceEditEvent e )
  {
    postInPlaceEdit?.Invoke( sender, e );
  }

  internal void RaiseOnwriteData( object sender, _DTSGraphEditorEvents_writeDataEvent e )
  {
    writeData?.Invoke( sender, e );
  }

  internal void RaiseOnreadData( object sender, _DTSGraphEditorEvents_readDataEvent e )
  {
    readData?.Invoke( sender, e );
  }

  internal void RaiseOngraphBoundsChange( object sender, _DTSGraphEditorEvents_graphBoundsChangeEvent e )
  {
    graphBoundsChange?.Invoke( sender, e );
  }

  internal void RaiseOnpostDropObjects( object sender, _DTSGraphEditorEvents_postDropObjectsEvent e )
  {
    postDropObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpostReconnectEdge( object sender, _DTSGraphEditorEvents_postReconnectEdgeEvent e )
  {
    postReconnectEdge?.Invoke( sender, e );
  }

  internal void RaiseOnpreReconnectEdge( object sender, _DTSGraphEditorEvents_preReconnectEdgeEvent e )
  {
    preReconnectEdge?.Invoke( sender, e );
  }

  internal void RaiseOnpostResizeObject( object sender, _DTSGraphEditorEvents_postResizeObjectEvent e )
  {
    postResizeObject?.Invoke( sender, e );
  }

  internal void RaiseOnpreResizeObject( object sender, _DTSGraphEditorEvents_preResizeObjectEvent e )
  {
    preResizeObject?.Invoke( sender, e );
  }

  internal void RaiseOnpostMoveObjects( object sender, _DTSGraphEditorEvents_postMoveObjectsEvent e )
  {
    postMoveObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpreMoveObjects( object sender, _DTSGraphEditorEvents_preMoveObjectsEvent e )
  {
    preMoveObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpostTransferObjects( object sender, _DTSGraphEditorEvents_postTransferObjectsEvent e )
  {
    postTransferObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpreTransferObjects( object sender, _DTSGraphEditorEvents_preTransferObjectsEvent e )
  {
    preTransferObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpostPaste( object sender, _DTSGraphEditorEvents_postPasteEvent e )
  {
    postPaste?.Invoke( sender, e );
  }

  internal void RaiseOnpostDeleteObjects( object sender, _DTSGraphEditorEvents_postDeleteObjectsEvent e )
  {
    postDeleteObjects?.Invoke( sender, e );
  }

  internal void RaiseOnpreDeleteObject( object sender, _DTSGraphEditorEvents_preDeleteObjectEvent e )
  {
    preDeleteObject?.Invoke( sender, e );
  }

  internal void RaiseOnpreAddEdge( object sender, _DTSGraphEditorEvents_preAddEdgeEvent e )
  {
    preAddEdge?.Invoke( sender, e );
  }

  internal void RaiseOnpostAddObject( object sender, _DTSGraphEditorEvents_postAddObjectEvent e )
  {
    postAddObject?.Invoke( sender, e );
  }

  internal void RaiseOndialogClose( object sender, _DTSGraphEditorEvents_dialogCloseEvent e )
  {
    dialogClose?.Invoke( sender, e );
  }

  internal void RaiseOnswitchToStandardTool( object sender, _DTSGraphEditorEvents_switchToStandardToolEvent e )
  {
    switchToStandardTool?.Invoke( sender, e );
  }

  internal void RaiseOnpostDrawMarquee( object sender, _DTSGraphEditorEvents_postDrawMarqueeEvent e )
  {
    postDrawMarquee?.Invoke( sender, e );
  }

  internal void RaiseOnpostScrollZoom( object sender, _DTSGraphEditorEvents_postScrollZoomEvent e )
  {
    postScrollZoom?.Invoke( sender, e );
  }

  internal void RaiseOnpreScrollZoom( object sender, _DTSGraphEditorEvents_preScrollZoomEvent e )
  {
    preScrollZoom?.Invoke( sender, e );
  }

  internal void RaiseOnpostSelect( object sender, _DTSGraphEditorEvents_postSelectEvent e )
  {
    postSelect?.Invoke( sender, e );
  }

  internal void RaiseOnpreSelect( object sender, _DTSGraphEditorEvents_preSelectEvent e )
  {
    preSelect?.Invoke( sender, e );
  }

  internal void RaiseOnpostLayout( object sender, _DTSGraphEditorEvents_postLayoutEvent e )
  {
    postLayout?.Invoke( sender, e );
  }

  internal void RaiseOnpreLayout( object sender, _DTSGraphEditorEvents_preLayoutEvent e )
  {
    preLayout?.Invoke( sender, e );
  }

  internal void RaiseOnlayoutPropertyChange( object sender, _DTSGraphEditorEvents_layoutPropertyChangeEvent e )
  {
    layoutPropertyChange?.Invoke( sender, e );
  }

  internal void RaiseOnmouseMoveOnObject( object sender, _DTSGraphEditorEvents_mouseMoveOnObjectEvent e )
  {
    mouseMoveOnObject?.Invoke( sender, e );
  }

  internal void RaiseOndoubleClickOnObject( object sender, _DTSGraphEditorEvents_doubleClickOnObjectEvent e )
  {
    // Raises the designer's default event, the handler that double-clicking the control at design
    // time wires up.
    doubleClickOnObject?.Invoke( sender, e );
  }

  internal void RaiseOnrightMouseUpOnObject( object sender, _DTSGraphEditorEvents_rightMouseUpOnObjectEvent e )
  {
    rightMouseUpOnObject?.Invoke( sender, e );
  }

  internal void RaiseOnrightMouseDownOnObject( object sender, _DTSGraphEditorEvents_rightMouseDownOnObjectEvent e )
  {
    rightMouseDownOnObject?.Invoke( sender, e );
  }

  internal void RaiseOnleftMouseUpOnObject( object sender, _DTSGraphEditorEvents_leftMouseUpOnObjectEvent e )
  {
    leftMouseUpOnObject?.Invoke( sender, e );
  }

  internal void RaiseOnleftMouseDownOnObject( object sender, _DTSGraphEditorEvents_leftMouseDownOnObjectEvent e )
  {
    // The last of the forwarding pairs. Adding an editor event needs a public event and a Raise
    // method here, plus the call from the multicaster.
    leftMouseDownOnObject?.Invoke( sender, e );
  }
}
}
