Imports RenmeLix.Scenario
Imports System.Windows.Forms
Imports ESRI.ArcGIS.PublisherControls

''' <summary>
''' Hosts analyses inside the reader control. Application is always Nothing and CreateAppForm
''' returns Nothing, so callers get no host application object here.
''' </summary>
Friend Class ViewerExtension
    Implements ICVApplication

    Private _FormsMgr As ViewerFormsManager

    Private _Reader As AxArcReaderControl

    Public Sub Initialize(ByVal appWindow As Form, reader As AxArcReaderControl)
        _FormsMgr = New ViewerFormsManager(Me, appWindow)
        _Reader = reader
    End Sub

    Public Sub SetExtReader(ByVal reader As AxArcReaderControl)
        _Reader = reader
    End Sub

    ''' <summary>
    ''' WithEvents lets the AnalysisClosed handler below drop the reference when the analysis
    ''' closes.
    ''' </summary>
    Private WithEvents _ActiveAnalysis As ICVAnalysis
    Public Property ActiveAnalysis As ICVAnalysis Implements ICVApplication.ActiveAnalysis
        Get
            Return _ActiveAnalysis
        End Get
        Set(value As ICVAnalysis)
            _ActiveAnalysis = value
        End Set
    End Property

    ''' <summary>
    ''' Initialize or SetExtReader must run first, since the document is built from the reader's
    ''' page layout. Load has to come before Start.
    ''' </summary>
    Public Function OpenAnalysis(ByVal Path As String, Optional ByVal InArcMap As Boolean = True) As ICVAnalysis Implements ICVApplication.OpenAnalysis

        Dim NewAna As ICVAnalysis = New CVAnalysis(Me, Nothing, False)
        NewAna.Load(New ViewerDocument(_Reader.ARPageLayout), Path, "", "", "")
        NewAna.Start()
        _ActiveAnalysis = NewAna
        Return NewAna

    End Function

    Public ReadOnly Property Application() As Object Implements ICVApplication.Application
        Get
            Return Nothing
        End Get
    End Property

    Public Function CreateAppForm(ByVal FormName As String) As System.Windows.Forms.Form Implements ICVApplication.CreateAppForm
    End Function

    Public ReadOnly Property FormsManager() As ICVFormsManager Implements ICVApplication.FormsManager
        Get
            Return _FormsMgr
        End Get
    End Property

    Public Event AnalysisLoaded(sender As Object, e As AnalysisEventArgs) Implements ICVApplication.AnalysisLoaded

    Protected Overridable Sub OnAnalysisLoaded(ByVal e As AnalysisEventArgs)
        RaiseEvent AnalysisLoaded(Me, e)
    End Sub

    Private Sub _ActiveAnalysis_AnalysisClosed(sender As Object) Handles _ActiveAnalysis.AnalysisClosed
        ' Clears the field only if the closing analysis is still the active one, so a newer
        ' analysis is never dropped.
        If (sender Is _ActiveAnalysis) Then
            _ActiveAnalysis = Nothing
        End If
    End Sub
End Class

