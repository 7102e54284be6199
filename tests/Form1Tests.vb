' Runs Form1 end to end through Harness: each test writes CV files into a temporary folder, shows
' the form, invokes its private handlers by name and then checks the recorded dialog texts, the
' database rows and where each CV file ended up under My Documents. The CVs are read by the stub
' parser, so whether a file counts as a created candidate, a duplicate or a failure follows from
' that parser's plain rules.
Imports CreateCandidatesFromCVs
Imports H = CreateCandidatesFromCVs.Tests.Harness

''' <summary>One test a job of Form1, then the Comments rules that Run rests on.</summary>
Public Class Form1Tests
    ''' <summary>
    ''' Month then four-digit year of today, the subfolder name under which the file-server copies
    ''' of the CV and its summary are expected.
    ''' </summary>
    Private Shared ReadOnly Month As String = Date.Today.ToString("MMyyyy")

    <Fact>
    Public Sub Start_FillsSourcesWithValidService_AndStopsWhenMissingOrExpired()
        Using h As New H()
            h.Load()
            ' The five sources must arrive in alphabetical order, not just as the same set.
            Assert.Equal({"Agency", "Job Board", "LinkedIn", "Referral", "Website"}, h.Control(Of ComboBox)("ComboBox1").Items.Cast(Of String))
            Assert.NotNull(h.Field("CVX_Service"))
            Assert.NotNull(h.Field("FileServer"))
        End Using
        ' With no Services row, loading reports the missing service and leaves the source list
        ' empty.
        Using h As New H(withService:=False)
            h.Load()
            Assert.Contains("You need to have the Daxtra CV Parsing service available to run this program", h.Messages)
            Assert.Empty(h.Control(Of ComboBox)("ComboBox1").Items)
        End Using
        ' An expiry date in the past is reported, and the parser client field stays Nothing.
        Using h As New H(expiry:="2000-01-01")
            h.Load()
            Assert.Contains("Daxtra CV parsing service has expired", h.Messages)
            Assert.Null(h.Field("CVX_Service"))
        End Using
    End Sub

    <Fact>
    Public Sub Browse_ClearsCountersAndResults()
        Using h As New H()
            h.Load()
            ' count is private, so reflection sets it to a non-zero value that Browse must reset.
            GetType(Form1).GetField("count", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(h.Form, 3)
            CType(h.Field("Candidates"), List(Of Candidate)).Add(New Candidate)
            h.Click("Button1_Click")
            Assert.Equal(0, h.Field("count"))
            Assert.Empty(CType(h.Field("Candidates"), List(Of Candidate)))
        End Using
    End Sub

    <Fact>
    Public Sub RunInline_CreatesNewCandidate_AndSortsDuplicatesAndFailures()
        Using h As New H()
            ' Existing contact whose e-mail matches the second CV, which makes that CV a
            ' duplicate.
            H.Exec("Insert Into Contacts (ContactId, DisplayName, Email, MobileTel) Values ('k1', 'Known', 'bob@known.com', '07999123456')")
            h.AddCV("ann.txt", "Ann O'Neil" & vbLf & "Email: ann@example.com" & vbLf & "Mobile: 07700 900111" & vbLf & "Skills: VB.NET, SQL")
            h.AddCV("bob.htm", "<html><body><p>Bob Smith</p><p>bob@known.com</p></body></html>")
            h.AddCV("carl.rtf", "{\rtf1\ansi Carl Jones\par Mobile: 07888 123456\par}")
            ' The digits in these first lines stop the stub's name pattern from matching, so
            ' neither profile has a name and both are rejected, even the one with an e-mail
            ' address.
            h.AddCV("noname.txt", "Curriculum vitae 2024" & vbLf & "nothing else")
            h.AddCV("noname2.txt", "Curriculum vitae 2024" & vbLf & "Email: nobody@example.com")
            h.Load()
            h.Control(Of ComboBox)("ComboBox1").Text = "Referral"
            h.Run(background:=False)

            ' Worked count for the five files: one created, the matching e-mail and the RTF file
            ' as duplicates, and the two nameless files as failures.
            Assert.Equal("1 Candidate records were created, 2 duplicates, 2 failed to extract from CV", h.Messages.Last)
            Dim ann = H.Query("Select * From Contacts Where Email = 'ann@example.com'").Rows(0)
            ' The stub's profile holds the mobile as 7700900111, yet the row must keep the leading
            ' zero, and the apostrophe in the surname must survive the insert.
            Assert.Equal({"Ann", "O'Neil", "07700900111", "Referral"}, {ann("FirstName"), ann("LastName"), ann("MobileTel"), ann("ContactSource")})
            Dim id = ann("ContactId").ToString
            Assert.Equal(1, H.Query("Select * From Candidates Where ContactId = '" & id & "'").Rows.Count)
            Assert.Equal({2, 4}, H.Query("Select AttachmentType From Attachments Where Id = '" & id & "' Order By AttachmentType").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
            ' The CV is copied to the file server under the month folder and also moved to
            ' CandidatesCreatedCVs, and its RTF summary, named by the new ContactId, holds the
            ' full name.
            Assert.True(H.Moved(Path.Combine("FileServer", "CVDatabase", Month), "ann.txt"))
            Assert.Contains("Ann O'Neil", File.ReadAllText(Path.Combine(H.Docs, "FileServer", "CVSummaries", Month, id & ".rtf")))
            Assert.True(H.Moved("CandidatesCreatedCVs", "ann.txt"))
            Assert.True(H.Moved("DuplicateCVs", "bob.htm") AndAlso H.Moved("DuplicateCVs", "carl.rtf"))
            Assert.True(H.Moved("RejectedCVs", "noname.txt") AndAlso H.Moved("RejectedCVs", "noname2.txt"))
            Dim grid = h.Control(Of DataGridView)("DataGridView1")
            Assert.Equal(1, grid.Rows.Count)
            Assert.Equal("Ann O'Neil", grid.Rows(0).Cells("DisplayName").Value)
        End Using
    End Sub

    <Fact>
    Public Sub RunInBackground_CreatesCandidate_AndShowsFormAgain()
        Using h As New H()
            ' The name is in an h1 heading, which the stub's HTML reader ends with a line break,
            ' so it becomes the first line and is read as the name.
            h.AddCV("dora.htm", "<html><body><h1>Dora Lee</h1><p>Email: dora@example.com</p></body></html>")
            h.Load()
            h.Run(background:=True)
            Assert.Equal("1 Candidate records were created, 0 duplicates, 0 failed to extract from CV", h.Messages.Last)
            Assert.True(h.Form.Visible)
            Assert.Equal("Dora Lee", H.Query("Select DisplayName From Contacts Where Email = 'dora@example.com'").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Run_WithoutPathOrCVs_ProcessesNothing()
        Using h As New H()
            h.Load()
            ' The first click has an empty path and the second has the empty temporary folder;
            ' exactly these two messages must appear, in this order.
            h.Click("Button4_Click")
            h.Control(Of TextBox)("TextBox1").Text = h.Folder
            h.Click("Button4_Click")
            Assert.Equal({"Please select a folder containing CVs using the Browse button", "There are no CVs in the folder"}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClick_OpensTheSelectedCandidate()
        Using h As New H()
            h.AddCV("a.txt", "Amy Adams" & vbLf & "amy@example.com")
            h.AddCV("b.txt", "Ben Brown" & vbLf & "ben@example.com")
            h.Load()
            h.Run(background:=False)
            Dim grid = h.Control(Of DataGridView)("DataGridView1")
            grid.Rows(1).Selected = True
            h.Click("DataGridView1_DoubleClick")
            Dim chosen = CType(h.Field("Candidates"), List(Of Candidate))(1)
            ' The stub's contact window carries the ContactId in its Tag, which also keeps Harness
            ' from closing it.
            Dim window = Application.OpenForms.Cast(Of Form).Single(Function(f) chosen.ContactId.Equals(f.Tag))
            Assert.Equal(chosen.DisplayName, window.Text)
            Assert.Contains(chosen.Email, window.Controls(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Close_ClosesTheForm()
        Using h As New H()
            h.Load()
            h.Click("Button2_Click")
            Assert.True(h.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Comments_AreEmptyForDalviZo_AndCutAt3500()
        ' 3499 characters, an apostrophe, then 600 more: the expected value keeps exactly the
        ' first 3500 characters, ending on the quote.
        Dim summary = "Summary: " & New String("x"c, 3499) & "'" & New String("x"c, 600)
        Using h As New H()
            ' While this Services row exists, the summary is left out and Comments is stored as an
            ' empty string.
            H.Exec("Insert Into Services (ServiceType, AuthorisationCode) Values (0, '084123')")
            h.AddCV("eve.txt", "Eve Ray" & vbLf & "eve@example.com" & vbLf & summary)
            h.Load()
            h.Run(background:=False)
            Assert.Equal("", H.Query("Select Comments From Contacts").Rows(0)(0))
        End Using
        Using h As New H()
            h.AddCV("eve.txt", "Eve Ray" & vbLf & "eve@example.com" & vbLf & summary)
            h.Load()
            h.Run(background:=False)
            Assert.Equal(New String("x"c, 3499) & "'", H.Query("Select Comments From Contacts").Rows(0)(0))
        End Using
    End Sub
End Class
