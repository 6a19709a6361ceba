Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.LandUseDesigner
Imports RenmeLix.MxExtension.Tests

' Each test starts its own ArcMap host; two at once would share the WinForms thread and registry.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The designer's jobs driven by its buttons, as a user does them, on the parcels and a second
''' dynamic polygon layer (lots); the dialogs the buttons open are answered by the user's choice.
''' </summary>
Public Class DesignerJobTests
    Implements IDisposable

    ''' <summary>A default changed in Default Settings… is saved when its host closes: the next tests start from the shipped ones.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ToolConfiguration.RemoveSaved()
    End Sub

    ''' <summary>The parcels (Town) and the lots, a second dynamic polygon layer, the maps in meters.</summary>
    Friend Shared Function OpenTwoLayers(ByVal host As HostSession) As ICVAnalysis
        Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
        Dim sMore As String = Path.Combine(host.Folder, "more")
        Directory.CreateDirectory(sMore)
        MapInput.AddLayers(sMore, New MapClass)
        Dim ws As IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(sMore, 0), IFeatureWorkspace)
        Assert.True(analysis.MakeLayerDynamic(analysis.Layers.AddLayer("lots", CType(ws.OpenFeatureClass("parcels"), IDataset)), True))
        Return analysis
    End Function

    ''' <summary>
    ''' The designer opened by its command; the steps run on it one after the other (each as the
    ''' user's click), then it is closed. Message boxes are answered Yes (or OK), a file dialog with
    ''' the file, the layer and model choosers with their first entry, the model wizard by wizard.
    ''' </summary>
    Friend Shared Function Designer(ByVal host As HostSession, ByVal sFile As String, ByVal wizard As Action(Of LUDModelWizard), ByVal ParamArray steps() As Action(Of LandUseDesigner)) As ModalAnswers
        Return ModalAnswers.Run(AddressOf host.Command(Of LandUseDesignerCmd)().OnClick,
            Function(f As Form)
                Dim click As Func(Of String, Boolean) =
                    Function(sName)
                        f.BeginInvoke(New MethodInvoker(AddressOf CType(f.Controls.Find(sName, True)(0), Button).PerformClick))
                        Return True
                    End Function
                If TypeOf f Is LandUseDesigner Then
                    Dim d As LandUseDesigner = CType(f, LandUseDesigner)
                    d.BeginInvoke(New MethodInvoker(
                        Sub()
                            For Each s As Action(Of LandUseDesigner) In steps
                                s(d)
                            Next
                            If d.Visible Then d.Close()
                        End Sub))
                    Return True
                ElseIf TypeOf f Is LUDModelWizard Then
                    f.BeginInvoke(New MethodInvoker(Sub() wizard(CType(f, LUDModelWizard))))
                    Return True
                ElseIf TypeOf f Is RenmeLix.BasicUI.MessageBox AndAlso Not f.Text.Contains("Error") Then
                    Return click("btn1")
                ElseIf TypeOf f Is SelectLayersDialog Then
                    CType(f.Controls.Find("lstLayers", True)(0), ListView).Items(0).Selected = True
                    Return click("btnOK")
                ElseIf TypeOf f Is SelectModelsDialog Then
                    CType(f.Controls.Find("lstvwModels", True)(0), ListView).Items(0).Checked = True
                    Return click("btnOK")
                ElseIf f.Text = "Save As" OrElse f.Text = "Open" Then
                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = sFile
                    Dim b As Button = f.Controls.OfType(Of Button).First(Function(x) x.Text = f.Text.Replace(" As", ""))
                    f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
                    Return True
                End If
                Return False
            End Function)
    End Function

    Private Shared Function Listed(ByVal d As LandUseDesigner) As List(Of String)
        Return d.lstvwLUModels.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
    End Function

    Private Shared Sub SelectModel(ByVal d As LandUseDesigner, ByVal sName As String)
        For Each item As ListViewItem In d.lstvwLUModels.Items
            item.Selected = (item.Text = sName)
        Next
    End Sub

    ''' <summary>
    ''' The models table: the user types 7 into the first model's cell of the first row and presses
    ''' Apply (Run); sItem is that row's item. A refused Apply leaves the table open: the user closes it.
    ''' </summary>
    Private Shared Function TypeSevenAndApply(ByVal host As HostSession, ByRef sItem As String) As ModalAnswers
        Dim sRowItem As String = Nothing
        Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf host.Command(Of LandUseModelTableCmd)().OnClick,
            Function(f As Form)
                If Not TypeOf f Is LUDModelTable Then Return False
                f.BeginInvoke(New MethodInvoker(
                    Sub()
                        Dim grid As DataGrid = CType(f.Controls.Find("dgLUModels", True)(0), DataGrid)
                        Dim column As DataGridTextBoxColumn = CType(grid.TableStyles(0).GridColumnStyles(1), DataGridTextBoxColumn)
                        sRowItem = Convert.ToString(grid(0, 0))
                        grid.BeginEdit(column, 0)
                        column.TextBox.Text = "7"
                        grid.EndEdit(column, 0, False)
                        CType(f.Controls.Find("btnApplyChanges", True)(0), Button).PerformClick()
                        If f.Visible Then f.Close()
                    End Sub))
                Return True
            End Function)
        sItem = sRowItem
        Return answers
    End Function
    Private Shared Sub ShowLayer(ByVal d As LandUseDesigner, ByVal sLayer As String)
        For Each item As Object In d.tscboLandUseLayer.Items
            If item.ToString() = sLayer Then d.tscboLandUseLayer.SelectedItem = item
        Next
    End Sub

    <Fact>
    Public Sub New_model_by_the_wizard_then_edited_duplicated_copied_reverted_and_deleted()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = OpenTwoLayers(host)
            Dim pages As New List(Of String)
            Dim lists As New List(Of List(Of String))
            Dim wizardFar As String = Nothing
            ' New: from the "LU Office" template, named, its floor area ratio typed on the third tab.
            ' Properties: the same wizard on the model, its ratio changed again.
            Dim wizard As Action(Of LUDModelWizard) =
                Sub(w)
                    If w.wzdLUDModelProperties.SelectedPage Is w.wpgNewLUDModel Then
                        w.rdoCreateLUModelFrom.Checked = True
                        w.rdoFromTemplate.Checked = True
                        w.cboTemplate.SelectedIndex = w.cboTemplate.FindStringExact("LU Office")
                        w.wzdLUDModelProperties.PerformNextButtonClick()
                        w.txtbxLUModelName.Text = "Corner Shops"
                    End If
                    pages.Add(w.tabctrlSettings.SelectedTab.Name)
                    w.btnNext.PerformClick()
                    w.btnNext.PerformClick()
                    pages.Add(w.tabctrlSettings.SelectedTab.Name)
                    If wizardFar Is Nothing Then wizardFar = w.cboFAR.Text
                    w.cboFAR.Text = If(pages.Count > 2, "0.9", "0.75")
                    w.wzdLUDModelProperties.PerformFinishButtonClick()
                End Sub
            Dim parcels As LUDModelProperties = Nothing
            Dim answers As ModalAnswers = Designer(host, "", wizard,
                Sub(d) ShowLayer(d, "parcels"),
                Sub(d) d.tsbtnNew.PerformClick(),
                Sub(d)
                    SelectModel(d, "Corner Shops")
                    d.tsbtnProperties.PerformClick()
                    SelectModel(d, "Corner Shops")
                    d.tsbtnDuplicate.PerformClick()
                    lists.Add(Listed(d))
                End Sub,
                Sub(d)
                    SelectModel(d, "Corner Shops2")
                    d.tsbtnCopy.PerformClick()
                    SelectModel(d, "Corner Shops")
                    d.tsbtnRevert.PerformClick()
                    SelectModel(d, "Corner Shops2")
                    d.tsbtnDelete.PerformClick()
                    lists.Add(Listed(d))
                    ShowLayer(d, "lots")
                    lists.Add(Listed(d))
                    ShowLayer(d, "parcels")
                    d.btnSave.PerformClick()
                End Sub)
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.False(answers.Has("MessageBox", "Could not complete"), seen)

            ' The wizard went from the properties tab to the building tab by its Next button.
            Assert.Equal(New String() {"tpgBaseProps", "tpgUsage", "tpgBaseProps", "tpgUsage"}, pages.ToArray())
            Assert.Contains("Corner Shops", lists(0))
            Assert.Contains("Corner Shops2", lists(0))
            ' Copied to the lots, deleted from the parcels.
            Assert.True(answers.Has("SelectLayersDialog") AndAlso answers.Has("MessageBox", "copied to the layer lots"), seen)
            Assert.DoesNotContain("Corner Shops2", lists(1))
            Assert.Contains("Corner Shops2", lists(2))

            ' Saved: the edited ratio was put back to the template's by Revert.
            Dim dm As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            dm.LoadLandUseSettings()
            Dim model As LUDModelProperties = dm.LandUseLayerList.GetLandUseLayer(analysis.Layers("parcels")).LUDModelPropList.Cast(Of LUDModelProperties).Single(Function(m) m.Name = "Corner Shops")
            Assert.Equal(wizardFar, model.FAR)
            Assert.Equal("LU Office", model.ModelSource.Name)
        End Using
    End Sub

    <Fact>
    Public Sub New_model_with_numbers_syncs_a_model_that_reads_its_employees_from_fields()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            ' A model on the parcels whose employees and space per employee are read from a field.
            Dim dm As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            dm.LoadLandUseSettings()
            Dim fromFields As LUDModelProperties = LandUseDesignerTests.AddModel(host, dm, parcels, "LU Office")
            fromFields.Name = "Offices"
            fromFields.EEPerFeature = "LABEL"
            fromFields.SpacePerEE = "LABEL"
            dm.SaveAnalysisSettings(parcels)

            ' New: from the "LU Office" template, whose values are numbers; then Save and Exit.
            Dim answers As ModalAnswers = Designer(host, "",
                Sub(w)
                    w.rdoCreateLUModelFrom.Checked = True
                    w.rdoFromTemplate.Checked = True
                    w.cboTemplate.SelectedIndex = w.cboTemplate.FindStringExact("LU Office")
                    w.wzdLUDModelProperties.PerformNextButtonClick()
                    w.wzdLUDModelProperties.PerformFinishButtonClick()
                End Sub,
                Sub(d) d.tsbtnNew.PerformClick(),
                Sub(d) d.btnSaveExit.PerformClick())

            ' The synced model takes numbers for its employee values and keeps its ratio and density.
            Dim saved As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            saved.LoadLandUseSettings()
            Dim model As LUDModelProperties = saved.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single(Function(m) m.Name = "Offices")
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.True(model.EEPerFeature = "0" AndAlso model.SpacePerEE = "1", seen & Environment.NewLine & model.EEPerFeature & "|" & model.SpacePerEE)
            Assert.True(model.FAR = "0.3" AndAlso model.DUPerArea = "0", model.FAR & "|" & model.DUPerArea)
        End Using
    End Sub

    <Fact>
    Public Sub Models_exported_to_a_file_and_imported_from_it_from_a_layer_and_from_the_templates()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            OpenTwoLayers(host)
            Dim sFile As String = Path.Combine(host.Folder, "models.xml")
            Dim lists As New List(Of List(Of String))
            Dim answers As ModalAnswers = Designer(host, sFile, Nothing,
                Sub(d)
                    ShowLayer(d, "parcels")
                    d.chkbxPredefined.Checked = False
                    ' One template imported, renamed to show it is the parcels' own, exported.
                    d.mnuImportPredefined.PerformClick()
                    lists.Add(Listed(d))
                    SelectModel(d, lists(0)(0))
                    d.tsbtnExport.PerformClick()
                End Sub,
                Sub(d)
                    ShowLayer(d, "lots")
                    d.chkbxPredefined.Checked = False
                    d.mnuImportFile.PerformClick()
                    lists.Add(Listed(d))
                    d.mnuImportLayer.PerformClick()
                    lists.Add(Listed(d))
                End Sub)
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.False(answers.Has("MessageBox", "Could not complete"), seen)

            ' The first template (LU Commercial) on the parcels, in the file, then twice on the lots.
            Assert.Equal(New String() {"LU Commercial"}, lists(0).ToArray())
            Assert.Contains("<Name>LU Commercial</Name>", File.ReadAllText(sFile))
            Assert.True(answers.Has("MessageBox", "written to the file"), seen)
            Assert.Equal(1, lists(1).Count)
            Assert.Equal(2, lists(2).Count)
            Assert.True(answers.Has("SelectModelsDialog", "Import Models from a Layer"), seen)
        End Using
    End Sub

    <Fact>
    Public Sub Summary_grid_choice_and_Run_give_the_layer_its_land_use_attributes_and_totals()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = OpenTwoLayers(host)
            Dim rows As New List(Of String)
            Dim before As Boolean, after As Boolean
            Dim answers As ModalAnswers = Designer(host, "", Nothing,
                Sub(d)
                    ShowLayer(d, "parcels")
                    d.tabctrlLUD.SelectedTab = d.tabSummary
                    Dim grid As DataGrid = CType(d.Controls.Find("dgSummaryIndicators", True)(0), DataGrid)
                    Dim items As IList = CType(grid.DataSource, IList)
                    rows.AddRange(items.Cast(Of LandUseAttributeItem).Select(Function(i) i.AttributeName))
                    ' The user clicks the "sum for the entire layer" box of the dwelling units row.
                    Dim row As Integer = rows.IndexOf("LU Dwelling Units")
                    before = CType(items(row), LandUseAttributeItem).Summary_LayerSum
                    Dim cell As Rectangle = grid.GetCellBounds(row, 1)
                    Cursor.Position = grid.PointToScreen(New Point(cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2))
                    GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {EventArgs.Empty})
                    after = CType(items(row), LandUseAttributeItem).Summary_LayerSum
                    d.btnApplyChanges.PerformClick()
                End Sub)
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.False(answers.Has("MessageBox"), seen)

            ' Only numeric attributes are offered; the click turned the layer total off.
            Assert.Contains("LU Employees", rows)
            Assert.DoesNotContain("LABEL", rows)
            Assert.DoesNotContain("LU Land Use Name", rows)
            Assert.True(before AndAlso Not after)

            ' Run: the land-use attributes on the parcels, the totals chosen as indicators.
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Assert.True(parcels.Attributes.Contains("LU Land Use Name") AndAlso parcels.Attributes.Contains("LU Dwelling Units"))
            Assert.True(analysis.Indicators.Contains("LU Employees Total"), seen)
            Assert.False(analysis.Indicators.Contains("LU Dwelling Units Total"))
        End Using
    End Sub

    <Fact>
    Public Sub Models_table_edits_a_value_in_its_grid_and_runs_the_engine()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = OpenTwoLayers(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            ' A template model put on the parcels and saved in the designer, as the table needs.
            Designer(host, "", Nothing,
                Sub(d)
                    ShowLayer(d, "lots")
                    d.chkbxPredefined.Checked = False
                    ShowLayer(d, "parcels")
                    d.chkbxPredefined.Checked = False
                    d.mnuImportPredefined.PerformClick()
                    d.lstvwLUModels.Items(0).Checked = True
                    d.btnSaveExit.PerformClick()
                End Sub)

            ' The user types 7 into the model's cell of the first row and presses Apply (Run).
            Dim sItem As String = Nothing
            Dim answers As ModalAnswers = TypeSevenAndApply(host, sItem)
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.False(answers.Has("MessageBox", "model table"), seen)
            ' The layer's text fields come back to the summary list when it is loaded, so the
            ' engine run from the table (not the designer's summary tab) tries to total them.
            Assert.True(answers.Seen.Where(Function(x) x.Contains("is not numeric")).All(Function(x) x.Contains("LABEL") OrElse x.Contains("SCENARIO")), seen)

            ' The value is the model's, saved with the analysis; the engine gave the parcels their attributes.
            Dim saved As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            saved.LoadLandUseSettings()
            Dim model As LUDModelProperties = saved.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single()
            Assert.Equal("7", model.GetModelItem(sItem).Value)
            Assert.True(parcels.Attributes.Contains("LU Land Use Name"), seen)
        End Using
    End Sub

    <Fact>
    Public Sub Models_table_saves_a_layer_whose_unticked_model_has_no_column()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            ' Two template models on the parcels, the second unticked, saved with the analysis.
            Dim dm As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            dm.LoadLandUseSettings()
            LandUseDesignerTests.AddModel(host, dm, parcels, "LU Office")
            LandUseDesignerTests.AddModel(host, dm, parcels, "LU Res Med Density").Checked = False
            dm.SaveAnalysisSettings(parcels)

            ' The user types 7 into the ticked model's cell of the first row and presses Apply (Run).
            Dim sItem As String = Nothing
            Dim answers As ModalAnswers = TypeSevenAndApply(host, sItem)
            Dim seen As String = String.Join(Environment.NewLine, answers.Seen)
            Assert.False(answers.Has("MessageBox", "could not be saved"), seen)
            Dim saved As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            saved.LoadLandUseSettings()
            Dim model As LUDModelProperties = saved.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single(Function(m) m.Name = "LU Office")
            Assert.Equal("7", model.GetModelItem(sItem).Value)

            ' Both models unticked and saved: no layer is offered, and the table opens empty without
            ' an error, also when the pointer goes over its layer bar.
            model.Checked = False
            saved.SaveAnalysisSettings(parcels)
            Dim hover As Exception = Nothing
            answers = ModalAnswers.Run(AddressOf host.Command(Of LandUseModelTableCmd)().OnClick,
                Function(f As Form)
                    If Not TypeOf f Is LUDModelTable Then Return False
                    Try
                        GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(CType(f, LUDModelTable).tsLUModels, New Object() {EventArgs.Empty})
                    Catch ex As Exception
                        hover = ex
                    End Try
                    CType(f, LUDModelTable).btnCancel.PerformClick()
                    Return True
                End Function)
            seen = String.Join(Environment.NewLine, answers.Seen)
            Assert.True(answers.Has("LUDModelTable") AndAlso Not answers.Has("MessageBox") AndAlso hover Is Nothing, seen & Environment.NewLine & Convert.ToString(hover))
        End Using
    End Sub

    <Fact>
    Public Sub Models_table_takes_an_item_out_of_a_model_by_its_menu_on_a_layer_shown_again()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = OpenTwoLayers(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            ' Two models on the parcels, one on the lots, saved with the analysis.
            Dim dm As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            dm.LoadLandUseSettings()
            LandUseDesignerTests.AddModel(host, dm, parcels, "LU Office")
            LandUseDesignerTests.AddModel(host, dm, parcels, "LU Res Med Density")
            LandUseDesignerTests.AddModel(host, dm, analysis.Layers("lots"), "LU Office")
            dm.SaveAnalysisSettings(parcels)

            ' The user views the parcels, the lots, the parcels again; right-clicks the second model's
            ' cell of the first row, takes the item out by the menu and saves.
            Dim sItem As String = Nothing
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf host.Command(Of LandUseModelTableCmd)().OnClick,
                Function(f As Form)
                    If Not TypeOf f Is LUDModelTable Then Return False
                    Dim t As LUDModelTable = CType(f, LUDModelTable)
                    t.BeginInvoke(New MethodInvoker(
                        Sub()
                            For Each sLayer As String In {"parcels", "lots", "parcels"}
                                t.tscboLULayer.SelectedIndex = t.tscboLULayer.FindStringExact(sLayer)
                            Next
                            Dim grid As DataGrid = CType(t.Controls.Find("dgLUModels", True)(0), DataGrid)
                            sItem = Convert.ToString(grid(0, 0))
                            Dim cell As Rectangle = grid.GetCellBounds(0, 2)
                            Cursor.Position = grid.PointToScreen(New Point(cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2))
                            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {New MouseEventArgs(MouseButtons.Right, 1, cell.X, cell.Y, 0)})
                            t.miRemoveItem.PerformClick()
                            t.btnSave.PerformClick()
                            t.Close()
                        End Sub))
                    Return True
                End Function)

            Dim saved As New LUDDataManager(host.Extension.FormsManager, LandUseDesignerTests.Tool(analysis))
            saved.LoadLandUseSettings()
            Dim model As LUDModelProperties = saved.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single(Function(m) m.Name = "LU Res Med Density")
            Dim before As LUDModelProperties = dm.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single(Function(m) m.Name = "LU Res Med Density")
            Assert.True(before.GetModelItem(sItem).IncludeInModel AndAlso Not model.GetModelItem(sItem).IncludeInModel, sItem & Environment.NewLine & String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Tool_configuration_saves_the_land_use_unit_defaults_the_designer_starts_with()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            OpenTwoLayers(host)
            ' The tool configuration: on the land-use tab the new value of the dwelling-unit area
            ' units is picked from its list, then OK.
            Dim tabs As New List(Of String)
            Dim picked As String = Nothing
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf host.Command(Of RenmeLix.MxExtension.CVConfigurationCmd)().OnClick,
                Function(f As Form)
                    If f.GetType().Name <> "ConfigSettings" Then Return False
                    Dim tabControl As TabControl = CType(f.Controls.Find("tabConfiguredForms", True)(0), TabControl)
                    tabs.AddRange(tabControl.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
                    Dim page As TabPage = tabControl.TabPages.Cast(Of TabPage).FirstOrDefault(Function(t) t.Text = New LUModelConfigurationSettings().HostName)
                    If page Is Nothing Then Return False
                    tabControl.SelectedTab = page
                    Dim grid As DataGridView = page.Controls.OfType(Of DataGridView).Single()
                    Dim row As DataGridViewRow = grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Tag) = LUModelConfigurationSettings.DUPerAreaUnitsKey)
                    Dim cell As DataGridViewComboBoxCell = row.Cells.OfType(Of DataGridViewComboBoxCell).Last()
                    picked = cell.Items.Cast(Of String).First(Function(x) x.StartsWith("hect"))
                    cell.Value = picked
                    f.BeginInvoke(New MethodInvoker(AddressOf CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick))
                    Return True
                End Function)
            Assert.True(answers.Has("ConfigSettings"), String.Join(Environment.NewLine, answers.Seen))
            Assert.Contains(New LUModelConfigurationSettings().HostName, tabs)
            Dim config As LUModelConfigurationSettings = CType(host.Extension.ConfigurationSettingsCollection.GetItem(GetType(LUModelConfigurationSettings)), LUModelConfigurationSettings)
            Assert.Equal(picked, config.DUPerAreaUnits)

            ' A new model in the designer counts its dwelling units per hectare.
            Dim units As String = Nothing
            Designer(host, "", Sub(w)
                                   w.wzdLUDModelProperties.PerformNextButtonClick()
                                   units = w.cboDUPerArea_Units.Text
                                   w.wzdLUDModelProperties.PerformCancelButtonClick()
                               End Sub,
                Sub(d) d.tsbtnNew.PerformClick())
            Assert.Equal(CVUnits.Instance(picked).Name, units)
        End Using
    End Sub
End Class
