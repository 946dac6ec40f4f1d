Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.VisualBasic.PowerPacks
Imports webconnect

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's main form in this process as `webconnect -xml=FILE [-metric]` starts it, in a fresh
' working directory, and answers its dialogs: message boxes are noted and closed, file dialogs get SaveAs,
' the notes window is noted and closed.
Public Class Ui
    ''' <summary>
    ''' Runtime call that replaces the command-line arguments the process reports, so the form reads
    ''' them as if it had been started with them.
    ''' </summary>
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    Public Const Site As String = "http://127.0.0.1:5080/site/"
    ''' <summary>
    ''' Message boxes noted as "caption|text", in the order the timer finds them.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Notes As New List(Of String)
    Public SaveAs As String
    ''' <summary>
    ''' Each Ui gets its own new temporary directory as its working directory.
    ''' </summary>
    Public Dir As String = Ui.NewDir()
    Public Form As frmWebConnect

    Public Shared Function NewDir() As String
        ' The "N" format gives 32 hex digits without hyphens, so every call yields a new folder
        ' name.
        Dim d = Path.Combine(Path.GetTempPath(), "wc" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' Sets the command line and working directory the form reads.
    Public Shared Sub StartAs(dir As String, ParamArray args As String())
        Server.EnsureUp()
        ' The first argument is the program name, so the form finds the given switches from index
        ' 1 on.
        Dim argv = New String() {"webconnect.exe"}.Concat(args).ToArray()
        mono_runtime_set_main_args(argv.Length, argv)
        ' The form reads and writes files relative to the current directory, so each run's files
        ' end up in its own Dir.
        Environment.CurrentDirectory = dir
    End Sub

    Public Shared Function Run(args As String(), body As Action(Of Ui)) As Ui
        Dim ui As New Ui()
        Dim err As Exception = Nothing
        ' The form runs on its own STA thread, as Windows Forms and its dialogs need; any
        ' exception is caught and rethrown on the test thread once the thread ends.
        Dim t As New Thread(Sub()
                                Try
                                    ' as the program sets it at start (My Project/Application.Designer.vb)
                                    WindowsFormsSynchronizationContext.AutoInstall = False
                                    StartAs(ui.Dir, args)
                                    ' The timer ticks on the form's thread every 100 ms, including
                                    ' inside a modal dialog's message loop, so dialogs are
                                    ' answered; without it the body would hang at the first
                                    ' dialog.
                                    Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                    AddHandler timer.Tick, AddressOf ui.AnswerDialogs
                                    timer.Start()
                                    Try
                                        ui.Form = New frmWebConnect()
                                        ui.Form.Show()
                                        body(ui)
                                    Finally
                                        ' Closing a form the body left open runs the form's own
                                        ' close handling, which W8 depends on.
                                        If ui.Form IsNot Nothing AndAlso Not ui.Form.IsDisposed Then ui.Form.Close()
                                        timer.Dispose()
                                    End Try
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Throw New Exception(err.ToString())
        Return ui
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        ' ToList takes a snapshot because closing forms changes OpenForms during the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            Select Case f.GetType().Name
                Case "MessageBoxForm"
                    ' The message box form keeps its text in the private msgbox_text field, which
                    ' is read by reflection.
                    Messages.Add(f.Text & "|" & f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                    f.Close()
                Case "DialogForm"
                    ' The file name box is the last plain ComboBox whose text is not a filter such
                    ' as "(*.ipk)"; the dialog is then confirmed with its Save or Open button.
                    All(Of ComboBox)(f).Last(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = SaveAs
                    All(Of Button)(f).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                Case "frmModelNotes"
                    Notes.Add(f.Text & "|" & CType(f.Controls("WebBrowser1"), WebBrowser).DocumentText)
                    f.Close()
            End Select
        Next
    End Sub

    Private Shared Function All(Of T As Control)(c As Control) As IEnumerable(Of T)
        ' Collects all descendants of type T depth first, so controls in nested containers are
        ' found too.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) If(TypeOf x Is T, {CType(x, T)}, {}).Concat(All(Of T)(x)))
    End Function

    Public Function Find(Of T As Control)(name As String) As T
        ' Searches all descendants of the form; if no control has that name, indexing the empty
        ' array throws.
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public ReadOnly Property Repeater As DataRepeater
        Get
            Return Find(Of DataRepeater)("DataRepeater1")
        End Get
    End Property

    Public Function Shown() As String()
        Return Repeater.Controls.Cast(Of Control)().Select(Function(i) i.Controls("lblModelDescription").Text).ToArray()
    End Function

    ' Clicks a tool strip button (btntsAdd, btntsViewNotes) on the shown item with that description.
    Public Sub ClickItem(description As String, button As String)
        ' First throws if no shown item has that description.
        Dim item = Repeater.Controls.Cast(Of Control)().First(Function(i) i.Controls("lblModelDescription").Text = description)
        CType(item.Controls("ToolStrip1"), ToolStrip).Items(button).PerformClick()
    End Sub

    Public Sub Search(keywords As String, Optional level As String = "rdbAll", Optional units As String = "rbUnitsBoth", Optional manufacturer As String = "<Any>")
        ' All criteria are set before clicking, so a choice from a previous search never carries
        ' over.
        Find(Of RadioButton)(level).Checked = True
        Find(Of RadioButton)(units).Checked = True
        Find(Of ComboBox)("cmbManufacturer").Text = manufacturer
        Find(Of TextBox)("txtKeywords").Text = keywords
        Find(Of Button)("btnSearch").PerformClick()
    End Sub

    Public Sub MenuClick(listIndex As Integer, item As String)
        Dim list = Find(Of ListView)("lstDownLoadList")
        ' The context menu acts on the selected list entry, so it is selected first.
        list.Items(listIndex).Selected = True
        list.ContextMenuStrip.Items(item).PerformClick()
    End Sub
End Class

' Starts the stand-in services (stubs/StubServer) when nothing listens on 127.0.0.1:5080.
Public Class Server
    Private Shared started As Process

    Public Shared Sub EnsureUp()
        If IsUp() Then Return
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries until it reaches the folder that holds All.sln.
        While Not File.Exists(Path.Combine(root, "All.sln"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim bin = Path.Combine(root, "stubs", "StubServer", "bin", "Debug", "net10.0")
        started = Process.Start(New ProcessStartInfo("dotnet", "StubServer.dll") With {.WorkingDirectory = bin, .UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() started.Kill()
        ' Polls up to 60 times at 500 ms, about 30 seconds, and returns even if the server never
        ' answers.
        For i = 1 To 60
            If IsUp() Then Return
            Thread.Sleep(500)
        Next
    End Sub

    Private Shared Function IsUp() As Boolean
        Try
            ' The connection succeeds only while something listens on the port; a refused
            ' connection throws SocketException and gives False.
            Using c As New TcpClient("127.0.0.1", 5080)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Class
