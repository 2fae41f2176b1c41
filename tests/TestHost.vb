Imports System.Reflection
Imports ExcelReporting

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-in host, started once for the whole run: like Excel, one process holds one copy of
''' the add-in's module state. Dialogs and message boxes that a step opens are answered by the
''' handlers given to Answer, one window each, in order.
''' </summary>
Public Module TestHost

    Private _session As HostSession

    Public ReadOnly Property Session As HostSession
        Get
            If _session Is Nothing Then
                _session = New HostSession()
                _session.Start()
            End If
            Return _session
        End Get
    End Property

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(Session.ExcelApp.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    Public Function Run(ByVal line As String) As String
        Return Session.Execute(line)
    End Function

    ''' <summary>
    ''' Runs the step with the product enabled, as a licensed copy would be, and puts the flag back.
    ''' Only tests call this; the program's own key-file check is the only other setter.
    ''' </summary>
    Public Sub Enabled(ByVal stepToRun As Action)
        Dim before As Boolean = ExcelReport.IsEnabled
        ExcelReport.IsEnabled = True
        Try
            stepToRun()
        Finally
            ExcelReport.IsEnabled = before
        End Try
    End Sub

    ''' <summary>
    ''' Runs the step; each window it opens (a form or a message box) goes to the next handler.
    ''' A window with no handler left, or still open 5 s after its handler ran, is closed and
    ''' counted, so no test leaves one waiting.
    ''' Returns the titles and texts of the message boxes seen, "title|text".
    ''' </summary>
    Public Function Answer(ByVal stepToRun As Action, ByVal ParamArray handlers() As Action(Of Form)) As List(Of String)
        Dim queue As New Queue(Of Action(Of Form))(handlers)
        Dim seen As New Dictionary(Of Form, Integer)
        Dim messages As New List(Of String)
        Dim unexpected As Integer = 0
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If Not f.Visible Then Continue For
                    If seen.ContainsKey(f) Then
                        seen(f) += 1
                        If seen(f) = 100 Then
                            unexpected += 1
                            f.Close()
                        End If
                        Continue For
                    End If
                    seen.Add(f, 0)
                    If IsMessageBox(f) Then messages.Add(f.Text & "|" & MessageText(f))
                    If queue.Count > 0 Then
                        ' Posted, not called: under Mono the timer does not tick again while a Tick
                        ' handler runs, so a window the handler opens would never be answered.
                        Dim handler As Action(Of Form) = queue.Dequeue()
                        f.BeginInvoke(New MethodInvoker(Sub() handler(f)))
                    Else
                        unexpected += 1
                        f.Close()
                    End If
                Next
            End Sub
        timer.Start()
        Try
            stepToRun()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Assert.True(queue.Count = 0, queue.Count & " expected window(s) did not open")
        Assert.True(unexpected = 0, unexpected & " window(s) opened that the test did not expect: " & String.Join("; ", messages))
        Return messages
    End Function

    Public Function IsMessageBox(ByVal f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    ''' <summary>The text of a message box (Mono keeps it in a private field).</summary>
    Public Function MessageText(ByVal f As Form) As String
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, "", CStr(field.GetValue(f)))
    End Function

    ''' <summary>Closes a message box with the given answer (OK, Cancel, Yes, No).</summary>
    Public Function Reply(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f As Form)
                   f.DialogResult = result
                   f.Close()
               End Sub
    End Function

    ''' <summary>Handler for a message box: just closes it (its text is returned by Answer).</summary>
    Public ReadOnly Property Dismiss As Action(Of Form)
        Get
            Return Sub(f As Form) f.Close()
        End Get
    End Property

End Module
