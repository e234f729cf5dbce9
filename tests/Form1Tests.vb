Imports System.IO
Imports System.Reflection
Imports EDOKA_SB_Check
Imports Xunit

' Starts the SQL Server stand-in from stubs/ with its sample script on the port that params.txt names, then
' runs the program once as a user starts it. That also makes it this test domain's entry assembly, so that
' each Form1 here reads the params.txt beside it.
Public Class ProgramRun
    Implements IDisposable

    Private ReadOnly server As Process
    Public ReadOnly Fields As New List(Of String) ' what the main window showed when it opened

    Public Sub New()
        ' Trimming the trailing slash makes GetDirectoryName return the parent, so for
        ' tests/bin/Debug/net48 the configuration below becomes Debug.
        Dim output = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) ' tests/bin/<Configuration>/net48
        Dim configuration = Path.GetFileName(Path.GetDirectoryName(output))
        ' Four levels up from tests/bin/Debug/net48 is the folder that holds both tests and stubs.
        Dim standIn = Path.GetFullPath(Path.Combine(output, "../../../../stubs/SqlServer"))
        ' Port 14330 has to match the connection string in params.txt that
        ' StartFillsFieldsFromParams expects.
        Dim start As New ProcessStartInfo("dotnet", String.Format("""{0}/bin/{1}/net10.0/SqlServer.dll"" 14330 ""{0}/sample.sql""", standIn, configuration))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        server = Process.Start(start)
        ' Blocking until that first line keeps the program from connecting before the server
        ' accepts.
        server.StandardOutput.ReadLine() ' it says when it listens

        ' ExecuteAssembly blocks until the program's main form closes, so the fields can only be
        ' read from a tick inside the program's own message loop; stopping first keeps it to one
        ' run.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    For Each main In Application.OpenForms.OfType(Of Form1)().ToList()
                                        ' Find searches nested controls, and indexing (0) throws
                                        ' if the named control is absent.
                                        Fields.Add(main.Controls.Find("TextBox2", True)(0).Text)
                                        Fields.Add(main.Controls.Find("TextBox3", True)(0).Text)
                                        Fields.AddRange(CType(main.Controls.Find("ComboBox1", True)(0), ComboBox).Items.Cast(Of String)())
                                        main.Close()
                                    Next
                                End Sub
        closer.Start()
        ' This returns only after the tick above has closed every Form1.
        AppDomain.CurrentDomain.ExecuteAssembly(GetType(Form1).Assembly.Location)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the fixture once, after all tests of the class, so one server serves them
        ' all.
        server.Kill()
    End Sub
End Class

Public Class Form1Tests
    Implements IClassFixture(Of ProgramRun)

    Private form As Form1
    Private ReadOnly messages As New List(Of String)
    Private WithEvents closer As New Timer With {.Interval = 100}

    Private ReadOnly program As ProgramRun

    ''' <summary>
    ''' One ProgramRun is shared by all tests, but each test gets a new instance of this class, so
    ''' form and messages start fresh.
    ''' </summary>
    Public Sub New(program As ProgramRun)
        Me.program = program
    End Sub

    ' Opens Form1 as My.Application does: shown, so that its Load reads params.txt.
    Private Sub Start()
        form = New Form1
        form.Show()
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ' MsgBox is modal: the timer closes each message box while the click runs and keeps its text.
    Private Sub Click(button As String)
        ' Starting before the click lets ticks run inside the modal message box's loop, since
        ' PerformClick returns only after every box is closed.
        closer.Start()
        Find(Of Button)(button).PerformClick()
        closer.Stop()
    End Sub

    Private Sub closer_Tick(sender As Object, e As EventArgs) Handles closer.Tick
        ' ToList copies the matches because closing a box changes OpenForms; GetField returns null
        ' if msgbox_text is absent, which makes GetValue throw.
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            messages.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            box.Close()
        Next
    End Sub

    Private Sub Load(number As String)
        Dim connections = Find(Of ComboBox)("ComboBox1")
        ' The first listed connection string is chosen, so a test needs at least one item.
        connections.Text = connections.Items(0)
        Find(Of TextBox)("TextBox1").Text = number
        Click("Button1")
    End Sub

    Private Function Recipients() As String
        ' The placeholder new row is skipped; three rows give for example "4711:D1001 4712:D1002
        ' 4713:D1003".
        Dim rows = Find(Of DataGridView)("C1TrueDBGrid1").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow)
        Return String.Join(" ", rows.Select(Function(r) r.Cells("Partnernr").Value & ":" & r.Cells("Dokumentid").Value))
    End Function

    <Fact>
    Public Sub StartFillsFieldsFromParams()
        ' The order is TextBox2, TextBox3, then every ComboBox1 item, here exactly one.
        Assert.Equal({"/tmp/edoka_sb.xml", "/tmp/edoka_sb_resultat.txt", "Data Source=127.0.0.1,14330;Initial Catalog=EDOKA;User ID=edoka;Password=edoka"}, program.Fields)
    End Sub

    <Fact>
    Public Sub LoadShowsRecipientsAndDeletesTempFile()
        Start()
        Load("1")
        Assert.Empty(messages)
        Assert.Equal("4711:D1001 4712:D1002 4713:D1003", Recipients())
        Assert.False(File.Exists(Find(Of TextBox)("TextBox2").Text))
    End Sub

    <Fact>
    Public Sub CheckListsMissingDocuments()
        Start()
        Load("1")
        Click("Button2")
        Assert.Equal({"Folgende Dokumente sind nicht im EDOKA:" & vbCrLf & "4713: D1003"}, messages)
        Assert.Equal({"""Folgende Dokumente sind nicht im EDOKA:""", """4713: D1003"""}, File.ReadAllLines(Find(Of TextBox)("TextBox3").Text))
        messages.Clear()
        Load("2")
        Click("Button2")
        Assert.Equal({"Alle Dokumente im EDOKA vorhanden."}, messages)
    End Sub

    <Fact>
    Public Sub ErrorsAreReported()
        Start()
        ' Checking before any load must fail and produce exactly one message.
        Click("Button2")
        Assert.StartsWith("Bei der Prüfung ist ein Fehler aufgetreten:", messages.Single())
        messages.Clear()
        Load("99")
        ' First, because further messages may follow the load failure.
        Assert.Equal("Fehler beim Laden der Serienbriefdaten", messages.First())
        Assert.Equal("", Recipients())
    End Sub
End Class
