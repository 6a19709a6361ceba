' Builds a form that lists an analysis's HTML reports and WebShots as clickable links. OnLoad
' first scans the analysis folder's Reports and WebShots subfolders. Those scans fill two
' synchronized lists of CVReportInfo and CVWebShotInfo objects, which DisplayReports then lays out
' as 20-pixel rows in pnlRecent. Each link's Tag carries its info object, so the click handlers
' can open the item. Because the rows can overflow pnlRecentScroll, a vertical scrollbar moves
' pnlRecent up by one row per step, and a resize of the panel recounts the rows that are hidden.
Imports System.IO

'-------------------------------------------------------------------------------------------------
' used by the ReportsGrid to gather information about an analysis report
'-------------------------------------------------------------------------------------------------
Friend Class CVReportInfo
  Private _sName As String
  Private _sPath As String
  Private _Created As Date
  Private _Analysis As ICVAnalysis

  Public Sub New(analysis As ICVAnalysis, sName As String, sPath As String, dCreated As Date)
    _sName = sName
    _sPath = sPath
    _Created = dCreated
    _Analysis = analysis
  End Sub

  Public ReadOnly Property CreateDate() As Date
    Get
      Return _Created
    End Get
  End Property

  Public ReadOnly Property Name() As String
    Get
      Return _sName
    End Get
  End Property

  Public ReadOnly Property Path() As String
    Get
      Return _sPath
    End Get
  End Property

  ''' <summary>
  ''' Takes the text before the last backslash, so "C:\A\Reports\R1\Report.htm" gives
  ''' "C:\A\Reports\R1". A path with no backslash gives "", which Delete treats as no folder to
  ''' remove.
  ''' </summary>
  Public ReadOnly Property Folder() As String
    Get
      Dim sParent As String = ""
      Dim iIndex As Integer = _sPath.LastIndexOf("\")
      If iIndex >= 0 Then sParent = _sPath.Substring(0, iIndex)
      Return sParent
    End Get
  End Property

  Public Sub Open()
    Try
      System.Diagnostics.Process.Start(_sPath)
    Catch ex As Exception
      MessageBox.Show("Unable to open report.  Some report files may be missing.", "Open Report", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Public Function Delete() As Boolean
    ' Delete removes this whole folder recursively, not just the report file.
    Dim sDir As String = Folder
    Dim dr As DialogResult = CVMessageBox.Show(_Analysis.Application.FormsManager.AppWindow, ResourceLoader.CreateString("msg_confirmreportdelete", Name, Folder), _
                                ResourceLoader.LoadString("title_deletereport"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 400, True)
    If dr = DialogResult.Yes Then
      Try
        If sDir.Length > 0 Then Directory.Delete(sDir, True)
      Catch ex As DirectoryNotFoundException
        ' The folder is already gone, so only the entry is left to remove.
      Catch ex As Exception
        Return False
      End Try
      ' Kept in a separate Try. Reached only when the folder delete succeeded, so the entry stays
      ' in the analysis if it failed.
      Try
        _Analysis.Reports.Remove(Name)
      Catch ex As Exception
      End Try
    End If
    ' Returns True whether or not the user confirmed, unless the folder delete failed.
    Return True
  End Function

End Class

'--------------------------------------------------------
' used by ReportsGrid to gather info about a .NET WebShot
'--------------------------------------------------------
Friend Class CVWebShotInfo
  Private _analysis As ICVAnalysis
  Private _bValid As Boolean
  Private _sTitle As String
  Private _sIndexPath As String
  Private _sWSFolderPath As String
  Public Sub New(analysis As ICVAnalysis, sWSTitle As String)
    _analysis = analysis
    Title = sWSTitle
    ' The base folder is fixed at construction, while Folder and IndexPath are rebuilt from Title
    ' on every read.
    _sWSFolderPath = IO.Path.Combine(_analysis.Path, "WebShots")
  End Sub

  Public ReadOnly Property Folder() As String
    Get
      Return IO.Path.Combine(WebShotFolder, Title)
    End Get
  End Property

  Public Property Title() As String
    Get
      Return _sTitle
    End Get
    Set(ByVal Value As String)
      _sTitle = Value
    End Set
  End Property

  Public ReadOnly Property IndexPath() As String
    Get
      Return IO.Path.Combine(Folder, "index.htm")
    End Get
  End Property

  ''' <summary>
  ''' Only an exact "index.htm" counts, and the check hits the disk each time it is read.
  ''' </summary>
  Public ReadOnly Property IsValid() As Boolean
    Get
      Return File.Exists(IndexPath)
    End Get
  End Property
  Private ReadOnly Property WebShotFolder() As String
    Get
      Return _sWSFolderPath
    End Get
  End Property

  Public ReadOnly Property FolderExists() As Boolean
    Get
      Return Directory.Exists(Folder)
    End Get
  End Property

  Public Sub Open()
    Try
      ' Launches the page through IExplore.exe by name rather than by the file's associated
      ' program.
      System.Diagnostics.Process.Start("IExplore.exe", IndexPath)
    Catch ex As Exception
      MessageBox.Show("Unable to open webshot.  Some webshot files may be missing.", "Open WebShot", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Public Function Delete() As Boolean
    Try
      ' Deletes the WebShot's folder and everything in it without asking; any failure returns
      ' False.
      If Folder.Length > 0 Then Directory.Delete(Folder, True)
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function
End Class

'---------------------------------------------------------------------
' ReportsGrid form (view component) to browse reports for an analysis
'---------------------------------------------------------------------
Friend Class ReportsGrid
  ''' <summary>
  ''' Both lists are wrapped as synchronized, and DisplayReports also locks their SyncRoot while
  ''' enumerating them.
  ''' </summary>
  Private _Reports As ArrayList = ArrayList.Synchronized(New ArrayList)
  Private _WebShots As ArrayList = ArrayList.Synchronized(New ArrayList)
  Private WithEvents _Analysis As ICVAnalysis
  Private _SelectedLink As LinkLabel

  Public Sub New(analysis As ICVAnalysis)
    MyBase.New()
    ' Set before Initialize runs, because Initialize reads Analysis.Name for the window title.
    _Analysis = analysis
    InitializeComponent()
    Initialize()
  End Sub

  Private ReadOnly Property Analysis() As ICVAnalysis
    Get
      Return _Analysis
    End Get
  End Property

  Private Sub Initialize()
    Me.BackColor = ResourceLoader.GetColor("formbg")

    Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
    Me.pctGridType.Image = ResourceLoader.LoadBitmap("Reports-32.gif")
    Me.pctLogo.Image = ResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif")

    Me.Text = ResourceLoader.CreateString("title_reportsin", Analysis.Name)
    Me.lblScreenTitle.Text = Me.Text
  End Sub

  ''' <summary>
  ''' Runs two passes. The first lists every subfolder of Reports that holds a file matching
  ''' "Report.htm*". The second adds an entry for each report the analysis knows about that the
  ''' first pass did not match, even when its folder is missing. Errors on single folders are
  ''' skipped, so one bad folder does not stop the scan.
  ''' </summary>
  Private Sub CollectReports()
    Dim alUsed As New ArrayList
    _Reports.Clear()
    Try
      Dim sParentPath As String = Path.Combine(Analysis.Path, "Reports")
      If Directory.Exists(sParentPath) Then
        Dim diParent As New DirectoryInfo(sParentPath)
        Dim aDirs() As DirectoryInfo = diParent.GetDirectories()
        ' map folders w/reports
        For Each di As DirectoryInfo In aDirs
          Try
            Dim aFiles() As FileInfo = di.GetFiles("Report.htm*")
            If aFiles.Length > 0 Then
              Dim fi As FileInfo = aFiles(0)
              _Reports.Add(New CVReportInfo(Analysis, di.Name, fi.FullName, fi.CreationTime))
              ' Records the analysis's own report object so the second pass can tell which entries
              ' already have a row.
              alUsed.Add(Analysis.Reports.GetItem(di.Name))
            End If
          Catch ex As Exception
          End Try
        Next
        ' make sure that everything reported in the ICVAnalysis object is represented
        For Each oCVReport As ICVReport In Analysis.Reports
          If Not alUsed.Contains(oCVReport) Then
            Dim sPath As String = Path.Combine(sParentPath, oCVReport.Name)
            ' An entry with no folder or no Report.htm keeps the current time as its date.
            Dim dDate As Date = Now
            Try
              If Directory.Exists(sPath) Then
                diParent = New DirectoryInfo(sPath)
                Dim aFiles() As FileInfo = diParent.GetFiles("Report.htm")
                If aFiles.Length > 0 Then
                  Dim fi As FileInfo = aFiles(0)
                  dDate = fi.CreationTime
                End If
              End If
            Catch ex As Exception
            End Try
            ' The path is built even if the file is absent; opening such an entry then shows the
            ' error box in CVReportInfo.Open.
            _Reports.Add(New CVReportInfo(Analysis, oCVReport.Name, Path.Combine(sPath, "Report.htm"), dDate))
          End If
        Next
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub CollectWebShots()
    _WebShots.Clear()
    Try
      Dim sParentPath As String = IO.Path.Combine(Analysis.Path, "WebShots")
      If Directory.Exists(sParentPath) = True Then
        Dim diParent As New DirectoryInfo(sParentPath)
        Dim aDirs() As DirectoryInfo = diParent.GetDirectories()
        For Each di As DirectoryInfo In aDirs
          Try
            ' The wildcard picks candidate folders, and IsValid then keeps only those with an
            ' exact index.htm.
            Dim aFiles() As FileInfo = di.GetFiles("index.htm*")
            If aFiles.Length > 0 Then
              Dim ws As New CVWebShotInfo(Analysis, di.Name)
              If ws.IsValid Then _WebShots.Add(ws)
            End If
          Catch ex As Exception
          End Try
        Next
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Reports come first and WebShots follow, stacked from iBottom. iCount counts the rows whose
  ''' bottom lies below the visible height of pnlRecentScroll; that count is the number of one-row
  ''' scroll steps needed to reach the last row.
  ''' </summary>
  Private Sub DisplayReports()
    Dim lblOpen As LinkLabel
    Dim lblWSOpen As LinkLabel
    Dim lblDate As Label
    Dim oCVReportInfo As CVReportInfo
    Dim oCVWebShotInfo As CVWebShotInfo
    Dim iCount As Integer
    Dim iBottom As Integer
    pnlRecent.Controls.Clear()
    If _Reports.Count > 0 Then
      SyncLock _Reports.SyncRoot
        For Each oCVReportInfo In _Reports
          lblOpen = New LinkLabel()
          lblOpen.Tag = oCVReportInfo
          lblOpen.Text = oCVReportInfo.Name
          lblDate = New Label()
          lblDate.Text = oCVReportInfo.CreateDate.ToShortDateString
          lblOpen.Location = New Point(0, iBottom)
          ' Splits each row: the link takes all but 102 pixels, and the date starts 2 pixels after
          ' it with the last 100 pixels.
          lblOpen.Size = New Size(pnlRecent.Width - 102, 20)
          lblOpen.TextAlign = ContentAlignment.MiddleLeft
          lblDate.Location = New Point(lblOpen.Right + 2, iBottom)
          lblDate.Size = New Size(pnlRecent.Width - lblDate.Left, 20)
          lblDate.TextAlign = ContentAlignment.MiddleLeft
          iBottom = lblOpen.Bottom
          If iBottom > pnlRecentScroll.Height Then iCount += 1
          pnlRecent.Controls.AddRange(New Control() {lblOpen, lblDate})
          ' hook handlers
          AddHandler lblOpen.LinkClicked, AddressOf LinkClicked
        Next
      End SyncLock
    End If
    ' do the same for WebShots
    If _WebShots.Count > 0 Then
      SyncLock _WebShots.SyncRoot
        For Each oCVWebShotInfo In _WebShots
          lblWSOpen = New LinkLabel()
          lblWSOpen.Tag = oCVWebShotInfo
          lblWSOpen.Text = oCVWebShotInfo.Title
          lblWSOpen.Location = New Point(0, iBottom)
          lblWSOpen.Size = New Size(pnlRecent.Width - 102, 20)
          lblWSOpen.TextAlign = ContentAlignment.MiddleLeft
          iBottom = lblWSOpen.Bottom
          If iBottom > pnlRecentScroll.Height Then iCount += 1
          pnlRecent.Controls.AddRange(New Control() {lblWSOpen})
          ' hook handlers
          AddHandler lblWSOpen.LinkClicked, AddressOf WSLinkClicked
        Next
      End SyncLock
    End If
    ' Resizing the panel raises pnlRecent_SizeChanged, which recomputes the same column layout and
    ' scroll range.
    pnlRecent.Height = iBottom
    If iCount = 0 Then
      pnlRecent.Top = 0
      VScroll.Enabled = False
    Else
      ' Clamps the value before lowering Maximum, so a list that shrank does not stay scrolled
      ' past its last row.
      If VScroll.Value > iCount Then VScroll.Value = iCount
      VScroll.Maximum = iCount
      VScroll.Enabled = True
    End If
  End Sub

  Private Sub OnHelp(ByVal iTopic As Integer)
    CVHtmlHelper.DisplayTopic(iTopic, 0)
  End Sub

#Region "event handlers"
  ' initial loading
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    ' Both lists must be filled before DisplayReports reads them.
    CollectReports()
    CollectWebShots()
    DisplayReports()
    MyBase.OnLoad(e)
  End Sub
  Private Sub LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
    ' DisplayReports set the Tag to the CVReportInfo for the link's row.
    Dim oCVReportInfo As CVReportInfo = DirectCast(DirectCast(sender, LinkLabel).Tag, CVReportInfo)
    oCVReportInfo.Open()
  End Sub
  Private Sub WSLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)

    Dim oCVWebShotInfo As CVWebShotInfo = DirectCast(DirectCast(sender, LinkLabel).Tag, CVWebShotInfo)
    oCVWebShotInfo.Open()
  End Sub

  Private Sub VScroll_ValueChanged(sender As Object, e As EventArgs) Handles VScroll.ValueChanged
    ' Each step shifts the panel up one 20-pixel row. For example, with a 100-pixel view and 8
    ' rows, the bottoms run 20 to 160 and three rows exceed 100, so Maximum is 3. At 3 the panel's
    ' Top is -60, and the last row ends at 100.
    pnlRecent.Top = -20 * (VScroll.Value)    ' move UP
  End Sub

  Private Sub pnlRecent_SizeChanged(sender As Object, e As EventArgs) Handles pnlRecent.SizeChanged
    Dim iCount As Integer
    For Each oCtl As Control In pnlRecent.Controls
      ' LinkLabel is tested first because a LinkLabel is also a Label and would otherwise be moved
      ' as a date.
      If TypeOf oCtl Is LinkLabel Then
        oCtl.Width = pnlRecent.Width - 102
        If oCtl.Bottom > pnlRecentScroll.Height Then
          iCount += 1
        End If
      ElseIf TypeOf oCtl Is Label Then
        ' Keeps the date column at the last 100 pixels, 2 pixels after a link's right edge at
        ' Width-102.
        oCtl.Left = pnlRecent.Width - 100
      End If
    Next
    ' Same clamping and enabling rules as DisplayReports, but here only LinkLabel rows are
    ' counted, one per row.
    If iCount = 0 Then
      pnlRecent.Top = 0
      VScroll.Enabled = False
    Else
      If VScroll.Value > iCount Then VScroll.Value = iCount
      VScroll.Maximum = iCount
      VScroll.Enabled = True
    End If
  End Sub

#End Region

End Class
