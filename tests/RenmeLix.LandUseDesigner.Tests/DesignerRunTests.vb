Imports System.Linq
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.LandUseDesigner
Imports RenmeLix.MxExtension.Tests
Imports RenmeLix.Sketch

''' <summary>
''' The designer's Run as a new user meets it: models made with the model wizard (not yet ticked),
''' then ticked; and the designer on the analysis saved and opened again. The maps' units are the
''' parcels' coordinate system's, as the host gives them.
''' </summary>
Public Class DesignerRunTests

    ''' <summary>Editor > Stop Editing, the edits saved, as the designer's command asks before it opens again.</summary>
    Private Shared Function SaveEdits(ByVal f As Form) As Boolean
        If f.Text <> "Stop Editing" Then Return False
        f.Controls.OfType(Of Button).First(Function(b) b.Text = "Yes").PerformClick()
        Return True
    End Function

    Private Shared Function Errors(ByVal answers As ModalAnswers) As String()
        Return answers.Seen.Where(Function(s) s.StartsWith("MessageBox: ") AndAlso s.Contains("Error")).ToArray()
    End Function

    ''' <summary>The designer's Run as a new user starts it: the predefined models imported, the first (LU Commercial) ticked.</summary>
    Friend Shared Function RunImportedModel(ByVal host As HostSession) As ModalAnswers
        Return DesignerJobTests.Designer(host, "", Nothing,
            Sub(d)
                d.chkbxPredefined.Checked = False
                d.mnuImportPredefined.PerformClick()
                d.lstvwLUModels.Items(0).Checked = True
                d.btnApplyChanges.PerformClick()
            End Sub)
    End Function

    ''' <summary>Parcel A selected in Plan and given the LU Commercial style in the edit session the Run started (Apply Style).</summary>
    Friend Shared Function ApplyCommercialToA(ByVal host As HostSession, ByVal parcels As ICVLayer) As ModalAnswers
        host.App.Editor.ChooseTemplate(EditTemplateUtilities.GetEditTemplate(parcels, "LU Commercial"))
        CType(parcels.GetArcLayer("Plan"), IFeatureSelection).SelectFeatures(New QueryFilterClass With {.WhereClause = "LABEL = 'A'"}, esriSelectionResultEnum.esriSelectionResultNew, False)
        Return ModalAnswers.Run(AddressOf host.Command(Of ApplyStyleCmd)().OnClick)
    End Function

    <Fact>
    Public Sub Run_goes_through_with_new_models_unticked_then_runs_the_ticked_one()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim parcels As ICVLayer = DataCommandTests.OpenDynamicParcels(host).Layers("parcels")
            Dim wizard As Action(Of LUDModelWizard) =
                Sub(w)
                    w.rdoCreateLUModelFrom.Checked = True
                    w.rdoFromTemplate.Checked = True
                    w.cboTemplate.SelectedIndex = w.cboTemplate.FindStringExact("LU Office")
                    w.wzdLUDModelProperties.PerformNextButtonClick()
                    w.wzdLUDModelProperties.PerformFinishButtonClick()
                End Sub
            Dim listed As New List(Of String)
            Dim answers As ModalAnswers = DesignerJobTests.Designer(host, "", wizard,
                Sub(d)
                    d.chkbxPredefined.Checked = False
                    d.tsbtnNew.PerformClick()
                    listed.AddRange(d.lstvwLUModels.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "=" & i.Checked.ToString()))
                    d.btnApplyChanges.PerformClick()
                End Sub)
            ' Nothing ticked: the run writes no land use and shows no error.
            Assert.Equal(New String() {"LU Office=False"}, listed.ToArray())
            Assert.Empty(Errors(answers))
            Assert.False(parcels.Attributes.Contains("LU Land Use Name"))

            ' The run started editing parcels; the designer opens again once it is stopped.
            ModalAnswers.Run(AddressOf host.Command(Of ArcMap.StopEditingCommand)().OnClick, AddressOf SaveEdits)
            Assert.True(host.Command(Of LandUseDesignerCmd)().Enabled)
            answers = DesignerJobTests.Designer(host, "", Nothing,
                Sub(d)
                    d.lstvwLUModels.Items(0).Checked = True
                    d.btnApplyChanges.PerformClick()
                End Sub)
            Assert.True(Errors(answers).Length = 0, String.Join(Environment.NewLine, answers.Seen))
            Assert.True(parcels.Attributes.Contains("LU Land Use Name") AndAlso parcels.Attributes.Contains("LU Employees"))
        End Using
    End Sub

    <Fact>
    Public Sub Designer_opens_on_the_reopened_analysis_with_its_models_and_runs_them()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            RunImportedModel(host)
            ' The user gives parcel A the land use in its table; the analysis is saved and opened
            ' again from its folder, the edits saved when ArcMap asks.
            Dim fc As IFeatureClass = CType(analysis.Layers("parcels").GetArcLayer("Base"), IFeatureLayer).FeatureClass
            Dim cursor As ICursor = CType(fc, ITable).Update(New QueryFilterClass With {.WhereClause = "LABEL = 'A'"}, False)
            Dim row As IRow = cursor.NextRow
            row.set_Value(fc.FindField(analysis.Layers("parcels").Attributes("LU Land Use Name").FieldName), "LU Commercial")
            cursor.UpdateRow(row)
            analysis.Save(True)
            Dim reopened As ICVAnalysis = Nothing
            Assert.Empty(Errors(ModalAnswers.Run(Sub() reopened = host.Extension.OpenAnalysis(analysis.Path), AddressOf SaveEdits)))

            Dim cmd As LandUseDesignerCmd = host.Command(Of LandUseDesignerCmd)()
            Assert.True(cmd.Enabled, cmd.Message)
            Dim listed As New List(Of String)
            Dim answers As ModalAnswers = DesignerJobTests.Designer(host, "", Nothing,
                Sub(d)
                    listed.AddRange(d.lstvwLUModels.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "=" & i.Checked.ToString()))
                    d.lstvwLUModels.Items(0).Checked = False
                    d.lstvwLUModels.Items(0).Checked = True
                    d.btnApplyChanges.PerformClick()
                End Sub)
            Assert.Equal(New String() {"LU Commercial=True"}, listed.ToArray())
            Assert.True(Errors(answers).Length = 0, String.Join(Environment.NewLine, answers.Seen))
            ' A quarter of A's 25 square meters, in the template's square feet; B has no land use.
            Dim area As Dictionary(Of String, Object) = LandUseDesignerTests.Values(reopened, "Base", reopened.Layers("parcels").Attributes("LU Com Floor Area").FieldName)
            Assert.True(Math.Abs(Convert.ToDouble(area("A")) - 6.25 / 0.09290304) < 0.01, "A=" & Convert.ToString(area("A")))
            Assert.Equal(0.0, Convert.ToDouble(If(IsDBNull(area("B")), 0, area("B"))))
        End Using
    End Sub

    <Fact>
    Public Sub Run_again_on_an_imported_predefined_model_gives_its_parcel_employees()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim answers As ModalAnswers = RunImportedModel(host)
            ' In the edit session the Run started, parcel A gets the land use's style; editing stops.
            answers.Seen.AddRange(ApplyCommercialToA(host, parcels).Seen)
            ModalAnswers.Run(AddressOf host.Command(Of ArcMap.StopEditingCommand)().OnClick, AddressOf SaveEdits)
            answers.Seen.AddRange(DesignerJobTests.Designer(host, "", Nothing,
                Sub(d)
                    d.lstvwLUModels.Items(0).Checked = False
                    d.lstvwLUModels.Items(0).Checked = True
                    d.btnApplyChanges.PerformClick()
                End Sub).Seen)
            Assert.True(Errors(answers).Length = 0, String.Join(Environment.NewLine, answers.Seen))
            ' A quarter of A's 25 square meters in square feet, at the template's 750 square feet an employee.
            Dim employees As Object = LandUseDesignerTests.Values(analysis, "Plan", parcels.Attributes("LU Employees").FieldName)("A")
            Assert.True(Math.Abs(Convert.ToDouble(employees) - 6.25 / 0.09290304 / 750) < 0.0001, Convert.ToString(employees))
        End Using
    End Sub
End Class
