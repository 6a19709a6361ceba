' Shows one analysis component at a time as an HTML page and keeps browser-style back/forward
' history between them. ShowInfo and clicked links both go through MyShowInfo, which picks a page
' builder by component type, hands the HTML to the viewer, and returns the component that was
' showing before. Pages embed links as "type:name" or "attribute:layer:name"; FollowLink parses
' these and looks the target up in the current analysis. Each history stack is mirrored by a
' dropdown menu whose item 0 matches the top of the stack, so every push or pop must change both
' together.
Option Strict On

Imports System.Text.RegularExpressions
Imports System.Drawing

Friend Class InfoViewer
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the link events attach to the viewer that
    ''' Initialize creates.
    ''' </summary>
    Dim WithEvents Viewer As HTMLViewer
    ''' <summary>
    ''' Taken from the component last shown; FollowLink and the per-scenario value lists look things
    ''' up in it.
    ''' </summary>
    Dim _Analysis As ICVAnalysis
    ''' <summary>
    ''' Back and forward history of ICVAnalysisComponent objects. Their tops always match item 0 of
    ''' the btnBack and btnForward dropdowns.
    ''' </summary>
    Dim _Prev As Stack = New Stack
    Dim _Next As Stack = New Stack
    ''' <summary>
    ''' The component on screen now. It is Nothing until the first page is shown, so the first page
    ''' adds nothing to history.
    ''' </summary>
    Dim _Current As ICVAnalysisComponent

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because it uses pnlPage and the history buttons that the
        ' designer creates.
        Initialize()
    End Sub

    ''' <summary>
    ''' Public entry point. It starts a new branch of history: the forward list is dropped and the
    ''' page that was showing becomes the top of the back list.
    ''' </summary>
    Public Sub ShowInfo(ByVal obj As ICVAnalysisComponent)
        Dim prevObj As ICVAnalysisComponent = MyShowInfo(obj)
        ClearNext()
        If prevObj IsNot Nothing Then
            PushBack(prevObj)
        End If
        EnableHistoryButtons()
    End Sub

    ''' <summary>
    ''' Renders obj and returns the component shown before it. It leaves the history stacks alone,
    ''' so each caller decides which stack the returned component goes onto.
    ''' </summary>
    Private Function MyShowInfo(ByVal obj As ICVAnalysisComponent) As ICVAnalysisComponent
        ' Follows the component's own analysis, so links on this page resolve against the analysis
        ' that owns it.
        _Analysis = obj.Analysis
        Me.Text = ViewerHelper.GetComponentTypeString(obj, True) & " " & obj.Name
        Dim sHTML As String
        Dim prevObj As ICVAnalysisComponent = _Current
        _Current = obj
        Select Case obj.ComponentType
            Case ecv_ComponentType.Alert
                sHTML = AlertPage(CType(obj, ICVAlert))
            Case ecv_ComponentType.Assumption
                sHTML = AssumptionPage(CType(obj, ICVAssumption))
            Case ecv_ComponentType.Attribute
                sHTML = AttributePage(CType(obj, ICVAttribute))
            Case ecv_ComponentType.Chart
                sHTML = ChartPage(CType(obj, ICVChart))
            Case ecv_ComponentType.Indicator
                sHTML = IndicatorPage(CType(obj, ICVIndicator))
            Case ecv_ComponentType.Layer
                sHTML = LayerPage(CType(obj, ICVLayer))
        End Select
        ' The viewer gets a full HTML fragment. Nothing is appended to what it held before.
        Viewer.HTML = sHTML
        Return prevObj
    End Function

    Private Sub Initialize()
        Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        Me.BackColor = ResourceLoader.GetColor("formbg")
        Viewer = New HTMLViewer
        Viewer.Dock = DockStyle.Fill
        ' Docked to fill pnlPage, so the page area resizes with the form.
        pnlPage.Controls.Add(Viewer)
        EnableHistoryButtons()
    End Sub

    ''' <summary>
    ''' Removing menu item 0 together with the stack pop keeps the dropdown in the same order as the
    ''' stack. Callers must make sure the stack is not empty.
    ''' </summary>
    Private Function PopBack() As ICVAnalysisComponent
        btnBack.DropDownItems.RemoveAt(0)
        Return CType(_Prev.Pop(), ICVAnalysisComponent)
    End Function

    Private Function PopNext() As ICVAnalysisComponent
        btnForward.DropDownItems.RemoveAt(0)
        Return CType(_Next.Pop(), ICVAnalysisComponent)
    End Function

    ''' <summary>
    ''' The new menu item goes in at index 0 so the dropdown lists the most recent entry first,
    ''' matching Stack order.
    ''' </summary>
    Private Sub PushBack(ByVal obj As ICVAnalysisComponent)
        _Prev.Push(obj)
        Dim mnu As New ToolStripMenuItem(ViewerHelper.GetFQComponentName(obj), Nothing, AddressOf mnuBack_ItemClicked)
        btnBack.DropDownItems.Insert(0, mnu)
    End Sub

    Private Sub PushNext(ByVal obj As ICVAnalysisComponent)
        _Next.Push(obj)
        Dim mnu As New ToolStripMenuItem(ViewerHelper.GetFQComponentName(obj), Nothing, AddressOf mnuNext_ItemClicked)
        btnForward.DropDownItems.Insert(0, mnu)
    End Sub

    ''' <summary>
    ''' Any new navigation that is not back or forward calls this, because the old forward path no
    ''' longer follows from the new page.
    ''' </summary>
    Private Sub ClearNext()
        _Next.Clear()
        btnForward.DropDownItems.Clear()
        EnableHistoryButtons()
    End Sub

    ''' <summary>
    ''' Parses a link target and, if it resolves, displays it without touching history. It returns
    ''' the component found, or Nothing when the type is unknown, an attribute link lacks its layer,
    ''' or the lookup throws. Example: "attribute:Roads:Length" gives type "attribute", layer
    ''' "Roads", name "Length".
    ''' </summary>
    Private Function FollowLink(ByVal sLink As String) As ICVAnalysisComponent
        Dim sLayer As String, sType As String, sName As String
        Dim obj As ICVAnalysisComponent
        ' i > 0 requires a non-empty type before the first colon.
        Dim i As Integer = sLink.IndexOf(":")
        If i > 0 Then
            sType = sLink.Substring(0, i).ToLower()
            sLink = sLink.Substring(i + 1)
            ' Only attribute links carry a middle layer part. For every other type, everything
            ' after the first colon is used as the name.
            If sType = "attribute" Then
                i = sLink.IndexOf(":")
                If i > 0 Then
                    sLayer = sLink.Substring(0, i)
                    sLink = sLink.Substring(i + 1)
                Else
                    Return Nothing
                End If
            End If
            sName = sLink
        End If
        ' Lookup failures are swallowed, so obj stays Nothing and the caller reports the missing
        ' target.
        Try
            Select Case sType
                Case "layer"
                    obj = _Analysis.Layers(sName)
                Case "assumption"
                    obj = _Analysis.Assumptions(sName)
                Case "attribute"
                    obj = _Analysis.Layers(sLayer).Attributes(sName)
                Case "indicator"
                    obj = _Analysis.Indicators(sName)
                Case "alert"
                    obj = _Analysis.Alerts(sName)
                Case "chart"
                    obj = _Analysis.Charts(sName)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
        End Try
        If obj IsNot Nothing Then
            MyShowInfo(obj)
        End If
        Return obj
    End Function

    Private Function AlertPage(ByVal alert As ICVAlert) As String
        Dim sHTML As String
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Alert </font><font size=""16"" color=""0000aa"">" & alert.Name & "</font><br>" & sCRLF
        ' Links to the element the alert watches, using its fully qualified name as the href.
        sHTML = sHTML & "Alert Component: <a href=""" & ViewerHelper.GetFQComponentName(alert.LinkElement) & """>" & alert.LinkElement.Name & "</a> <br>" & sCRLF
        sHTML = sHTML & "Condition: " & alert.ConditionString & "<br>" & sCRLF
        sHTML = sHTML & "Message: " & alert.UserMessage & "<br>" & sCRLF
        Return sHTML
    End Function

    Private Function IndicatorPage(ByVal ind As ICVIndicator) As String
        Dim sHTML As String
        Dim scen As ICVScenario
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Indicator </font><font size=""16"" color=""0000aa"">" & ind.Name & "</font><br>" & sCRLF
        sHTML = sHTML & "    " & ind.Description & "<br><br>" & sCRLF
        sHTML = sHTML & "Category: " & ind.Category & "<br>" & sCRLF
        ' Bracketed references inside the formula are turned into clickable links.
        sHTML = sHTML & "Formula:<br>" & sCRLF & FormatFormula(ind.FormulaString, ind) & "<br>" & sCRLF
        sHTML = sHTML & "<br><font color=""0000aa"" size=""12"">Values</font><br>" & sCRLF
        ' Shows one line per scenario in the analysis, using the indicator's value for that
        ' scenario.
        For Each scen In _Analysis.Scenarios
            sHTML = sHTML & "    " & scen.Name & ": " & ind(scen).AsString() & "<br>" & sCRLF
        Next
        sHTML = sHTML & "<br><br>" & MakeUsedInSection(ind)
        Return sHTML
    End Function

    ''' <summary>
    ''' The detail section depends on the range type: both choice lists show their choices and a
    ''' default, a continuous range shows min, max, step and default, and yes/no shows only its
    ''' default.
    ''' </summary>
    Private Function AssumptionPage(ByVal asmp As ICVAssumption) As String
        Dim sFormat As String, sHTML As String
        Dim scen As ICVScenario
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Assumption </font><font size=""16"" color=""0000aa"">" & asmp.Name & "</font><br>" & sCRLF
        sHTML = sHTML & "    " & asmp.Description & "<br><br>" & sCRLF
        sHTML = sHTML & "Category: " & asmp.Category & "<br>" & sCRLF
        Select Case asmp.Range.Type
            Case ecv_RangeType.ChoiceBoolean
                sFormat = "Yes/No"
            Case ecv_RangeType.ChoiceNumber
                sFormat = "List of Numbers"
            Case ecv_RangeType.ChoiceString
                sFormat = "List of Text"
            Case ecv_RangeType.Continuous
                sFormat = "Numeric"
        End Select
        sHTML = sHTML & "Format: " & sFormat & "<br>" & sCRLF
        Dim choice As Object
        Dim discrete As ICVDiscreteRange
        Dim continuous As ICVContinuousRange
        ' Both number and text choice ranges are read through ICVDiscreteRange.
        If asmp.Range.Type = ecv_RangeType.ChoiceNumber OrElse asmp.Range.Type = ecv_RangeType.ChoiceString Then
            discrete = CType(asmp.Range, ICVDiscreteRange)
            sHTML = sHTML & "Choices:<br>" & sCRLF
            For Each choice In discrete.Choices
                sHTML = sHTML & "    " & choice.ToString() & "<br>" & sCRLF
            Next
            sHTML = sHTML & "Default: " & discrete.Default.AsString() & "<br>" & sCRLF
        ElseIf asmp.Range.Type = ecv_RangeType.Continuous Then
            continuous = CType(asmp.Range, ICVContinuousRange)
            sHTML = sHTML & "Range: " & continuous.Minimum.ToString() & " to " & continuous.Maximum.ToString() & "<br>" & sCRLF
            sHTML = sHTML & "Step: " & continuous.Increment.ToString() & "<br>" & sCRLF
            sHTML = sHTML & "Default: " & continuous.Default.ToString() & "<br>" & sCRLF
        ElseIf asmp.Range.Type = ecv_RangeType.ChoiceBoolean Then
            ' Yes/no ranges are also discrete, but their choices are not listed because "Yes/No"
            ' already describes them.
            sHTML = sHTML & "Default: " & CType(asmp.Range, ICVDiscreteRange).Default.AsString() & "<br>" & sCRLF
        End If
        sHTML = sHTML & "<br><font color=""0000aa"" size=""12"">Values</font><br>" & sCRLF
        ' Shows the assumption's value in every scenario of the current analysis.
        For Each scen In _Analysis.Scenarios
            sHTML = sHTML & "    " & scen.Name & ": " & asmp(scen).AsString() & "<br>" & sCRLF
        Next
        sHTML = sHTML & "<br><br>" & MakeUsedInSection(asmp)
        Return sHTML
    End Function

    Private Function AttributePage(ByVal attr As ICVAttribute) As String
        Dim sHTML As String
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Attribute </font><font size=""16"" color=""0000aa"">" & attr.Name & "</font><br>" & sCRLF
        ' The layer link lets the user move from an attribute up to the layer that holds it.
        sHTML = sHTML & "Layer: <a href=""" & ViewerHelper.GetFQComponentName(attr.Layer) & """>" & attr.Layer.Name & "</a> <br>" & sCRLF
        sHTML = sHTML & "Formula:<br>" & sCRLF & FormatFormula(attr.FormulaString, attr) & "<br>" & sCRLF
        sHTML = sHTML & "<br><br>" & MakeUsedInSection(attr)
        Return sHTML
    End Function

    Private Function LayerPage(ByVal layer As ICVLayer) As String
        Dim sHTML As String
        Dim attr As ICVAttribute
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Layer </font><font size=""16"" color=""0000aa"">" & layer.Name & "</font><br>" & sCRLF
        sHTML = sHTML & "Source: " & layer.SourcePath & "<br>" & sCRLF
        sHTML = sHTML & "<br><font color=""0000aa"" size=""12"">Attributes</font><br>" & sCRLF
        ' Each attribute of the layer becomes a link, so the layer page doubles as an index of its
        ' attributes.
        For Each attr In layer.Attributes
            sHTML = sHTML & "    <a href=""" & ViewerHelper.GetFQComponentName(attr) & """>" & attr.Name & "</a><br>" & sCRLF
        Next
        Return sHTML
    End Function

    Private Function ChartPage(ByVal chart As ICVChart) As String
        Dim sHTML As String
        Dim sCRLF As String = vbCrLf
        sHTML = "<font size=""14"">Chart </font><font size=""16"" color=""0000aa"">" & chart.Name & "</font><br>" & sCRLF
        sHTML = sHTML & "    " & chart.Subtitle & "<br><br>" & sCRLF
        sHTML = sHTML & "    " & chart.Description & "<br><br>" & sCRLF
        sHTML = sHTML & "<br><font color=""0000aa"" size=""12"">Chart Items</font><br>" & sCRLF
        Dim item As ICVChartItem
        For Each item In chart.Items
            ' With empty link text, CreateLink shows the item's fully qualified name.
            sHTML = sHTML & CreateLink(CType(item.Element, ICVAnalysisComponent), "") & "<br>" & sCRLF
        Next
        Return sHTML
    End Function

    ''' <summary>
    ''' Builds a "Used In:" line listing every dependent as a link, separated by commas. With no
    ''' dependents only the heading appears.
    ''' </summary>
    Private Function MakeUsedInSection(ByVal obj As ICVAnalysisComponent) As String
        Dim sHTML As String
        Dim bFirst As Boolean = True
        sHTML = "<font size=""12"" color=""0000aa"">Used In:</font> "
        Dim dep As ICVAnalysisComponent
        ' bFirst keeps a comma from appearing before the first link.
        For Each dep In obj.Dependents.GetComponentList()
            If bFirst Then
                bFirst = False
            Else
                sHTML &= ", "
            End If
            sHTML &= CreateLink(dep, "")
        Next
        Return sHTML
    End Function

    ''' <summary>
    ''' Turns each "[ref]" in a formula into a link and converts CRLF line breaks to &lt;br&gt;.
    ''' </summary>
    Private Function FormatFormula(ByVal sFormula As String, ByVal obj As ICVAnalysisComponent) As String
        ' The leading space lets a reference at the very start of the formula match the pattern,
        ' which needs one character that is not '>' before '['. It is removed again on return.
        sFormula = " " & sFormula.Replace(vbCrLf, "<br>")
        ' After a reference is replaced it reads ">[ref]</a>", so the '>' before '[' stops it from
        ' matching again. This is what lets the loop end.
        Dim m As Match = Regex.Match(sFormula, "[^>]\[[^\[]*\]")
        Do While m.Success
            Dim sRef As String = m.Value.Substring(1)
            Dim sLink As String = CreateLink(obj, sRef.Substring(1, sRef.Length - 2).Trim(), sRef)
            ' Replace changes every copy of the same reference in one pass. Example: "[Pop] +
            ' [Pop]" has both copies linked after the first match.
            sFormula = sFormula.Replace(sRef, sLink)
            m = Regex.Match(sFormula, "[^>]\[[^\[]*\]")
        Loop
        ' Removes the padding space added above.
        Return sFormula.Substring(1)
    End Function

    ''' <summary>
    ''' sTarget is a colon-separated reference resolved relative to from. When from is an attribute,
    ''' its layer is the default host for bare attribute names.
    ''' </summary>
    Private Function CreateLink(ByVal from As ICVAnalysisComponent, ByVal sTarget As String, ByVal sText As String) As String
        Dim sHostLayer As String
        If from.ComponentType = ecv_ComponentType.Attribute Then
            sHostLayer = CType(from, ICVAttribute).Layer.Name
        End If
        Dim sLink As String
        Dim parts As ArrayList = GetLookupStrings(from.Analysis, sTarget, sHostLayer)
        ' Example: "attribute:area" written in an attribute formula resolves to
        ' ["Attribute","Area"]. The host layer is inserted so the href becomes
        ' "Attribute:<layer>:Area", the three-part form FollowLink expects.
        If parts.Count = 2 AndAlso CStr(parts(0)).ToLower() = "attribute" Then
            parts.Insert(1, sHostLayer)
        End If
        sLink = "<a href="""
        ' When only one part resolves, neither branch runs and the href is left empty.
        If parts.Count = 2 Then
            sLink = sLink & CStr(parts(0)) & ":" & CStr(parts(1))
        ElseIf parts.Count = 3 Then
            sLink = sLink & CStr(parts(0)) & ":" & CStr(parts(1)) & ":" & CStr(parts(2))
        End If
        sLink = sLink & """>" & sText & "</a>"
        Return sLink
    End Function

    ''' <summary>
    ''' Links straight to a component. Passing target as from means its own layer becomes the host
    ''' layer.
    ''' </summary>
    Private Function CreateLink(ByVal target As ICVAnalysisComponent, Optional ByVal sText As String = "") As String
        If sText = "" Then
            sText = ViewerHelper.GetFQComponentName(target)
        End If
        Return CreateLink(target, ViewerHelper.GetFQComponentName(target), sText)
    End Function

    ''' <summary>
    ''' Splits sList on colons into trimmed, lowercased parts. The first part becomes the canonical
    ''' type name; later parts are swapped for the real names found in the analysis, which restores
    ''' their case. A lookup that throws leaves that part lowercased.
    ''' </summary>
    Private Function GetLookupStrings(ByVal analysis As ICVAnalysis, ByVal sList As String, ByVal sHostLayer As String) As ArrayList
        Dim sType As String
        Dim iStart, iEnd As Integer
        Dim sPart As String
        Dim parts As New ArrayList
        Dim bDone As Boolean = False
        iStart = 0
        iEnd = sList.IndexOf(":")
        ' An empty reference gives an empty list.
        If sList.Length = 0 Then
            bDone = True
        End If
        Do While Not bDone
            ' With no colon left, this part runs to the end of the string and is the last one.
            If iEnd = -1 Then
                bDone = True
                iEnd = sList.Length
            End If
            sPart = sList.Substring(iStart, iEnd - iStart).Trim().ToLower()
            If Not bDone Then
                iStart = iEnd + 1
                iEnd = sList.IndexOf(":", iStart)
            End If
            If parts.Count = 0 Then
                Select Case sPart.ToLower()
                    Case "attribute"
                        sPart = "Attribute"
                    Case "layer"
                        sPart = "Layer"
                    Case "assumption"
                        sPart = "Assumption"
                    Case "indicator"
                        sPart = "Indicator"
                    Case "conversion"
                        sPart = "Conversion"
                End Select
                sType = sPart
            ElseIf parts.Count = 1 Then
                ' The second part is a layer name when more parts follow. For a final attribute
                ' part it is an attribute of the host layer, with "shape" kept as a fixed name and
                ' not looked up.
                Try
                    Select Case sType
                        Case "Attribute"
                            If bDone Then
                                If sPart = "shape" Then
                                    sPart = "Shape"
                                Else
                                    sPart = analysis.Layers(sHostLayer).Attributes(sPart).Name
                                End If
                            Else
                                sPart = analysis.Layers(sPart).Name
                            End If
                        Case "Assumption"
                            sPart = analysis.Assumptions(sPart).Name
                        Case "Indicator"
                            sPart = analysis.Indicators(sPart).Name
                        Case "Layer"
                            sPart = analysis.Layers(sPart).Name
                    End Select
                Catch ex As Exception
                End Try
            ElseIf parts.Count = 2 Then
                ' For attributes the third part is an attribute of the layer named in part two.
                ' For assumptions and indicators it is a scenario name.
                Try
                    Select Case sType
                        Case "Attribute"
                            sPart = analysis.Layers(CStr(parts(1))).Attributes(sPart).Name
                        Case "Assumption", "Indicator"
                            sPart = analysis.Scenarios(sPart).Name
                    End Select
                Catch ex As Exception
                End Try
            End If
            parts.Add(sPart)
        Loop
        ' A trailing colon such as "indicator:" produces an empty last part, which is dropped.
        If parts.Count > 0 AndAlso CStr(parts(parts.Count - 1)) = "" Then
            parts.RemoveAt(parts.Count - 1)
        End If
        Return parts
    End Function

    ''' <summary>
    ''' The tooltips name the component that one click of the button would show, which is the top of
    ''' each stack.
    ''' </summary>
    Private Sub EnableHistoryButtons()
        If _Prev.Count > 0 Then
            btnBack.Enabled = True
            btnBack.ToolTipText = ViewerHelper.GetFQComponentName(CType(_Prev.Peek(), ICVAnalysisComponent))
        Else
            btnBack.Enabled = False
        End If
        If _Next.Count > 0 Then
            btnForward.Enabled = True
            btnForward.ToolTipText = ViewerHelper.GetFQComponentName(CType(_Next.Peek(), ICVAnalysisComponent))
        Else
            btnForward.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the raw href, such as "Layer:Roads", while the pointer is over a link.
    ''' </summary>
    Private Sub Viewer_LinkHover(ByVal sender As Object, ByVal e As LinkEventArgs) Handles Viewer.LinkHover
        pnlLinkTarget.Text = e.LinkTarget
    End Sub

    Private Sub Viewer_LinkClicked(ByVal sender As Object, ByVal e As LinkEventArgs) Handles Viewer.LinkClicked
        ' Saved before FollowLink, because FollowLink changes _Current when it succeeds.
        Dim prevObj As ICVAnalysisComponent = _Current
        ' When the target cannot be found, the page and history stay as they were and only an
        ' error is shown.
        If FollowLink(e.LinkTarget) Is Nothing Then
            MessageBox.Show("Couldn't find link target: " & e.LinkTarget, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ClearNext()
            If prevObj IsNot Nothing Then
                PushBack(prevObj)
            End If
        End If
        EnableHistoryButtons()
    End Sub

    ''' <summary>
    ''' Jumps back to the clicked dropdown entry. The current page and each entry skipped on the way
    ''' move onto the forward stack in order. Entries are matched by menu text, so the nearest entry
    ''' with that name wins.
    ''' </summary>
    Private Sub mnuBack_ItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As ICVAnalysisComponent
        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        PushNext(_Current)
        obj = PopBack()
        ' Example: back list [C, B, A] with A clicked. C and then B move to forward, above the
        ' page that was showing, and A is displayed.
        Do While ViewerHelper.GetFQComponentName(obj) <> mnu.Text
            PushNext(obj)
            obj = PopBack()
        Loop
        EnableHistoryButtons()
        MyShowInfo(obj)
    End Sub

    ''' <summary>
    ''' Mirror of mnuBack_ItemClicked: entries skipped on the way move from forward onto back.
    ''' </summary>
    Private Sub mnuNext_ItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As ICVAnalysisComponent
        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        PushBack(_Current)
        obj = PopNext()
        Do While ViewerHelper.GetFQComponentName(obj) <> mnu.Text
            PushBack(obj)
            obj = PopNext()
        Loop
        EnableHistoryButtons()
        MyShowInfo(obj)
    End Sub

    ''' <summary>
    ''' The button is enabled only while _Prev has entries, so PopBack has something to pop. The
    ''' page being left goes onto the forward stack.
    ''' </summary>
    Private Sub btnBack_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.ButtonClick
        Dim obj As ICVAnalysisComponent = PopBack()
        Dim prevObj As ICVAnalysisComponent = MyShowInfo(obj)
        If prevObj IsNot Nothing Then
            PushNext(prevObj)
        End If
        EnableHistoryButtons()
    End Sub

    ''' <summary>
    ''' Enabled only while _Next has entries. The page being left becomes the top of the back stack.
    ''' </summary>
    Private Sub btnForward_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnForward.ButtonClick
        Dim obj As ICVAnalysisComponent = PopNext()
        Dim prevObj As ICVAnalysisComponent = MyShowInfo(obj)
        If prevObj IsNot Nothing Then
            PushBack(prevObj)
        End If
        EnableHistoryButtons()
    End Sub
End Class