Friend Class HTMLViewer
	Inherits RichTextBox

	Private _sHTML As String

	Public Sub New()
		MyBase.New()
		Me.ReadOnly = True
	End Sub

	Public Property HTML() As String
		Get
			Return _sHTML
		End Get
		Set(ByVal Value As String)
			_sHTML = Value
			Render(_sHTML)
		End Set
	End Property

	''' <summary>
	''' Covers the half-open range [Index, End) of the control's plain text. Example: Index 5,
	''' Length 4 gives End 9, covering characters 5 to 8.
	''' </summary>
	Private Class LinkInfo
		Public Index As Integer
		Public Length As Integer
		Public Target As String

		Public Sub New(ByVal iIndex As Integer, ByVal iLength As Integer, ByVal sTarget As String)
			Index = iIndex
			Length = iLength
			Target = sTarget
		End Sub

		Public ReadOnly Default Property Contains(ByVal iCharIndex As Integer) As Boolean
			Get
				If iCharIndex >= Index AndAlso iCharIndex < [End] Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		Public ReadOnly Property [End]() As Integer
			Get
				Return Length + Index
			End Get
		End Property
	End Class

	Private _Links As New ArrayList
	Private Sub Render(ByVal sHTML As String)
		'First render the conents as RTF.  It would be nice if we could do
		' this and also remember the poisition of the link and all that, but
		' I'm pretty sure the Win32 RTF control doesn't support a way to get
		' back start and end positions.  It does have EM_POSCHARFROMPOS, but
		' you can't choose which control to search for links in.

		Me.Rtf = HTMLToRTF(sHTML)

		'Okay, now go with the whole HTML string
		_Links = New ArrayList

		' Removes text that takes up no characters in the control, so offsets found here line up
		' with the displayed text. Each <br> or </p> becomes one paragraph mark in the control, so
		' each stands in as one space.
		sHTML = sHTML.Replace(ControlChars.CrLf, "")
		sHTML = sHTML.Replace("<br>", " ")
		sHTML = sHTML.Replace("</p>", " ")

		'Get rid of all of the tags that we aren't going to parse out.  We can do 
		'a quick elete <tag> with a regex, though it's purely an aesthetic win
		sHTML = System.Text.RegularExpressions.Regex.Replace(sHTML, "<[^a/][^>]*>", "")
		sHTML = System.Text.RegularExpressions.Regex.Replace(sHTML, "</[^a][^>]*>", "")

		Dim matchLink As System.Text.RegularExpressions.Match
		Dim iShortenBy As Integer
		' iShortenBy adds up the tag characters removed so far, so each link index points into the
		' visible text. Example: "<a href="x">go</a>" gives a 12-char opening tag, so the link is
		' index 0, length 2, and 4 more is added for </a>.
		matchLink = System.Text.RegularExpressions.Regex.Match(sHTML, "\<a href\=\""[^\""]*\""\>")
		Do While matchLink.Success
			iShortenBy += matchLink.Length

			Dim iEnd As Integer = sHTML.IndexOf("</a>", matchLink.Index + matchLink.Length)
			' Skips the 9 chars of `<a href="` and drops the closing `">`.
			Dim sTarget As String = matchLink.Value.Substring(9, matchLink.Length - 11)

			_Links.Add(New LinkInfo(matchLink.Index + matchLink.Length - iShortenBy, iEnd - (matchLink.Index + matchLink.Length), sTarget))

			iShortenBy += "</a>".Length
			matchLink = matchLink.NextMatch()
		Loop
	End Sub

	Private Function HTMLToRTF(ByVal sHTML As String) As String
		Dim sReturn As String = sHTML
		Dim colors As ArrayList
		colors = New ArrayList
		' Red is entry 1 of the table (entry 0 is the default from the leading ';'). Links use
		' \cf1, which depends on this order.
		colors.Add(&HFF0000)

		' Has to run before any control words are inserted, or their backslashes would be doubled
		' too.
		sReturn = sReturn.Replace("\", "\\")
		sReturn = sReturn.Replace("{", "\{").Replace("}", "\}")

		'We keep the HTML line break tag, and I tempted to also have an
		' rtf="\line" option here, but not sure you can put RTF inside of
		' rich text HTML...
		sReturn = sReturn.Replace("<br>", "\par" + ControlChars.CrLf)

		Dim matchFont As System.Text.RegularExpressions.Match
		Do
			matchFont = System.Text.RegularExpressions.Regex.Match(sReturn, "\<font[^\>]*\>")
			If (matchFont.Success = False) Then Exit Do

            Dim sColor = ""
            Dim sAfter = ""
            Dim i As Integer = matchFont.Value.IndexOf("color=""")
            If i >= 0 Then
                ' Reads the six hex digits after `color="`, e.g. "00FF00" gives 0x00FF00. Table
                ' position + 1 is the \cf index.
                Dim iColorValue As Integer = Integer.Parse(matchFont.Value.Substring(i + 7, 6), Globalization.NumberStyles.HexNumber)
                If Not colors.Contains(iColorValue) Then
                    colors.Add(iColorValue)
                End If
                Dim iColorCode As Integer = colors.IndexOf(iColorValue) + 1
                sColor = "\cf" + iColorCode.ToString()
                sAfter = "\cf0"
            End If

			i = matchFont.Value.IndexOf("size=""")
			If (i >= 0) Then
				Dim j As Integer = matchFont.Value.IndexOf("""", i + 7)
				' RTF \fs counts half-points, so size="10" becomes \fs20. \fs17 restores the 8.5pt
				' default set in the header.
				Dim iSize As Integer = Integer.Parse(matchFont.Value.Substring(i + 6, j - (i + 6)))
				sColor += "\fs" + (iSize * 2).ToString()
				sAfter += "\fs17"
			End If

			' The loop ends because each pass removes the opening tag it matched.
			sReturn = sReturn.Substring(0, matchFont.Index) + sColor + " " + sReturn.Substring(matchFont.Index + matchFont.Length)
			Dim iClose As Integer = sReturn.IndexOf("</font>", matchFont.Index)
			sReturn = sReturn.Substring(0, iClose) + sAfter + " " + sReturn.Substring(iClose + 7)
		Loop While matchFont.Success

		' The search runs again after each Replace because the string has changed.
		matchFont = System.Text.RegularExpressions.Regex.Match(sReturn, "<a href\=\""[^\""]*\"">")
		Do While (matchFont.Success)
			sReturn = sReturn.Replace(matchFont.Value, "\cf1\ul ")
			matchFont = System.Text.RegularExpressions.Regex.Match(sReturn, "<a href\=\""[^\""]*\"">")
		Loop
		sReturn = sReturn.Replace("</a>", "\cf0\ulnone ")

		sReturn = sReturn.Replace("<u>", "\ul ")
		sReturn = sReturn.Replace("</u>", "\ulnone ")

		sReturn = System.Text.RegularExpressions.Regex.Replace(sReturn, "\<font[^\>]*\>", "")
		sReturn = sReturn.Replace("</font>", "")

		sReturn = System.Text.RegularExpressions.Regex.Replace(sReturn, "\<a href\=\""[^\""]*\""\>", "")
		sReturn = sReturn.Replace("</a>", "")

		sReturn = sReturn.Replace("<p>", "")
		sReturn = sReturn.Replace("</p>", "\par ")

		'Now we need to create our color table.  We do this by enumerating 
		' all of the colors that we wound up using in the custom tag
		Dim sColorTable As String
		sColorTable = "{\colortbl "
		Dim rgb2 As Integer
		For Each rgb2 In colors
			Dim clr As Color = Color.FromArgb(rgb2)

			sColorTable += ";\red" + clr.R.ToString() + "\green" + clr.G.ToString() + "\blue" + clr.B.ToString()
		Next
		sColorTable += ";}"

        'deff0 means use font 0 as default
        'fonttbl{\f0 \fnil\fcharset0 Microsoft Sans Serif;} adds Microsoft font
        sReturn = "{\rtf1\ansi\deff0{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}" + _
ControlChars.CrLf + sColorTable + ControlChars.CrLf + "\viewkind4\uc1\pard\lang1033\f0\fs17 " + sReturn + "\par " + ControlChars.CrLf + "}"
		Return sReturn
	End Function

	Private Function GetLinkAt(ByVal x As Integer, ByVal y As Integer) As LinkInfo
		Dim iCharIndex As Integer = Me.GetCharIndexFromPosition(New Point(x, y))
		' Links are matched by character index, so this only works if Render's offsets match the
		' control text.
		If iCharIndex >= 0 AndAlso iCharIndex < Me.TextLength - 1 Then
			Dim link As LinkInfo
			For Each link In _Links
				If link(iCharIndex) Then
					Return link
				End If
			Next
		End If
		Return Nothing
	End Function

	Private _CurLink As LinkInfo = Nothing
	Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim link As LinkInfo = Me.GetLinkAt(e.X, e.Y)

		If link Is Nothing Then
			If Not _CurLink Is Nothing Then
				_CurLink = Nothing
				Me.OnLinkHover(New LinkEventArgs(""))
			End If
			Windows.Forms.Cursor.Current = Cursors.Default
		Else
			' Hover fires only when the link under the pointer changes. An empty target means the
			' pointer has left a link.
			If (_CurLink Is link) = False Then
				_CurLink = link
				Me.OnLinkHover(New LinkEventArgs(link.Target))
			End If
			Windows.Forms.Cursor.Current = Cursors.Hand
		End If
	End Sub

	Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim link As LinkInfo = Me.GetLinkAt(e.X, e.Y)

		If Not link Is Nothing Then
			Me.OnLinkClicked(New LinkEventArgs(link.Target))
		End If
	End Sub

	Public Event LinkClicked(ByVal sender As Object, ByVal e As LinkEventArgs)
	Protected Overridable Sub OnLinkClicked(ByVal e As LinkEventArgs)
		RaiseEvent LinkClicked(Me, e)
	End Sub

	Public Event LinkHover(ByVal sender As Object, ByVal e As LinkEventArgs)
	Protected Overridable Sub OnLinkHover(ByVal e As LinkEventArgs)
		RaiseEvent LinkHover(Me, e)
	End Sub

End Class
