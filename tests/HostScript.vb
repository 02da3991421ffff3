Imports System.Threading
Imports Autodesk.Revit.UI

' The commands share the forms of one message loop (Application.OpenForms), so test classes may not run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a command the way the host start does and answers its dialogs as a user would: each step
''' waits for the active window, acts on it and returns True once it is done.
''' </summary>
Public Class HostScript
    Private ReadOnly m_steps As New Queue(Of Func(Of Form, Boolean))
    Private m_started As DateTime
    Private m_left As String = ""
    Private m_acting As Boolean

    ''' <summary>
    ''' Mono's file dialogs open on the desktop folder they last used and stop with a message when it
    ''' is missing, as on a machine without a desktop.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
    End Sub

    ''' <summary>Adds a step that acts on the first window whose title starts with the text.</summary>
    Public Function Answer(ByVal title As String, ByVal action As Action(Of Form)) As HostScript
        m_steps.Enqueue(Function(f)
                            If Not f.Text.StartsWith(title) OrElse Not f.Visible Then Return False
                            action(f)
                            Return True
                        End Function)
        Return Me
    End Function

    ''' <summary>Adds a step that waits until the log window's work is done, then closes it.</summary>
    Public Function CloseLog(ByVal title As String) As HostScript
        m_steps.Enqueue(Function(f)
                            If Not f.Text.StartsWith(title) OrElse Not Find(Of RichTextBox)(f, "logRichTextBox").Text.Contains("Completed") Then Return False
                            WaitThenClick(f, "closeButton")
                            Return True
                        End Function)
        Return Me
    End Function

    ''' <summary>Runs the command on the model file; every step must have been used.</summary>
    Public Function Run(ByVal command As String, ByVal model As String, Optional ByVal libraries As IList(Of String) = Nothing,
                        Optional ByVal selection As IEnumerable(Of String) = Nothing) As Result
        Dim message As String = ""
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 300}
        m_started = DateTime.Now
        AddHandler timer.Tick, Sub() Tick()
        timer.Start()
        Dim res As Result
        Try
            res = Pellenex.Gsa.GsRevit.Host.Program.RunCommand(command, model, If(libraries, New List(Of String)), selection, message)
        Finally
            timer.Stop()
        End Try
        Assert.True(m_steps.Count = 0 AndAlso m_left = "", "Dialogs not reached: " & m_steps.Count & ", left open: " & m_left & " - " & message)
        Return res
    End Function

    Private Sub Tick()
        Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Visible)
        If (DateTime.Now - m_started).TotalSeconds > 120 Then
            ' A dialog nobody answers would hang the test: close everything instead, and fail.
            If m_steps.Count > 0 OrElse f IsNot Nothing Then m_left = If(f Is Nothing, "(none)", f.Text)
            m_steps.Clear()
            For Each o As Form In Application.OpenForms.Cast(Of Form)().ToList()
                o.Close()
            Next
            Return
        End If
        If f Is Nothing OrElse m_steps.Count = 0 OrElse m_acting Then Return
        ' A step that waits lets messages through, and so this timer: the step is not run twice.
        m_acting = True
        Try
            If m_steps.Peek()(f) Then m_steps.Dequeue()
        Finally
            m_acting = False
        End Try
    End Sub

    ''' <summary>The control with the name on the form (designer controls are named as their fields).</summary>
    Public Shared Function Find(Of T As Control)(ByVal f As Control, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Clicks the named button once it is enabled.</summary>
    Public Shared Sub WaitThenClick(ByVal f As Form, ByVal name As String)
        WaitUntilEnabled(f, name).PerformClick()
    End Sub

    ''' <summary>Waits, letting the form's messages through, until the named button is enabled.</summary>
    Public Shared Function WaitUntilEnabled(ByVal f As Form, ByVal name As String) As Button
        Dim b As Button = Find(Of Button)(f, name)
        Dim until As DateTime = DateTime.Now.AddSeconds(60)
        While Not b.Enabled AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        Return b
    End Function
End Class
