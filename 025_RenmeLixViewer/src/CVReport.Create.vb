''' <summary>
''' The report's own page: CreateReport writes it as &lt;Path&gt;\&lt;Name&gt;\report.htm, where the
''' Reports window looks for published reports, and returns the file's path.
''' </summary>
Partial Class CVReport

    ''' <summary>
    ''' Overwrites any report.htm already in the folder, and CreateDirectory does nothing when the
    ''' folder exists, so publishing the same report twice replaces its page.
    ''' </summary>
    Public Function CreateReport(ByVal Path As String) As String Implements ICVReport.CreateReport
        Dim sFolder As String = System.IO.Path.Combine(Path, Me.Name)
        System.IO.Directory.CreateDirectory(sFolder)
        Dim sFile As String = System.IO.Path.Combine(sFolder, "report.htm")
        ' Every text written into the markup passes through this encoder, so a name or field value
        ' holding < or & shows as text rather than breaking the page.
        Dim enc As Func(Of String, String) = Function(s) System.Web.HttpUtility.HtmlEncode(s)
        Using w As New System.IO.StreamWriter(sFile, False, System.Text.Encoding.UTF8)
            w.WriteLine("<html><head><title>" & enc(Me.Name) & "</title></head><body>")
            w.WriteLine("<h2>" & enc(Me.Name) & "</h2>")
            w.WriteLine("<p>" & enc(Me.ReportType) & "</p>")
            If Not String.IsNullOrEmpty(Me.Description) Then w.WriteLine("<p>" & enc(Me.Description) & "</p>")
            w.WriteLine("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")
            For Each entry As DictionaryEntry In Me.Fields
                ' Convert.ToString turns a Nothing value into an empty string, so such a field
                ' still gets its row with an empty cell.
                w.WriteLine("<tr><td>" & enc(Convert.ToString(entry.Key)) & "</td><td>" & enc(Convert.ToString(entry.Value)) & "</td></tr>")
            Next
            w.WriteLine("</table></body></html>")
        End Using
        Return sFile
    End Function

    Private ReadOnly Property ICVAnalysisComponent_ComponentType() As ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
        Get
            Return Me.ComponentType
        End Get
    End Property

    Private Property ICVAnalysisComponent_Analysis() As ICVAnalysis Implements ICVAnalysisComponent.Analysis
        Get
            Return Me.Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)
            Me.Analysis = Value
        End Set
    End Property
End Class
