' Repairs the active analysis so that it agrees with the layers and tables in its scenario maps,
' then reports what changed in a modal text window. OnClick passes the active analysis to
' RepairAnalysis, which runs the steps in a fixed order. It drops analysis layers with no map
' layer, wraps map layers and tables the analysis lacks, and resolves duplicate layer IDs and then
' duplicate names using the user's choice. It then optionally rebuilds every formula link and
' removes links whose ends no longer resolve. Each step appends to the shared _sMsg report and may
' raise _iErrCount, which RepairAnalysis resets first and summarises at the top.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

<Guid("796E3F8C-6224-4D47-B2EA-FD93D9339A64"), _
 ProgId("RenmeLix.MxExtension.RepairAnalysisCmd"), ComVisible(True)> _
Public Class CVRepairAnalysisCmd
    Inherits CVBaseCommand
    Public Const ClassId As String = "796E3F8C-6224-4D47-B2EA-FD93D9339A64"
    Public Const InterfaceId As String = "1513304A-D1C7-406A-ABBA-AD7F1A4BABF2"
    Public Const EventsId As String = "5A86C50F-EE43-45A8-8F86-E09A22C33B3C"
    Public Const ProgId As String = "RenmeLix.MxExtension.RepairAnalysisCmd"

#Region "Register/Unregister functions"


    ''' <summary>
    ''' Run during COM registration to add the class to the ArcMap commands category through the ADF
    ''' CATIDs helper; OnUnRegister below removes it again.
    ''' </summary>
    <ComRegisterFunction()> <ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        CATIDs.MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> <ComVisible(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        CATIDs.MxCommands.Unregister(regKey)
    End Sub


#End Region
#Region "Constructor"

    Public Sub New()
        MyBase.New("Repair AnalysisCmd", "Repair Analysis")

        ' Tooltip message
        _sMessage = "Repair Analysis"
        _sToolTip = "Repair Analysis"

        ' Context-Sensitive Help
        _iHelpContextId = 0
    End Sub

#End Region

    ''' <summary>
    ''' The report text and error count shared by every repair step; both are cleared at the start
    ''' of each RepairAnalysis run, so nothing carries over between clicks.
    ''' </summary>
    Private _sMsg As String
    Private _iErrCount As Integer


#Region "OnClick"
    Public Overrides Sub OnClick()
        Dim app As ICVApplication = Nothing
        app = Extension

        ' An exception that escapes any repair step ends the whole run here, and ShowResults is
        ' never reached, so the partial report is not displayed.
        Try
            RepairAnalysis(app.ActiveAnalysis)
        Catch ex As Exception
            CVError.ShowError(AppWindow, "Error repairing analysis: " & ex.Message, ex)
        End Try

    End Sub
#End Region
#Region "RepairAnalysis"
    Private Sub RepairAnalysis(ByVal an As ICVAnalysis)
        _sMsg = ""
        _iErrCount = 0

        ' Layer membership is settled first, so the ID and name checks that follow also see the
        ' wrappers created by AddNonAnalysisLayers.
        RemoveNonMapLayers(an)
        AddNonAnalysisLayers(an)
        CheckDuplicateLayerIDs(an)
        CheckDuplicateLayerNames(an)

        ' Only a Yes answer rebuilds links; RemoveOrphanLinks runs whether or not the rebuild
        ' happened.
        If System.Windows.Forms.MessageBox.Show(AppWindow, "Do you want to repair formula links?  This may take a long time.", "Repair Analysis", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            RepairLinks(an)
        End If

        RemoveOrphanLinks(an)

        ' InsertLine prepends, so this summary sits above all the step output in the report.
        If _iErrCount = 0 Then
            Me.InsertLine("No errors encountered during repair.")
        Else
            Me.InsertLine(_iErrCount.ToString & " errors encountered during repair.")
        End If

        ShowResults(_sMsg)
    End Sub

    'Go through all layers in the analysis and delete analysis layers whose
    '  layerID no longer appears in the map.  (This is because a layer may have
    '  been deleted from the map using base ArcMap functionality.)
    Private Sub RemoveNonMapLayers(ByVal an As RenmeLix.Analysis.ICVAnalysis)
        ' Layers are collected in a first pass and removed in a second, so an.Layers is not
        ' changed while it is being enumerated.
        Dim arrDelLayers As New ArrayList
        Dim layer As ICVLayer

        AddLine()
        AddLine("REMOVING LAYERS NOT IN THE MAP FROM THE ANALYSIS")

        For Each layer In an.Layers
            Try
                ' A layer counts as missing both when GetArcLayer returns Nothing and when it
                ' throws.
                If layer.GetArcLayer Is Nothing Then arrDelLayers.Add(layer)
            Catch
                'If there is an error getting the arc layer, then delete the analysis layer
                arrDelLayers.Add(layer)
            End Try
        Next layer

        For Each layer In arrDelLayers
            ' Removal is by name, so the report line and the removed wrapper are matched through
            ' layer.Name.
            AddLine("'" & layer.Name & "' not found, removing.", 1)
            'This method already unloads relevant commands
            an.Layers.RemoveLayerWrapper(layer.Name)
        Next
    End Sub

    'Check for any layers in the map that are no longer in the analysis
    Private Sub AddNonAnalysisLayers(ByVal an As RenmeLix.Analysis.ICVAnalysis)
        Dim layer As RenmeLix.Analysis.ICVLayer = Nothing
        Dim layerID As Integer = 0
        Dim maplayer As ESRI.ArcGIS.Carto.ILayer
        Dim table As ESRI.ArcGIS.Carto.IStandaloneTable
        Dim bIsDynamic As Boolean = False
        Dim scen As ICVScenario

        AddLine()
        AddLine("ADDING LAYERS IN THE MAP TO THE ANALYSIS")

        For Each scen In an.Scenarios
            For Each maplayer In RenmeLix.Analysis.ArcHelper.GetLayerArray(scen.Map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}")
                Try
                    layerID = RenmeLix.Analysis.ArcHelper.GetLayerId(maplayer)
                    ' Map layers with a negative ID are skipped, and wrappers are matched by ID
                    ' here, whereas the tables below are matched by name.
                    If layerID >= 0 Then
                        layer = an.Layers.Item(layerID)
                        If layer Is Nothing Then
                            'Find out if the layer is dynamic
                            bIsDynamic = RenmeLix.Analysis.ArcHelper.IsDataLayerDynamic(an, CType(maplayer, ESRI.ArcGIS.Carto.IDataLayer))
                            ' The new wrapper takes the map layer's name and ID, and
                            ' UpdateMapLayerNames then writes the wrapper's name back to its map
                            ' layer or layers.
                            layer = an.Layers.NewLayerWrapper(maplayer.Name, layerID, New RenmeLix.Analysis.CVDatasetProps(maplayer), bIsDynamic)
                            Me.UpdateMapLayerNames(layer)

                            AddLine("The layer '" & layer.Name & "' was found in the map document, and has been added to the analysis.", 1)
                        End If
                    End If
                Catch ex As Exception
                    ' A failure on one layer is logged and counted, and the loop continues with
                    ' the next map layer.
                    AddLine("ERROR while checking if the layer '" & maplayer.Name & "' is in the analysis: " & ex.Message, 1)

                    _iErrCount = _iErrCount + 1
                End Try
            Next maplayer

            For Each table In RenmeLix.Analysis.ArcHelper.GetTableArray(scen.Map)
                Try
                    layer = an.Layers.Item(table.Name)
                    If layer Is Nothing Then
                        'Find out if the layer is dynamic
                        bIsDynamic = RenmeLix.Analysis.ArcHelper.IsDataLayerDynamic(an, CType(table, ESRI.ArcGIS.Carto.IDataLayer))
                        ' Tables carry no layer ID, so they are wrapped with -1 and found again
                        ' later only by name.
                        layer = an.Layers.NewLayerWrapper(table.Name, -1, New RenmeLix.Analysis.CVDatasetProps(table), bIsDynamic)
                        Me.UpdateMapLayerNames(layer)

                        AddLine("The table '" & layer.Name & "' was found in the map document, and has been added to the analysis.", 1)
                    End If
                Catch ex As Exception
                    AddLine("ERROR while checking if the table '" & table.Name & "' is in the analysis: " & ex.Message, 1)

                    _iErrCount = _iErrCount + 1
                End Try
            Next table
        Next scen
    End Sub

    'Make sure no two analysis layers have the same name
    Private Sub CheckDuplicateLayerNames(ByVal an As RenmeLix.Analysis.ICVAnalysis)
        Dim layer1 As RenmeLix.Analysis.ICVLayer = Nothing
        Dim layer2 As RenmeLix.Analysis.ICVLayer = Nothing
        ' A single drop-down-only combo box is reused for every duplicate found; its items are
        ' cleared and refilled each time.
        Dim combo As New System.Windows.Forms.ComboBox
        Dim dictNames As Dictionary(Of String, ICVLayer)

        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.Width = 200

        dictNames = New Dictionary(Of String, ICVLayer)

        For Each layer As RenmeLix.Analysis.ICVLayer In an.Layers
            ' dictNames maps each name to the most recent wrapper seen with it, so each new layer
            ' is compared with only one earlier layer.
            If dictNames.ContainsKey(layer.Name) Then
                layer1 = dictNames.Item(layer.Name)

                combo.Items.Clear()
                combo.Items.Add(New ComboItem(layer1, layer1.Name))
                combo.Items.Add(New ComboItem(layer, layer.Name))
                combo.SelectedIndex = 0

                Dim mb As New RenmeLix.BasicUI.MessageBox
                mb.Text = "Duplicate Layer ID"
                mb.Message = "Two layers with the same name were found in the map.  Which layer would you like to assign a new name to?"
                mb.AddControl(combo, ecv_ControlPosition.Top)
                mb.AddButton("OK", RenmeLix.BasicUI.MessageBoxResult.OK)

                mb.Display(AppWindow)

                ' With DropDownList style and SelectedIndex 0 there is always a selection, and the
                ' earlier layer is the default.
                layer2 = DirectCast(DirectCast(combo.SelectedItem, ComboItem).Value, RenmeLix.Analysis.ICVLayer)
                ' Example: if two layers are named Roads and Roads_2 already exists, the loop
                ' moves on to 3 and the chosen layer becomes Roads_3.
                Dim iSuffix As Integer = 2
                Do While an.Layers.Item(layer2.Name & "_" & iSuffix.ToString()) IsNot Nothing
                    iSuffix += 1
                Loop
                layer2.Name = layer2.Name & "_" & iSuffix.ToString()
                UpdateMapLayerNames(layer2)
            End If

            ' If the earlier layer was renamed, the current layer takes over the old name's entry.
            ' If the current layer was renamed, it is stored under its new name. In both cases a
            ' later layer with the original name is compared with the one still holding it.
            dictNames.Item(layer.Name) = layer
        Next layer
    End Sub

    Private Sub RepairLinks(ByVal an As RenmeLix.Analysis.ICVAnalysis)
        Dim elements As ArrayList = New ArrayList
        Dim totalSteps As Integer = 0
        Dim prevLinks As Integer = 0
        Dim newLinks As Integer = 0
        Dim linked As ArrayList = New ArrayList

        'Delete all links
        an.Links.Clear()

        'How many links can we create?
        totalSteps = an.Indicators.Count

        ' Progress takes one step per indicator plus one per dynamic attribute. Example: 5
        ' indicators and layers with 4, 0 and 2 dynamic attributes give MaxRange 11.
        Dim stepProgressor As IStepProgressor

        For Each layer As RenmeLix.Analysis.ICVLayer In an.Layers
            elements.AddRange(layer.GetDynamicAttributes())
        Next

        totalSteps += elements.Count

        stepProgressor = Nothing
        stepProgressor = Application.StatusBar.ProgressBar
        stepProgressor.Position = 0
        stepProgressor.MaxRange = totalSteps
        stepProgressor.MinRange = 0
        stepProgressor.StepValue = 1

        stepProgressor.Show()
        ' DoEvents lets the window repaint the newly shown bar before the long loops begin.
        System.Windows.Forms.Application.DoEvents()

        '''''''''' REPAIR ATTRIBUTE LINKS '''''''''
        AddLine("REPAIRING ATTRIBUTE LINKS")

        For Each layer As RenmeLix.Analysis.ICVLayer In an.Layers

            AddLine(layer.Name, 1)

            For Each attr As ICVAttribute In layer.GetDynamicAttributes()
                Try
                    ' All links were cleared at the start, so prevLinks counts only links already
                    ' made in this run by elements handled earlier; the before and after pair
                    ' shows what this element's own formula added.
                    prevLinks = an.Links.GetLinkedElements(attr, Nothing, ecv_LinkType.All).Count()

                    LinkFormula(attr)
                    newLinks = an.Links.GetLinkedElements(attr, Nothing, ecv_LinkType.All).Count()
                    AddLine(attr.Name & ": " & prevLinks.ToString() & " to " & newLinks.ToString(), 2)
                Catch ex As Exception
                    AddError("Error linking formula for " & attr.Name & ": " & ex.Message, 2)
                End Try

                ' The bar steps even after an error, so it reaches MaxRange when both loops
                ' finish.
                stepProgressor.Step()

                System.Windows.Forms.Application.DoEvents()
            Next attr
        Next layer

        AddLine("")

        '''''''''' REPAIR INDICATOR LINKS '''''''''
        AddLine("REPAIRING INDICATOR LINKS")

        ' Indicators are processed after every layer's attributes, with the same before and after
        ' link counts.
        For Each ind As ICVIndicator In an.Indicators
            Try
                prevLinks = an.Links.GetLinkedElements(ind, Nothing, ecv_LinkType.All).Count()

                LinkFormula(ind)

                newLinks = an.Links.GetLinkedElements(ind, Nothing, ecv_LinkType.All).Count()
                AddLine(ind.Name & ": " & prevLinks.ToString() & " to " & newLinks.ToString(), 1)
            Catch ex As Exception
                AddError("Error linking formula for " & ind.Name & ": " & ex.Message, 1)
            End Try

            stepProgressor.Step()

            System.Windows.Forms.Application.DoEvents()
        Next ind

        ' The status bar progressor is hidden only on normal completion; an exception from outside
        ' the per-element Try blocks skips this.
        stepProgressor.Hide()
    End Sub

    'Check for links whose components have been deleted
    Private Sub RemoveOrphanLinks(ByVal an As ICVAnalysis)
        Dim frComponent As ICVAnalysisComponent = Nothing
        Dim toComponent As ICVAnalysisComponent = Nothing
        Dim delLinks As ArrayList = New ArrayList

        AddLine()
        AddLine("REMOVING ORPHAN LINKS")

        ' An exception from either lookup is swallowed and treated the same as a component that
        ' was not found.
        For Each link As ICVLink In an.Links
            ' Both ends are reset for each link so that a failed lookup cannot reuse the previous
            ' link's component.
            frComponent = Nothing
            toComponent = Nothing

            Try
                frComponent = GetElement(an, link.FromType, link.FromID)
            Catch
            End Try

            Try
                toComponent = GetElement(an, link.ToType, link.ToID)
            Catch
            End Try

            ' The message names whichever end still resolves; missing ends are shown by type and
            ' by GUID in braced "B" format.
            If frComponent Is Nothing OrElse toComponent Is Nothing Then
                delLinks.Add(link)
                If toComponent IsNot Nothing Then
                    AddLine("Removed link to " + toComponent.ComponentType.ToString() + " '" + toComponent.Name + "' from missing " + link.FromType.ToString() + " " + link.FromID.ToString("B"), 1)
                ElseIf frComponent IsNot Nothing Then
                    AddLine("Removed link from " + frComponent.ComponentType.ToString() + " '" + frComponent.Name + "' to missing " + link.ToType.ToString() + " " + link.ToID.ToString("B"), 1)
                Else
                    AddLine("Removed orphan link from " + link.FromType.ToString() + " " + link.FromID.ToString("B") + " to " + link.ToType.ToString() + " " + link.ToID.ToString("B"), 1)
                End If
            End If

        Next link

        'Delete all orphan links
        For Each link As ICVLink In delLinks
            ' Links are removed only after enumeration has finished, so an.Links is not changed
            ' mid-loop.
            an.Links.Remove(link)
        Next link
    End Sub

    'Check for any two layers in the map document with the same layerID (this is possible because
    '  a layer can be copied in the map, introducing a duplicate layer ID)
    Private Sub CheckDuplicateLayerIDs(ByVal analysis As RenmeLix.Analysis.ICVAnalysis)
        Dim maplayers As ArrayList = Nothing
        Dim layer1 As ESRI.ArcGIS.Carto.ILayer = Nothing
        Dim layer2 As ESRI.ArcGIS.Carto.ILayer = Nothing
        Dim layerID1 As Integer = 0
        Dim layerID2 As Integer = 0
        Dim newLayerID As Integer = 0
        Dim dictLayerIDs As New Dictionary(Of Integer, ESRI.ArcGIS.Carto.ILayer)
        Dim cvlayer1 As ICVLayer = Nothing
        Dim cvlayer2 As ICVLayer = Nothing

        Dim combo As New System.Windows.Forms.ComboBox
        combo.Width = 200
        combo.DropDownStyle = ComboBoxStyle.DropDownList

        ' IDs are compared within one scenario map at a time; the dictionary is cleared per
        ' scenario, so one ID shared across scenarios is not treated as a duplicate.
        For Each scen As RenmeLix.Analysis.ICVScenario In analysis.Scenarios
            dictLayerIDs.Clear()
            maplayers = RenmeLix.Analysis.ArcHelper.GetLayerArray(scen.Map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}")
            For Each maplayer As ESRI.ArcGIS.Carto.ILayer In maplayers
                ' The wrapper for the current map layer is resolved before any ID changes, using
                ' GetCVLayer's preference for a name match.
                cvlayer1 = GetCVLayer(maplayer, analysis)
                layerID1 = RenmeLix.Analysis.ArcHelper.GetLayerId(maplayer)
                If dictLayerIDs.ContainsKey(layerID1) Then
                    layer1 = dictLayerIDs.Item(layerID1)
                    ' cvlayer2 is the wrapper of the earlier map layer that already holds this ID.
                    cvlayer2 = GetCVLayer(layer1, analysis)

                    combo.Items.Clear()
                    combo.Items.Add(New ComboItem(layer1, layer1.Name))
                    combo.Items.Add(New ComboItem(maplayer, maplayer.Name))
                    combo.SelectedIndex = 0

                    Dim mb As New RenmeLix.BasicUI.MessageBox
                    mb.Text = "Duplicate Layer ID"
                    mb.Message = "Two layers with the same unique ID were found in the map.  Which layer would you like to assign a new unique ID to?"
                    mb.AddControl(combo, ecv_ControlPosition.Top)
                    mb.AddButton("OK", RenmeLix.BasicUI.MessageBoxResult.OK)

                    mb.Display(AppWindow)

                    layer2 = DirectCast(DirectCast(combo.SelectedItem, ComboItem).Value, ESRI.ArcGIS.Carto.ILayer)
                    layerID2 = layerID1
                    ' SetLayerIDInAllMaps receives the chosen layer's position in this scenario's
                    ' list. It changes the layer at that same position in every scenario whose ID
                    ' there still equals the old one.
                    newLayerID = analysis.Layers.GetAvailableLayerID
                    'replace the selected layer's layerID in all scenarios with the new layerID
                    SetLayerIDInAllMaps(analysis, layerID2, maplayers.IndexOf(layer2), newLayerID)

                    ' Example: A was seen first and B both have ID 5, and the new ID is 9. If B is
                    ' chosen, 9 maps to B and 5 stays with A. If A is chosen, 9 maps to A and 5
                    ' now maps to B.
                    dictLayerIDs.Remove(layerID2)
                    dictLayerIDs.Item(newLayerID) = layer2

                    ' Only the wrapper belonging to the chosen map layer has its ArcLayerID moved
                    ' to the new ID.
                    If layer2 Is maplayer Then
                        If cvlayer1 IsNot Nothing Then cvlayer1.ArcLayerID = newLayerID

                        dictLayerIDs.Item(layerID2) = layer1
                    Else
                        If cvlayer2 IsNot Nothing Then cvlayer2.ArcLayerID = newLayerID

                        dictLayerIDs.Item(layerID2) = maplayer
                    End If
                Else
                    dictLayerIDs.Add(layerID1, maplayer)
                End If
            Next maplayer
        Next scen

    End Sub

    ''' <summary>
    ''' Each scenario is checked independently and changes are logged per scenario; the new ID is
    ''' written through the layer's CV extension.
    ''' </summary>
    Private Sub SetLayerIDInAllMaps(ByVal an As RenmeLix.Analysis.ICVAnalysis, ByVal oldLayerID As Integer, ByVal layerIndex As Integer, ByVal newLayerID As Integer)
        Dim maplayers As ArrayList = Nothing
        Dim maplayer As ESRI.ArcGIS.Carto.ILayer = Nothing

        For Each scen As RenmeLix.Analysis.ICVScenario In an.Scenarios
            maplayers = RenmeLix.Analysis.ArcHelper.GetLayerArray(scen.Map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}")
            ' Scenarios with too few layers are skipped, as is an index of -1, which IndexOf
            ' returns when the layer is not in the list.
            If maplayers.Count > layerIndex AndAlso layerIndex >= 0 Then
                maplayer = DirectCast(maplayers.Item(layerIndex), ESRI.ArcGIS.Carto.ILayer)

                If RenmeLix.Analysis.ArcHelper.GetLayerId(maplayer) = oldLayerID Then
                    AddLine(String.Format("Changing id of {0}:{1} from {2} to {3}", scen.Name, maplayer.Name, oldLayerID, newLayerID), 1)

                    RenmeLix.Analysis.ArcHelper.GetCVLayerExtension(maplayer).LayerID = newLayerID
                End If
            End If
        Next scen
    End Sub

    ''' <summary>
    ''' Copies the wrapper's name onto its map objects. Dynamic layers are looked up once per
    ''' scenario by scenario name, and others once with an empty key. Objects that are neither a
    ''' standalone table nor an ILayer, including Nothing, are left unchanged.
    ''' </summary>
    Private Sub UpdateMapLayerNames(ByVal layer As ICVLayer)
        Dim maplayer As Object = Nothing

        If layer.IsDynamic Then
            For Each scen As RenmeLix.Analysis.ICVScenario In layer.Analysis.Scenarios
                maplayer = layer.GetArcLayer(scen.Name)

                If TypeOf (maplayer) Is ESRI.ArcGIS.Carto.IStandaloneTable Then
                    DirectCast(maplayer, ESRI.ArcGIS.Carto.IStandaloneTable).Name = layer.Name
                ElseIf TypeOf (maplayer) Is ESRI.ArcGIS.Carto.ILayer Then
                    DirectCast(maplayer, ESRI.ArcGIS.Carto.ILayer).Name = layer.Name
                End If
            Next scen
        Else
            maplayer = layer.GetArcLayer("")
            If TypeOf (maplayer) Is ESRI.ArcGIS.Carto.IStandaloneTable Then
                DirectCast(maplayer, ESRI.ArcGIS.Carto.IStandaloneTable).Name = layer.Name
            ElseIf TypeOf (maplayer) Is ESRI.ArcGIS.Carto.ILayer Then
                DirectCast(maplayer, ESRI.ArcGIS.Carto.ILayer).Name = layer.Name
            End If
        End If
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Links one attribute or indicator: each formula precedent is linked into elem, and elem is
    ''' linked into each dependent. A dependency with no scenarios gives one link without a
    ''' scenario. Otherwise there is one link per scenario, placed on the precedent side for
    ''' precedents and on the dependent side for dependents. Other element types produce no formula
    ''' and no links.
    ''' </summary>
    Private Sub LinkFormula(ByVal elem As ICVElement)
        Dim formula As ICVFormula = Nothing
        Dim layername As String = Nothing
        Dim linker As ICVLinker = Nothing

        linker = elem.Analysis.Links

        Try

        ' IsLinked is True while Formula is read and False while links are made. The Finally block
        ' then sets it to True, whatever its value was before the call.
        If TypeOf elem Is ICVAttribute Then
            DirectCast(elem, ICVAttribute).IsLinked = True

            formula = DirectCast(elem, ICVAttribute).Formula

            DirectCast(elem, ICVAttribute).IsLinked = False

            ' Only attributes pass a layer name to GetPrecedents and GetDependents; for indicators
            ' it stays Nothing.
            layername = DirectCast(elem, ICVAttribute).Layer.Name
        ElseIf TypeOf elem Is ICVIndicator Then
            DirectCast(elem, ICVIndicator).IsLinked = True

            formula = DirectCast(elem, ICVIndicator).Formula

            DirectCast(elem, ICVIndicator).IsLinked = False
        End If

        If formula IsNot Nothing Then
            'Link precedents
            Dim dep As CVDependency
            For Each dep In formula.GetPrecedents(layername, True)
                If dep.Scenarios.Count = 0 Then
                    linker.Link(dep.Component, Nothing, elem, Nothing)
                Else
                    Dim scen As ICVScenario
                    For Each scen In dep.Scenarios
                        ' Scenario-specific links also pass the dependency's IncludeActiveScenario
                        ' flag, which the scenario-free calls omit.
                        linker.Link(dep.Component, scen, elem, Nothing, dep.IncludeActiveScenario)
                    Next
                End If
            Next

            'Link dependents
            For Each dep In formula.GetDependents(layername, True)
                If dep.Scenarios.Count = 0 Then
                    linker.Link(elem, Nothing, dep.Component, Nothing)
                Else
                    Dim scen As ICVScenario
                    For Each scen In dep.Scenarios
                        linker.Link(elem, Nothing, dep.Component, scen, dep.IncludeActiveScenario)
                    Next
                End If
            Next
        End If

        Finally
            ' IsLinked is restored when linking finishes, including when a Link call throws.
            If TypeOf elem Is ICVAttribute Then
                DirectCast(elem, ICVAttribute).IsLinked = True
            ElseIf TypeOf elem Is ICVIndicator Then
                DirectCast(elem, ICVIndicator).IsLinked = True
            End If
        End Try
    End Sub

    Private Function GetElement(ByVal an As ICVAnalysis, ByVal type As ecv_ComponentType, ByVal id As Guid) As ICVAnalysisComponent
        ' Lookup failures are not handled here; RemoveOrphanLinks catches them and treats the
        ' component as missing.
        Return an.FindComponent(id, type)
    End Function

    ' Add line to results message
    Private Sub AddLine(ByVal sText As String)
        AddLine(sText, 0)
    End Sub

    ' Add line to results message
    Private Sub AddLine()
        AddLine("", 0)
    End Sub

    ' Add line to results message
    Private Sub AddLine(ByVal sText As String, ByVal iIndent As Integer)
        ' Every line is preceded by a newline, so the report starts with a blank line. iIndent
        ' tabs go before the text; for example, indent 2 gives two tab characters.
        If iIndent > 0 Then
            Me._sMsg = Me._sMsg & System.Environment.NewLine & (New String(vbTab.Chars(0), iIndent)) & sText
        Else
            Me._sMsg = Me._sMsg & System.Environment.NewLine & sText
        End If
    End Sub

    ' Add line to results message
    Private Sub AddError(ByVal sText As String)
        AddError(sText, 0)
    End Sub

    ' Add line to results message
    Private Sub AddError(ByVal sText As String, ByVal iIndent As Integer)
        ' Each error adds to the count reported in the summary at the top and is tagged in the
        ' text.
        _iErrCount = _iErrCount + 1
        AddLine("***ERROR*** " & sText, iIndent)
    End Sub

    ' Insert line into beginning of results message
    Private Sub InsertLine()
        InsertLine("")
    End Sub
    ' Insert line into beginning of results message
    Private Sub InsertLine(ByVal sText As String)
        ' The text is put before the existing report, so anything inserted appears first.
        Me._sMsg = (sText & System.Environment.NewLine) + Me._sMsg
    End Sub

    ' Display results of verification
    Private Sub ShowResults(ByVal sText As String)
        ' Shows the report in a read-only, scrollable, multiline text box that fills a 700 by 700
        ' modal form owned by the application window; the form is disposed after it closes.
        Dim md As New System.Windows.Forms.Form()
        Dim txt As New System.Windows.Forms.TextBox()

        txt.Dock = System.Windows.Forms.DockStyle.Fill
        txt.Multiline = True
        txt.ReadOnly = True
        txt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        txt.Text = sText

        md.Controls.Add(txt)
        md.Size = New System.Drawing.Size(700, 700)
        md.Text = "Verify Analysis Results"
        txt.SelectionLength = 0

        md.ShowDialog(Extension.FormsManager.AppWindow)
        md.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the analysis wrapper for a map layer by ArcLayerID, preferring one with the same name,
    ''' then the first match, else Nothing. Example: if wrappers A and B both have ID 5, map layer B
    ''' with ID 5 returns B, and map layer C returns A.
    ''' </summary>
    Private Function GetCVLayer(ByVal layer As ESRI.ArcGIS.Carto.ILayer, ByVal analysis As RenmeLix.Analysis.ICVAnalysis) As RenmeLix.Analysis.ICVLayer
        Dim arcLayerID As Integer = 0
        Dim potentialLayers As New List(Of ICVLayer)

        arcLayerID = RenmeLix.Analysis.ArcHelper.GetLayerId(layer)
        For Each cvlayer As RenmeLix.Analysis.ICVLayer In analysis.Layers
            If cvlayer.ArcLayerID = arcLayerID Then
                potentialLayers.Add(cvlayer)
            End If
        Next cvlayer

        For Each cvlayer As RenmeLix.Analysis.ICVLayer In potentialLayers
            If cvlayer.Name = layer.Name Then Return cvlayer
        Next cvlayer

        If potentialLayers.Count > 0 Then Return potentialLayers.Item(0)

        Return Nothing
    End Function

#End Region

End Class
