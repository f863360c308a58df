Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once on its own STA thread and checks that its main window shows with the
''' expected menu strip and renderer. Later tests reuse the open MainForm, and parallel test runs
''' are turned off so they never race to start it.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Runs the program's own entry point (My.MyApplication) on a UI thread once and waits for MainForm;
    ''' later callers get the same running window.
    ''' </summary>
    Friend Shared Function StartProgram() As MainForm
        If Application.OpenForms.OfType(Of MainForm)().Any() Then Return Application.OpenForms.OfType(Of MainForm)().First()
        Dim started As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                ' Idle is raised only once the message loop runs, so it means
                                ' MainForm is up.
                                AddHandler Application.Idle, Sub() started.Set()
                                ' This call blocks for the thread's life while it runs the message
                                ' loop.
                                GetType(MainForm).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        ' A background thread keeps the open window from holding the test process alive.
        t.IsBackground = True
        t.Start()
        Assert.True(started.WaitOne(30000), "the program did not start")
        Return Application.OpenForms.OfType(Of MainForm)().First()
    End Function

    <Fact>
    Public Sub ProgramStartsWithMainFormAndItsMenu()
        Dim form As MainForm = StartProgram()
        ' Invoke runs the check on the UI thread that owns the form.
        Dim visible As Boolean = CBool(form.Invoke(Function() form.Visible AndAlso form.MainMenuStrip Is form.MenuStrip1 AndAlso TypeOf form.MenuStrip1.Renderer Is ToolStripRendering.FlatToolStripRenderer))
        Assert.True(visible)
    End Sub

End Class
