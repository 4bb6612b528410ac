Imports System.IO
Imports System.Net
Imports System.Reflection
Imports AntiHacker

''' <summary>
''' Runs each test on a fresh settings store with no web server reachable, and closes the forms
''' that it leaves open. Raises controls' events as the user's input does, takes steps in the
''' forms that the program opens, and answers its message boxes.
''' </summary>
Public MustInherit Class UiTest
    Implements IDisposable

    Protected ReadOnly settingsFile As String = Path.GetTempFileName()
    ' What the opener and the shell's properties dialog were asked to open, one line each.
    Protected ReadOnly openedLog As String = Path.GetTempFileName()
    ' The caption and text of each message box shown, in order.
    Protected ReadOnly messages As New List(Of String)
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly stepped As New HashSet(Of Form)
    Private WithEvents watcher As New Timer With {.Interval = 50}

    Protected Sub New()
        File.Delete(settingsFile)
        myAppSettings = New AppSettings(settingsFile)
        myAPI = New LicenseAPI()
        WebRequest.DefaultWebProxy = Nothing
        Environment.SetEnvironmentVariable("OPENED_LOG", openedLog)
        watcher.Start()
    End Sub

    ''' <summary>
    ''' Calls a control's protected On... method, which raises the event as the user's input does.
    ''' </summary>
    Public Shared Sub Raise(ByVal control As Object, ByVal onEvent As String, ByVal e As EventArgs)
        control.GetType().GetMethod(onEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, New Object() {e})
    End Sub

    Public Shared Sub Click(ByVal control As Control)
        Raise(control, "OnClick", EventArgs.Empty)
    End Sub

    Public Shared Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) Not f.IsDisposed)
    End Function

    ''' <summary>
    ''' Handles messages until the condition holds, for five seconds at the most.
    ''' </summary>
    Public Shared Function Pump(ByVal condition As Func(Of Boolean)) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition() And watch.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Queues a step, taken in a new form of type T (named typeName, for a type that the test
    ''' cannot name) once it shows, after the steps before it.
    ''' </summary>
    Protected Sub WhenShown(Of T As Form)(ByVal action As Action(Of T), Optional ByVal typeName As String = Nothing)
        steps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T And (typeName Is Nothing OrElse f.GetType().Name = typeName), Sub(f) action(DirectCast(f, T))))
    End Sub

    Protected Function Opened() As String
        Pump(Function() File.ReadAllText(openedLog) <> "")
        Return File.ReadAllText(openedLog)
    End Function

    Protected Shared Function Rows(ByVal list As ListView) As List(Of String())
        Return list.Items.Cast(Of ListViewItem).Select(Function(item) item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()).ToList()
    End Function

    Private Sub watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watcher.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" And f.Visible Then
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                messages.Add(f.Text & ": " & CStr(text.GetValue(f)))
                f.Close()
            ElseIf steps.Count > 0 AndAlso steps.Peek().Key(f) AndAlso f.Visible AndAlso stepped.Add(f) Then
                steps.Dequeue().Value.Invoke(f)
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        watcher.Dispose()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            f.Dispose()
        Next
        ' Takes the quit message that Application.Exit leaves, so that it ends no later loop.
        Application.DoEvents()
        File.Delete(settingsFile)
        File.Delete(openedLog)
    End Sub

End Class
