' Installs the allocator assembly into the product's decision-tool folder before a host session
' starts, then checks the result under a licence that refuses every tool. The first test reads the
' captions ArcMap builds for the Tools menu and the Decision Tools toolbar, and shows that the
' tool stays disabled until Start is called directly. The second test starts the tool the same way
' and evaluates an Allocate formula. Each test deletes the copied assembly and the CLSID keys of
' its types in Finally, so hosts created later do not list the tool.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension
Imports RenmeLix.Utility

''' <summary>
''' A decision tool installed in the product's DecisionTools folder (002's Allocator): ArcMap places
''' its command from the tool's CommandID/CommandCategory, and each analysis starts it through the
''' licence check, which refuses without a licence.
''' </summary>
Public Class DecisionToolTests

    ''' <summary>
    ''' Expands the bar found by ProgId into a throwaway ToolStrip and returns the item texts in
    ''' order, minus separators, so the assertions check both which commands appear and their order.
    ''' </summary>
    Private Shared Function Captions(ByVal host As HostSession, ByVal sBar As String) As List(Of String)
        Dim bar As ArcMap.BarItem = CType(host.App.Bars.Find(sBar, False, False), ArcMap.BarItem)
        Dim strip As New ToolStrip
        host.App.Bars.AddItems(bar.Definition, strip.Items, False, 0)
        Return strip.Items.Cast(Of ToolStripItem).Where(Function(i) Not TypeOf i Is ToolStripSeparator).Select(Function(i) i.Text).ToList()
    End Function

    <Fact>
    Public Sub A_tool_in_the_tool_folder_is_placed_and_started_behind_the_licence_check()
        ' The install folder is the session's; the tool is copied there before ArcMap starts, as setup installs it.
        RuntimeHelpers.RunClassConstructor(GetType(HostSession).TypeHandle)
        ' The shared constructor has already run, so this path points into the folder the session
        ' uses, and the copy is in place before the HostSession below loads its tools.
        Dim sTool As String = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Allocator.dll")
        File.Copy(GetType(RenmeLix.Allocator.AllocatorDecisionTool).Assembly.Location, sTool, True)
        ' A network licence at the licence server stand-in of this machine, which refuses every tool.
        Try
            Using licence As New RefusedLicence(), host As New HostSession()
                Dim sCaption As String = New RenmeLix.Allocator.AllocatorWizardCmd().Caption
                ' The tool's own command comes first on the Tools menu, ahead of the licences and
                ' toolbar commands.
                Assert.Equal({sCaption, New CVToolLicensesCmd().Caption, New CVToolsToolbarCmd().Caption}, Captions(host, CVToolsMenu.ProgId))
                Assert.Equal({sCaption}, Captions(host, CVDecisionToolsToolbar.ProgId))

                MapInput.AddLayers(host.Folder, host.App.HostDoc.FocusMap)
                Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
                ' The tool is looked up by the GUID parsed from its ClassId string.
                Dim tool As ICVDecisionTool = analysis.Tools(New Guid(RenmeLix.Allocator.AllocatorDecisionTool.ClassId))
                ' With the licence refused, the tool is InvalidLicense and has not registered its
                ' formula functions.
                Assert.Equal(ecv_DecisionToolStatus.InvalidLicense, tool.Status)
                Assert.Null(analysis.FormulaEngine.GetFunction("Allocate"))
                Dim cmd As New RenmeLix.Allocator.AllocatorWizardCmd()
                ' A command created against the host reads the same refused state: it is disabled,
                ' and its message says a licence is needed.
                cmd.OnCreate(host.App)
                Assert.False(cmd.Enabled)
                Assert.Contains("license required", cmd.Message)

                ' Behind the check, as a licensed module starts it.
                Assert.True(tool.Start(analysis, True))
                ' Once Start returns True, the status is Enabled and both Allocate and
                ' RandomAllocate resolve in the formula engine.
                Assert.Equal(ecv_DecisionToolStatus.Enabled, tool.Status)
                Assert.NotNull(analysis.FormulaEngine.GetFunction("Allocate"))
                Assert.NotNull(analysis.FormulaEngine.GetFunction("RandomAllocate"))
            End Using
        Finally
            ' This runs even when an assertion fails, so a failed test does not leave the tool
            ' installed for the next one.
            File.Delete(sTool)
            ' Uninstalled as setup's uninstall would: its classes leave the registry (and the Tools menu of later hosts).
            For Each t As Type In GetType(RenmeLix.Allocator.AllocatorDecisionTool).Assembly.GetTypes()
                ' Passing False means types that were never registered raise no error.
                Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" & t.GUID.ToString() & "}", False)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Allocate_shares_a_fractional_budget_among_parcels_of_equal_score_without_exceeding_it()
        RuntimeHelpers.RunClassConstructor(GetType(HostSession).TypeHandle)
        Dim sTool As String = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Allocator.dll")
        File.Copy(GetType(RenmeLix.Allocator.AllocatorDecisionTool).Assembly.Location, sTool, True)
        Try
            Using licence As New RefusedLicence(), host As New HostSession()
                Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
                ' The layers are written into the session folder through a fresh map, not the
                ' focus map. The parcels shapefile is then opened from that folder and added to
                ' the analysis by hand.
                MapInput.AddLayers(host.Folder, New ESRI.ArcGIS.Carto.MapClass())
                Dim ws As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(host.Folder, 0), ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
                Dim parcels As ICVLayer = analysis.Layers.AddLayer("parcels", CType(ws.OpenFeatureClass("parcels"), ESRI.ArcGIS.Geodatabase.IDataset))
                For Each sName As String In {"CAP", "SCORE", "RESULT"}
                    parcels.Attributes.NewAttribute(sName, ecv_FieldType.Double)
                Next
                ' Both parcels: capacity 10, score 1.
                Dim fc As ESRI.ArcGIS.Geodatabase.IFeatureClass = CType(parcels.GetArcLayer(), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
                ' A non-recycling cursor walks every parcel. Each one gets CAP 10 and SCORE 1 and
                ' is stored at once, so the formula later reads these values.
                Dim cursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = fc.Search(Nothing, False)
                Dim f As ESRI.ArcGIS.Geodatabase.IFeature = cursor.NextFeature()
                While f IsNot Nothing
                    f.set_Value(fc.FindField("CAP"), 10.0)
                    f.set_Value(fc.FindField("SCORE"), 1.0)
                    f.Store()
                    f = cursor.NextFeature()
                End While
                Assert.True(analysis.Tools(New Guid(RenmeLix.Allocator.AllocatorDecisionTool.ClassId)).Start(analysis, True))

                Dim ind As ICVIndicator = Nothing
                ' ModalAnswers.Run records any modal dialog raised while the indicator is created.
                ' If no indicator comes back, that list becomes the failure message.
                Dim seen As List(Of String) = ModalAnswers.Run(Sub() ind = analysis.Indicators.NewIndicator("Allocated", "", "", "", "Allocate(10.5, [Attribute:parcels:RESULT], [Attribute:parcels:CAP], [Attribute:parcels:SCORE])")).Seen
                Assert.True(ind IsNot Nothing, String.Join(Environment.NewLine, seen))
                ' The two parcels offer 10 + 10 = 20 of capacity with equal scores, so the whole
                ' fractional budget of 10.5 fits. The indicator must equal exactly 10.5: no part
                ' is lost to rounding, and nothing exceeds the budget.
                Assert.Equal(10.5, ind.GetValue(analysis.Scenarios("Base")).AsNumber())
            End Using
        Finally
            File.Delete(sTool)
            For Each t As Type In GetType(RenmeLix.Allocator.AllocatorDecisionTool).Assembly.GetTypes()
                Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" & t.GUID.ToString() & "}", False)
            Next
        End Try
    End Sub
End Class
