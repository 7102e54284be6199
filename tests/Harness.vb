' Gives each test emptied tables and output folders under My Documents, hosts one Form1 and
' reaches its private fields and handlers through reflection. A Forms timer closes other open
' windows every 50 ms and records message-box texts in Messages, so modal prompts never block a
' test. Run presses Run and pumps messages until the closing report appears, and Dispose must
' follow each test.
Imports System.Reflection
Imports System.Threading
Imports CreateCandidatesFromCVs
Imports RSDatasave2

''' <summary>Drives Form1 as the program joins it: a fresh test database, dialogs closed and recorded.</summary>
Public Class Harness
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Form As New Form1
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' As a Forms timer it ticks on the thread that pumps messages, including inside a modal
    ''' dialog's own loop, which is how a blocking prompt gets closed.
    ''' </summary>
    Private ReadOnly closer As New Windows.Forms.Timer With {.Interval = 50}
    Public Shared ReadOnly Docs As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

    Public Shared Sub Exec(ByVal sql As String)
        Assert.True(RSObjectModel.Application.DataService.Datasave.SQLNonQuery(sql), sql)
    End Sub

    Public Shared Function Query(ByVal sql As String) As DataTable
        Return RSObjectModel.Application.DataService.DataServer.SQLQuery(sql)
    End Function

    Public Sub New(Optional ByVal expiry As String = "2099-01-01", Optional ByVal withService As Boolean = True)
        ' Work that other threads post through SynchronizationContext then comes back to this
        ' thread, where Run's DoEvents loop runs it.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Exec("Delete From Attachments; Delete From Candidates; Delete From Contacts; Delete From Services")
        If withService Then Exec("Insert Into Services (ServiceType, ConnectionString, LogonName, ExpiryDate) Values (22, 'local', 'tester', '" & expiry & "')")
        ' Output folders from earlier tests are removed, so Moved only finds files that this test
        ' produced.
        For Each subfolder In {"CandidatesCreatedCVs", "DuplicateCVs", "RejectedCVs", "FileServer"}
            If Directory.Exists(Path.Combine(Docs, subfolder)) Then Directory.Delete(Path.Combine(Docs, subfolder), True)
        Next
        Directory.CreateDirectory(Folder)
        AddHandler closer.Tick, AddressOf CloseDialogs
        closer.Start()
    End Sub

    ''' <summary>Closes every open message box or dialog, keeping the message boxes' text.</summary>
    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList
            ' The form under test and any window with a Tag, such as the stub's contact windows,
            ' are left open.
            If open Is Form OrElse open.Tag IsNot Nothing Then Continue For
            ' Only message-box windows have the private msgbox_text field; other dialogs are
            ' closed without being recorded.
            Dim text = open.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then Messages.Add(text.GetValue(open).ToString)
            open.Close()
        Next
    End Sub

    Public Sub Load()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Function Field(ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Public Sub Click(ByVal handler As String)
        GetType(Form1).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form, EventArgs.Empty})
    End Sub

    Public Function Control(Of T As Control)(ByVal name As String) As T
        ' Only the form's direct child controls are searched; an unknown name gives Nothing.
        Return CType(Form.Controls(name), T)
    End Function

    Public Sub AddCV(ByVal name As String, ByVal text As String)
        File.WriteAllText(Path.Combine(Folder, name), text)
    End Sub

    ''' <summary>Presses Run on the folder and waits until the closing report is shown.</summary>
    Public Sub Run(ByVal background As Boolean)
        Control(Of TextBox)("TextBox1").Text = Folder
        Control(Of CheckBox)("CheckBox1").Checked = background
        Click("Button4_Click")
        ' Waits at most 60 seconds; on timeout it returns quietly, and the test's own assertions
        ' then fail.
        Dim until = DateTime.Now.AddSeconds(60)
        Do Until Messages.Any(Function(m) m.Contains("Candidate records were created")) OrElse DateTime.Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Public Shared Function Moved(ByVal folder As String, ByVal file As String) As Boolean
        Return IO.File.Exists(Path.Combine(Docs, folder, file))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped first so it cannot touch windows while they are being closed here.
        closer.Stop()
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList
            open.Close()
        Next
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
