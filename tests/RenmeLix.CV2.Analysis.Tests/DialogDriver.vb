Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Plays the user's part while the program shows its modal windows: a background thread waits
''' for each expected window in turn and acts on it on the window's own thread. If a window never
''' comes, every open window is closed after the time limit so the program returns.
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    ''' <summary>One step: the window caption to wait for and what to do there (True when done).</summary>
    Public Class [Step]
        Public Caption As String
        Public Act As Func(Of Form, Boolean)
        Public Sub New(ByVal Caption As String, ByVal Act As Func(Of Form, Boolean))
            Me.Caption = Caption
            Me.Act = Act
        End Sub
    End Class

    Private ReadOnly _Steps As [Step]()
    Private ReadOnly _Thread As Thread
    Private _Done As Integer
    Private _Stop As Boolean

    Public Sub New(ByVal ParamArray Steps As [Step]())
        _Steps = Steps
        _Thread = New Thread(AddressOf Run) With {.IsBackground = True}
        _Thread.Start()
    End Sub

    ''' <summary>How many steps were carried out.</summary>
    Public ReadOnly Property Done() As Integer
        Get
            Return _Done
        End Get
    End Property

    ''' <summary>Clicks the button with this text in the window with this caption.</summary>
    Public Shared Function Click(ByVal Caption As String, ByVal Button As String) As [Step]
        Return New [Step](Caption, Function(f) Invoke(f, Function() ClickButton(f, Button)))
    End Function

    Public Shared Function ClickButton(ByVal f As Control, ByVal Text As String) As Boolean
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso c.Text = Text Then
                ' Later, so that a modal window opened by the click does not hold this thread.
                f.BeginInvoke(New MethodInvoker(AddressOf CType(c, Button).PerformClick))
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Runs Act on the window's thread and returns its answer.</summary>
    Public Shared Function Invoke(ByVal f As Form, ByVal Act As Func(Of Boolean)) As Boolean
        Return CBool(f.Invoke(Act))
    End Function

    Private Sub Run()
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(20)
        While Not _Stop AndAlso _Done < _Steps.Length AndAlso DateTime.Now < Deadline
            Thread.Sleep(100)
            For Each f As Form In OpenForms()
                Try
                    If f.IsHandleCreated AndAlso f.Visible AndAlso f.Text.EndsWith(_Steps(_Done).Caption) _
                        AndAlso _Steps(_Done).Act(f) Then
                        _Done += 1
                        Exit For
                    End If
                Catch ex As Exception
                    ' the window closed meanwhile: look again
                End Try
            Next
        End While
        If _Done < _Steps.Length Then
            ' a window did not come: close all so the program under test returns
            For Each f As Form In OpenForms()
                Try
                    f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    Private Shared Function OpenForms() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form).ToArray()
        Catch ex As InvalidOperationException
            Return New Form() {}
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Stop = True
        _Thread.Join()
    End Sub
End Class
