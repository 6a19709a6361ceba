' Runs the analysis updater end to end on a fresh folder holding an unversioned analysis file
' written by OldAnalysisFile. The tests call AnalysisConverter.Main, or its Convert and
' GetNextFileName helpers, while a DialogDriver answers each window the program opens. Run checks
' that every expected window step was acted on, and AssertConverted compares the rewritten file
' with the names the writer used. xUnit builds a new instance, and so a new folder, for each test
' and disposes it afterwards. Parallel runs are turned off because DialogDriver scans every open
' form of the process and would see another test's windows.
Imports System.Windows.Forms
Imports RenmeLix.CV2.Analysis

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The updater's two jobs, run through AnalysisConverter.Main as the exe runs them, on an old
''' analysis file the test writes; DialogDriver answers the windows.
''' </summary>
Public Class AnalysisUpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Caption of the confirmation and report boxes; DialogDriver matches it with EndsWith.
    ''' </summary>
    Private Const Title As String = "Update Analysis"
    ' the Converter window's caption ends so (DialogDriver matches the end of a caption)
    Private Const ConverterTitle As String = "Analysis Updater"
    ''' <summary>
    ''' The folder name carries a GUID without hyphens, so tests running one after another never
    ''' share files; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "cv2tests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _File As String
    ''' <summary>
    ''' The written file's bytes, compared byte for byte against backups and against files that must
    ''' stay unchanged.
    ''' </summary>
    Private ReadOnly _Original As Byte()

    ''' <summary>
    ''' The folder must exist before Write, and the bytes are read straight after writing, before
    ''' any test touches the file.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_Dir)
        _File = OldAnalysisFile.Write(_Dir)
        _Original = File.ReadAllBytes(_File)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dir, True)
    End Sub

    ''' <summary>
    ''' The driver's thread starts before Main, so it is already watching when the first modal
    ''' window opens. Done is read before Dispose stops that thread. If a window never comes, the
    ''' driver closes all windows after its time limit, Main returns and the count check fails. With
    ''' no steps, the driver's loop ends at once and closes nothing, so those calls expect Main to
    ''' return without showing a window.
    ''' </summary>
    Private Function Run(ByVal Args As String(), ByVal ParamArray Steps As DialogDriver.Step()) As Integer
        Using Driver As New DialogDriver(Steps)
            Dim rc As Integer = AnalysisConverter.Main(Args)
            Assert.Equal(Steps.Length, Driver.Done)
            Return rc
        End Using
    End Function

    ''' <summary>The file is now the 2.0.8.3 format with every scenario's values, the backup the old file.</summary>
    Private Sub AssertConverted(ByVal Backup As String)
        Dim Doc As XElement = XElement.Load(_File)
        Assert.Equal("Analysis", Doc.Name.LocalName)
        Assert.Equal("2.0.8.3", Doc.@Version)
        Assert.Equal("Downtown Growth", Doc.@Name)
        ' Arrays are compared element by element, so the converter must keep the scenario,
        ' assumption and indicator order of the old file.
        Assert.Equal(OldAnalysisFile.Scenarios, Doc.<Scenarios>.<Scenario>.Select(Function(s) s.@Name).ToArray())
        Assert.Equal(OldAnalysisFile.Assumptions, Doc.<Assumptions>.<Assumption>.Select(Function(s) s.@Name).ToArray())
        Assert.Equal(OldAnalysisFile.Indicators, Doc.<Indicators>.<Indicator>.Select(Function(s) s.@Name).ToArray())
        ' The first assumption is the continuous "Household Size", whose values were written in
        ' scenario order as 2.4, 2.6 and 2.9.
        Dim Size = Doc.<Assumptions>.<Assumption>.First()
        Assert.Equal("Continuous", Size.<Range>.@Type)
        Assert.Equal({"2.4", "2.6", "2.9"}, Size.<Values>.<Value>.Select(Function(v) v.<ValueString>.Value).ToArray())
        ' The backup must be the untouched old file.
        Assert.Equal(_Original, File.ReadAllBytes(Backup))
    End Sub

    <Fact>
    Public Sub NoArgument_ConverterWindow_BrowseAndConvert()
        ' The steps run in this order: Browse in the converter window, the file typed into the
        ' Open dialog, Update!, the report's OK, then the converter window closed.
        Dim rc As Integer = Run(New String() {},
            DialogDriver.Click(ConverterTitle, "Browse..."),
            New DialogDriver.Step("Open", Function(f) DialogDriver.Invoke(f, Function()
                                                                              ' the file-name box, not the file-type one
                                                                              f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = _File
                                                                              Return DialogDriver.ClickButton(f, "Open")
                                                                          End Function)),
            New DialogDriver.Step(ConverterTitle, Function(f) DialogDriver.Invoke(f, Function()
                                                                                                   ' The step returns False until txtPath shows the
                                                                                                   ' chosen file, and AndAlso then skips the click; the
                                                                                                   ' driver retries every 100 ms instead of pressing
                                                                                                   ' Update! too early.
                                                                                                   Return f.Controls("txtPath").Text = _File AndAlso DialogDriver.ClickButton(f, "Update!")
                                                                                               End Function)),
            DialogDriver.Click(Title, "OK"),
            New DialogDriver.Step(ConverterTitle, Function(f) DialogDriver.Invoke(f, Function()
                                                                                                   ' Closing the converter window lets Main return;
                                                                                                   ' returning True brings Done to all five steps.
                                                                                                   f.Close()
                                                                                                   Return True
                                                                                               End Function)))
        ' Exit code 0 means converted; the first backup name is the file name plus ".2.0".
        Assert.Equal(0, rc)
        AssertConverted(_File & ".2.0")
    End Sub

    <Fact>
    Public Sub FileArgument_ConfirmConvertReport()
        ' With a file argument no converter window appears, only the Yes/No question and the OK
        ' report.
        Assert.Equal(0, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        AssertConverted(_File & ".2.0")
    End Sub

    <Fact>
    Public Sub ExitCodes_DeclinedMissingFileWrongArgumentsBrokenFile()
        ' declined: nothing touched
        Assert.Equal(-1, Run({_File}, DialogDriver.Click(Title, "No")))
        ' Declining gives -1, leaves the file byte for byte as written and makes no backup.
        Assert.Equal(_Original, File.ReadAllBytes(_File))
        Assert.False(File.Exists(_File & ".2.0"))
        ' missing file and wrong argument count: no window at all
        Assert.Equal(-2, Run({Path.Combine(_Dir, "none.xml")}))
        Assert.Equal(-2, Run({_File, _File}))
        ' a file naming a type the program does not have fails, and leaves the file as it was
        File.WriteAllText(_File, File.ReadAllText(_File).Replace("CV2.Analysis.CVScenarios", "CV2.Analysis.CVNoSuchType"))
        ' The replaced text matches inside the Type attributes OldAnalysisFile writes. The
        ' expected bytes are those of this altered file, not _Original.
        Dim Broken As Byte() = File.ReadAllBytes(_File)
        ' Both boxes still appear, the question and then the report, yet the exit code is -2.
        Assert.Equal(-2, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        Assert.Equal(Broken, File.ReadAllBytes(_File))
    End Sub

    <Fact>
    Public Sub VersionedFile_IsRefusedAndItsBackupRemoved()
        Assert.Equal(0, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        Dim Updated As Byte() = File.ReadAllBytes(_File)
        ' The file now carries a Version, so a second run is refused with -2 and the converted
        ' content stays.
        Assert.Equal(-2, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        Assert.Equal(Updated, File.ReadAllBytes(_File))
        ' the first backup stays, the second one made for this try is gone
        Assert.Equal(_Original, File.ReadAllBytes(_File & ".2.0"))
        ' The second try's backup would have been ".2.0 (2)" because ".2.0" exists; it is deleted
        ' again.
        Assert.False(File.Exists(_File & ".2.0 (2)"))
    End Sub

    <Fact>
    Public Sub VersionedFileWithDeclaration_IsRefusedAndItsBackupRemoved()
        Assert.Equal(0, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        ' With a declaration in front, the root is no longer the first node, and the refusal must
        ' still hold.
        File.WriteAllText(_File, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & File.ReadAllText(_File))
        Dim Updated As Byte() = File.ReadAllBytes(_File)
        Assert.Equal(-2, Run({_File}, DialogDriver.Click(Title, "Yes"), DialogDriver.Click(Title, "OK")))
        Assert.Equal(Updated, File.ReadAllBytes(_File))
        Assert.False(File.Exists(_File & ".2.0 (2)"))
    End Sub

    <Fact>
    Public Sub FormulaUnits_DivideKeepsTheDivisor()
        ' The result text is expected to be "feet per second", with Dimension 0.
        Dim Speed As ICVFormulaUnits = New CVFormulaUnits("foot").Divide(New CVFormulaUnits("second"))
        Assert.Equal("feet per second", Speed.ToString())
        Assert.Equal(0, Speed.Dimension)
    End Sub

    <Fact>
    Public Sub Backup_NeverOverwritesAnEarlierOne()
        ' With ".2.0" and ".2.0 (2)" already present, Convert has to choose ".2.0 (3)" and leave
        ' both untouched.
        File.WriteAllText(_File & ".2.0", "first")
        File.WriteAllText(_File & ".2.0 (2)", "second")
        Dim Backup As String
        ' Convert is called directly, so there is no Yes/No question; only the report's OK is
        ' answered.
        Using Driver As New DialogDriver(DialogDriver.Click(Title, "OK"))
            Backup = AnalysisConverter.Convert(_File)
        End Using
        Assert.Equal(_File & ".2.0 (3)", Backup)
        AssertConverted(Backup)
        Assert.Equal("first", File.ReadAllText(_File & ".2.0"))
        Assert.Equal("second", File.ReadAllText(_File & ".2.0 (2)"))
        ' the number in the last parentheses counts up; anything else gets " (2)"
        Assert.Equal("a.2.0 (13)", AnalysisConverter.GetNextFileName("a.2.0 (12)"))
        Assert.Equal("a.2.0 () (2)", AnalysisConverter.GetNextFileName("a.2.0 ()"))
    End Sub

    <Fact>
    Public Sub AddValues_GivesEveryScenarioTheDepth()
        Dim Values As New CVValues()
        Dim Scenarios As New CVScenarios()
        Try
            Scenarios.NewScenario("Base", "")
            Scenarios.NewScenario("Growth", "")
            Dim Element As New CVIndicator()
            ' AddValues is not public, so the overload taking an element, a value and an Integer
            ' is found and invoked by reflection.
            GetType(CVValues).GetMethod("AddValues", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing,
                {GetType(ICVElement), GetType(ICVValue), GetType(Integer)}, Nothing).Invoke(Values, New Object() {Element, New CVValue(CDbl(0)), 3})
            ' Two scenarios were created, so two values are expected, each with the depth 3 that
            ' was passed in.
            Assert.Equal({3, 3}, Values.GetValues(Element).Cast(Of CVValue).Select(Function(v) v.Depth).ToArray())
        Finally
            ' Both objects are disposed even when an assertion fails.
            Scenarios.Dispose()
            Values.Dispose()
        End Try
    End Sub
End Class
