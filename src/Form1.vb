' Turns a folder of CV files into candidate records. Each file is sent to the CV-parsing service,
' the returned XML profile is read into a Candidate, and CreateCandidate inserts Contacts and
' Candidates rows unless a contact with the same email or mobile is found. After a successful
' insert, the file is saved through FileServer, attachment rows are written against the newest
' entry in Candidates, and the file is moved into one of three folders under My Documents. Run
' does the work either on a BackgroundWorker while the form is hidden or inline, and
' OnProcessComplete then quits Word, binds the grid and reports the counters. The counters, the
' Candidates list and the Word instance are shared form fields, so the steps depend on the order
' OnProcessCVs calls them.
Imports RSDatasave2
Imports RSFunctions2
Imports System.Text
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports Word2000 = Microsoft.Office.Interop.Word
Imports Excel2000 = Microsoft.Office.Interop.Excel
Imports System.ComponentModel
Imports DaxtraServices
Imports System.Xml.Linq

Public Class Form1

    ''' <summary>
    ''' Rows from the Services table for service type 22; only the first row is used to build the
    ''' parsing client.
    ''' </summary>
    Dim dtServices As DataTable
    ''' <summary>
    ''' Stays Nothing unless Form1_Load finds a recorded expiry date that has not passed and the
    ''' client constructor succeeds.
    ''' </summary>
    Dim CVX_Service As CVXtractorService = Nothing

    ''' <summary>
    ''' Running totals of created, duplicate and failed CVs for the closing message; they are reset
    ''' when Browse is clicked.
    ''' </summary>
    Dim count As Integer
    Dim duplicateCVs As Integer
    Dim failedCVs As Integer

    ''' <summary>
    ''' Declared without a type, so calls such as SaveToFileServer are bound at run time; Form1_Load
    ''' sets it to a DBFiles object.
    ''' </summary>
    Dim FileServer
    ''' <summary>
    ''' Month and year as six digits, fixed when the form is created; it names the subfolder for
    ''' every file saved and every attachment row written in this session.
    ''' </summary>
    Dim monthFolder As String = Date.Today.ToString("MMyyyy")
    ''' <summary>
    ''' A single Word instance, started on the first conversion and reused for every later CV until
    ''' OnProcessComplete quits it.
    ''' </summary>
    Dim winWord As Word2000.Application
    ''' <summary>
    ''' True while running as a background task; error message boxes are shown only when it is
    ''' False.
    ''' </summary>
    Dim backTask As Boolean = True
    Dim currentId As String = ""
    ''' <summary>
    ''' When True, CreateCandidate stores an empty Comments value instead of the summary and skills.
    ''' </summary>
    Dim isDalviZo As Boolean = False
    ''' <summary>
    ''' The CV folder and source read from TextBox1 and ComboBox1 when Run is pressed, so the
    ''' worker thread never reads the controls.
    ''' </summary>
    Dim cvFolder As String
    Dim cvSource As String

    '--- Structure to hold each unique candidate record created
    Dim Candidates As New List(Of Candidate)


    ''' <summary>
    ''' Checks the parsing service, builds the client, fills the CV-source list and creates the file
    ''' server object. An empty service query ends the load before any later setup; an expired date
    ''' only shows a message, and loading continues without a client.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '--- Ensure Daxtra CV Parsing service is available
        dtServices = RSObjectModel.Application.DataService.DataServer.SQLQuery("Select ConnectionString, LogonName, ExpiryDate From Services Where ServiceType=22")
        If dtServices.Rows.Count = 0 Then
            MessageBox.Show("You need to have the Daxtra CV Parsing service available to run this program")
            Exit Sub
        End If

        Try
            With dtServices.Rows(0)
                If (Not .IsNull("ExpiryDate")) Then
                    Dim ExpiryDate As Date = .Item("ExpiryDate")
                    If (ExpiryDate.Date < Date.Today) Then
                        MessageBox.Show("Daxtra CV parsing service has expired")
                        Exit Try
                    End If
                    CVX_Service = New CVXtractorService(.Item("ConnectionString").ToString, .Item("LogonName").ToString, False)
                End If
            End With
        Catch ex As Exception
            ' Any failure reading the row or constructing the client ends the load here, leaving
            ' the combo box empty and FileServer unset.
            MessageBox.Show("CV Parsing service not available - please check status")
            Exit Sub
        End Try


        '--- Load combobox with list of CV sources
        Dim dv As New DataView(RSObjectModel.Application.CustomTables.Tables("Types"))
        ' Type 7 rows are the CV sources, sorted by value; the chosen text is later written to
        ' ContactSource.
        dv.RowFilter = "TypeIdentifier = 7"
        dv.Sort = "TypeValue ASC"
        For Each row As DataRowView In dv
            ComboBox1.Items.Add(row("TypeValue").ToString)
        Next


        '--- File Server Object
        FileServer = New DBFiles


        '--- Need to know if DalviZo user
        Dim rows() As DataRow = RSObjectModel.Application.CustomTables.Tables("Services").Select("ServiceType=0")
        ' Only the first ServiceType 0 row is checked, and the prefix of its AuthorisationCode
        ' decides isDalviZo.
        If rows.Length > 0 AndAlso rows(0)("AuthorisationCode").ToString.StartsWith("084") Then
            isDalviZo = True
        End If

    End Sub

    ''' <summary>
    ''' Clears the counters and the result list, then lets the user pick the CV folder, starting in
    ''' My Documents. The chosen path goes into TextBox1, which Run reads. Cancelling keeps the
    ''' earlier path, but the counters are already cleared.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try
            ' Get the CVs from the selected CV folder and process
            count = 0
            duplicateCVs = 0
            failedCVs = 0
            Candidates.Clear()

            If FolderBrowserDialog1 Is Nothing Then
                FolderBrowserDialog1 = New FolderBrowserDialog
            End If

            FolderBrowserDialog1.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            FolderBrowserDialog1.Description = "Locate the CVs folder and Open"
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            TextBox1.Text = FolderBrowserDialog1.SelectedPath
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            FolderBrowserDialog1.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Checks that a folder with files is chosen, then runs OnProcessCVs followed by
    ''' OnProcessComplete, either on a BackgroundWorker or directly on the UI thread.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        If String.IsNullOrEmpty(TextBox1.Text) Then
            MessageBox.Show("Please select a folder containing CVs using the Browse button")
            Exit Sub
        End If

        '--- Get files from selected folder
        Dim dirInfo As New IO.DirectoryInfo(TextBox1.Text)
        ' GetFiles lists files only, so a folder holding nothing but subfolders counts as empty.
        If dirInfo.GetFiles().Count = 0 Then
            MessageBox.Show("There are no CVs in the folder")
            Exit Sub
        End If


        cvFolder = TextBox1.Text
        cvSource = ComboBox1.Text

        '--- Run as background process
        If CheckBox1.Checked Then
            backTask = True

            ' The worker is created on the UI thread, so RunWorkerCompleted is raised there, which
            ' lets OnProcessComplete show the form and bind the grid.
            Dim backgroundWorker As New BackgroundWorker
            backgroundWorker.WorkerReportsProgress = False
            backgroundWorker.WorkerSupportsCancellation = False

            '--- Web Service call is in background thread
            AddHandler backgroundWorker.DoWork, AddressOf OnProcessCVs

            '--- Save Changes is then done in UI thread
            AddHandler backgroundWorker.RunWorkerCompleted, AddressOf OnProcessComplete

            ' The form stays hidden for the whole run and is shown again by OnProcessComplete.
            Me.Hide()
            backgroundWorker.RunWorkerAsync()

        Else
            backTask = False
            ' Called directly with Nothing event arguments; neither handler reads its arguments.
            Call OnProcessCVs(Me, Nothing)
            Call OnProcessComplete(Me, Nothing)
            Me.Show()
        End If

    End Sub

    ''' <summary>
    ''' Sends each file in the folder to the parsing service in turn. A CV that yields a new
    ''' candidate is saved and attached, then moved to the processed folder. Duplicates, failed
    ''' inserts and unreadable profiles are moved inside ExtractCVData. Any exception for a file
    ''' counts as a failure and sends that file to the rejected folder, and the loop goes on to the
    ''' next file.
    ''' </summary>
    Private Sub OnProcessCVs(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        ' Process the CVs from the selected CV folder
        Dim dirInfo As New IO.DirectoryInfo(cvFolder)
        Dim fiArray As IO.FileInfo() = dirInfo.GetFiles

        ' Will need to know current CV being processed if error occurs
        Dim currentCVFile As String = Nothing

        Dim profile As String
        Dim cand As Candidate

        ' Save the Files so we can remove them later
        Dim cvFiles As New List(Of String)
        ' Paths are copied into a list before the loop because each handled file is moved out of
        ' the folder during it.
        For Each fileInfo As IO.FileInfo In fiArray
            cvFiles.Add(fileInfo.FullName)
        Next

        ' Process the CVS
        For Each cvFile As String In cvFiles
            Try
                ' Ensure File is not a directory
                If Not System.IO.File.Exists(cvFile) Then
                    Continue For
                End If

                ' Kept so the catch block knows which file to reject.
                currentCVFile = cvFile

                '--- Parse CV Profile
                profile = CVX_Service.ProcessCV(cvFile)

                ' Now extract out basic candidate details
                cand = ExtractCVData(profile, cvFile)

                ' Nothing means the CV was a duplicate or failed, and that path already counted
                ' it. Order matters below: the candidate must be in Candidates before CreateFiles,
                ' because CreateAttachment and ConvertToRTF take the ContactId from the last list
                ' entry.
                If cand IsNot Nothing Then

                    ' Add Candidate to the structure
                    Candidates.Add(cand)

                    ' Save a reference to file in FileServer
                    Call CreateFiles(cvFile)

                    ' Add CV to Processed folder
                    AddToProcessedFolder(cvFile)

                    currentCVFile = Nothing

                End If

            Catch ex As Exception

                '--- Trap error - can snag MessageBox if not running in the background
                If Not backTask Then
                    MessageBox.Show(ex.ToString)
                End If
                ' Errors from the service call and from malformed XML also land here, because
                ' ExtractCVData parses the profile outside its own Try.
                failedCVs += 1

                ' Move CV to the RejectedCVs Folder
                RejectedCV(currentCVFile)

            End Try
        Next


    End Sub

    ''' <summary>
    ''' Finishes a run in either mode: quits the shared Word instance, shows the form, binds
    ''' Candidates to the grid and reports the three counters.
    ''' </summary>
    Private Sub OnProcessComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        ' Close word if it was opened
        If winWord IsNot Nothing Then
            winWord.Quit()
            ' Reset to Nothing so the next run's ConvertToRTF starts a new Word instance.
            winWord = Nothing
        End If

        '--- Show form in main thread
        Me.Show()

        ' Need to bind Structure to Grid
        With Me.BindingSource1
            .DataSource = Candidates
        End With

        With Me.DataGridView1
            .DataSource = BindingSource1
            .ReadOnly = True
            .AllowUserToDeleteRows = False
            .AllowUserToAddRows = False
            ' DisplayName is a property of Candidate, so the bound grid has a column of that name;
            ' it is moved to the first position.
            .Columns("DisplayName").DisplayIndex = 0
            .Show()
        End With

        MessageBox.Show(count.ToString & " Candidate records were created, " & _
                        duplicateCVs.ToString & " duplicates, " & failedCVs.ToString & " failed to extract from CV")

    End Sub

#Region "Move file"

    ''' <summary>
    ''' Moves a processed CV to My Documents\CandidatesCreatedCVs, creating the folder if needed. If
    ''' a file of the same name is already there, the move is skipped and the file stays where it
    ''' was. Any IO error is swallowed, so the run never stops here.
    ''' </summary>
    Private Sub AddToProcessedFolder(ByVal cvFile As String)

        Try
            Dim docPath As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "CandidatesCreatedCVs") & Path.DirectorySeparatorChar
            If Not Directory.Exists(docPath) Then
                Directory.CreateDirectory(docPath)
            End If
            If Not File.Exists(docPath & Path.GetFileName(cvFile)) Then
                File.Move(cvFile, docPath & Path.GetFileName(cvFile))
            End If
        Catch ex As Exception
            '--- Do nothing intentionally
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as AddToProcessedFolder, using My Documents\RejectedCVs.
    ''' </summary>
    Private Sub RejectedCV(ByVal cvFile As String)

        Try
            Dim docPath As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "RejectedCVs") & Path.DirectorySeparatorChar
            If Not Directory.Exists(docPath) Then
                Directory.CreateDirectory(docPath)
            End If
            If Not File.Exists(docPath & Path.GetFileName(cvFile)) Then
                File.Move(cvFile, docPath & Path.GetFileName(cvFile))
            End If
        Catch ex As Exception
            '--- Do nothing intentionally
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as AddToProcessedFolder, using My Documents\DuplicateCVs.
    ''' </summary>
    Private Sub AddToDuplicatesFolder(ByVal cvFile As String)

        Try
            Dim docPath As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "DuplicateCVs") & Path.DirectorySeparatorChar
            If Not Directory.Exists(docPath) Then
                Directory.CreateDirectory(docPath)
            End If
            If Not File.Exists(docPath & Path.GetFileName(cvFile)) Then
                File.Move(cvFile, docPath & Path.GetFileName(cvFile))
            End If
        Catch ex As Exception
            '--- Do nothing intentionally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reads the XML profile into a Candidate, then calls CreateCandidate and turns its result into
    ''' a counter change, a folder move and a return value: the Candidate only for a new insert,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function ExtractCVData(ByVal profile As String, ByVal cvFile As String) As Candidate

        ' Parse CV
        Dim cand As Candidate = Nothing
        Dim doc As XDocument = XDocument.Parse(profile)

        ' Getting the PersonName details
        Try
            currentId = ""
            ' Only the first PersonName element is used, and missing parts get the placeholders
            ' FirstName, LastName and DisplayName. With no PersonName at all, cand is Nothing and
            ' the next assignment throws, which the catch counts as a failure.
            cand = (From item In doc.Descendants("PersonName") Select New Candidate With {.FirstName = If(item.Element("GivenName") IsNot Nothing, item.Element("GivenName").Value, "FirstName"), .LastName = If(item.Element("FamilyName") IsNot Nothing, item.Element("FamilyName").Value, "LastName"), .DisplayName = If(item.Element("FormattedName") IsNot Nothing, item.Element("FormattedName").Value, "DisplayName")}).ElementAtOrDefault(0)
            Dim elements = (From item In doc.Descendants("ExecutiveSummary") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    ' Every ExecutiveSummary is assigned in turn, so the last one becomes Notes.
                    cand.Notes = element.Value
                Next
            End If

            elements = (From item In doc.Descendants("ContactInfo") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements.Descendants("Mobile")
                    For Each number In element.Elements("SubscriberNumber")
                        ' Exit For leaves only the inner loop, so each Mobile element overwrites
                        ' the previous one and the first number of the last Mobile wins. Example:
                        ' 7700900123 becomes 07700900123.
                        cand.MobileTel = "0" & number.Value    'Add in the mobile number prefix of zero
                        Exit For
                    Next
                Next
            End If

            elements = (From item In doc.Descendants("Telephone") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    For Each number In element.Elements("SubscriberNumber")
                        ' Same pattern as the mobile number: the last Telephone's first
                        ' SubscriberNumber becomes HomeTel, with no prefix added.
                        cand.HomeTel = number.Value
                        Exit For
                    Next
                Next
            End If

            elements = (From item In doc.Descendants("AddressLine") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    ' For each address field from here on, the first matching element anywhere in
                    ' the profile is taken.
                    cand.AddressLine1 = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("CountryCode") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    cand.Country = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("Municipality") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    cand.City = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("Region") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    cand.County = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("PostalCode") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    cand.Postcode = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("ContactInfo") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements.Descendants("InternetEmailAddress")
                    ' Email is searched only under ContactInfo, and the first match wins.
                    cand.Email = element.Value
                    Exit For
                Next
            End If

            elements = (From item In doc.Descendants("Competency") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    ' Each Competency must carry a name attribute; one without it throws, and the
                    ' whole CV fails.
                    cand.Skills.Add(element.Attribute("name").Value)
                Next
            End If

            elements = (From item In doc.Descendants("Title") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    ' Once JobTitle holds a non-empty value, later Titles are ignored; OrgName
                    ' fills Company by the same rule.
                    If String.IsNullOrEmpty(cand.JobTitle) Then
                        cand.JobTitle = element.Value
                    End If
                Next
            End If

            elements = (From item In doc.Descendants("OrgName") Select item)
            If elements.Any Then
                ' Getting some contact details
                For Each element In elements
                    If String.IsNullOrEmpty(cand.Company) Then
                        cand.Company = element.Value
                    End If
                Next
            End If

        Catch ex As Exception

            If Not backTask Then
                MessageBox.Show(ex.ToString)
            End If
            failedCVs += 1
            ' Returns before CreateCandidate, so nothing is written for this CV; the file goes to
            ' the rejected folder like any other failure.
            RejectedCV(cvFile)
            Return Nothing
        End Try

        ' Create the Candidate record
        Dim result As Integer = CreateCandidate(cand)
        ' CreateCandidate returns -1 on error, 0 on a new insert and 1 on a duplicate.
        Select Case result
            Case Is = -1
                ' Failed to create Candidate record - error condition
                failedCVs += 1
                RejectedCV(cvFile)
                Return Nothing
            Case Is = 0
                ' Success condition
                count += 1
                Return cand
            Case Is = 1
                ' Duplicate record - don't process
                duplicateCVs += 1
                AddToDuplicatesFolder(cvFile)
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Looks for an existing contact and, if none is found, inserts a Contacts row and then a
    ''' Candidates row with the same new ContactId. Returns 1 for a duplicate, 0 when both inserts
    ''' succeed, and -1 when either insert reports failure or anything throws.
    ''' </summary>
    Private Function CreateCandidate(ByVal cand As Candidate) As Integer

        ' If we already have same email address or same Mobile Number - don't save as candidate
        Dim checkEmail As String = "Select DisplayName From Contacts Where Email = '{0}'"
        ' Matches any stored MobileTel that contains the six characters from CleanMobileNumber.
        Dim checkTel As String = "Select DisplayName From Contacts Where MobileTel Like '%{0}%'"
        Dim dt As DataTable = Nothing
        Try
            ' The mobile is checked only when the email is empty; a CV whose email is new is
            ' inserted whatever its mobile.
            If Not String.IsNullOrEmpty(cand.Email) Then
                ' Quotes are doubled so each value stays inside its SQL string literal; the same
                ' is done for every text value below.
                dt = RSObjectModel.Application.DataService.DataServer.SQLQuery(String.Format(checkEmail, cand.Email.Trim.Replace("'", "''")))
                If dt.Rows.Count > 0 Then
                    ' Candidate already exists so jump to next record - no error condition
                    Return 1
                End If
            ElseIf Not String.IsNullOrEmpty(cand.MobileTel) Then
                dt = RSObjectModel.Application.DataService.DataServer.SQLQuery(String.Format(checkTel, CleanMobileNumber(cand.MobileTel.Trim).Replace("'", "''")))
                If dt.Rows.Count > 0 Then
                    ' Candidate already exists so jump to next record - no error condition
                    Return 1
                End If
            End If

            If dt IsNot Nothing Then
                dt.Dispose()
            End If

            Dim sql As New StringBuilder
            With sql

                ' Insert into the Contacts table 
                .Append("Insert Into Contacts (")
                .Append("ContactId, Descriptor, Type, Username, FirstName, LastName, DisplayName, JobTitle, Company,Address1,City, County, Country, Postcode, MobileTel, HomeTel, Email, RegDate, HasSkills, Comments, ContactSource)")
                ' Placeholders 0 to 17 are filled in this order by String.Format below; Descriptor
                ' 2, Type Candidate and HasSkills false are fixed.
                .Append("Values (N'{0}',2,N'Candidate',N'{1}',N'{2}',N'{3}',N'{4}',N'{5}',N'{6}',N'{7}',N'{8}',N'{9}',N'{10}',N'{11}',N'{12}',N'{13}',N'{14}','{15}','false',N'{16}', N'{17}')")

            End With

            ' If dalvizo have to strip out comments
            Dim summaryHighlights As String
            If isDalviZo Then
                summaryHighlights = ""
            Else
                Dim com As New StringBuilder
                ' Comments holds the summary, a blank line, then one skill per line.
                com.Append(cand.Notes.ToString)
                com.Append(Environment.NewLine)
                com.Append(Environment.NewLine)

                ' Append Skills into comments
                For Each skill As String In cand.Skills
                    com.Append(skill + Environment.NewLine)
                Next

                summaryHighlights = com.ToString
            End If

            ' A new key from the factory; it is reused for the Candidates row and, through the
            ' Candidates list, for every attachment of this CV.
            cand.ContactId = RSObjectModel.Application.Factory.GetStringkey
            currentId = cand.ContactId

            ' StringLimit cuts the comments to their first 3500 characters before single quotes are
            ' doubled, so the cut never splits a doubled quote and the SQL insert works.
            Dim insertContact As String = String.Format(sql.ToString, _
                                                        cand.ContactId, _
                                                        RSObjectModel.Application.LoginName, _
                                                        cand.FirstName.ToString.Replace("'", "''"), _
                                                        cand.LastName.ToString.Replace("'", "''"), _
                                                        cand.DisplayName.ToString.Replace("'", "''"), _
                                                        cand.JobTitle.ToString.Replace("'", "''"), _
                                                        cand.Company.ToString.Replace("'", "''"), _
                                                        cand.AddressLine1.ToString.Replace("'", "''"), _
                                                        cand.City.ToString.Replace("'", "''"), _
                                                        cand.County.ToString.Replace("'", "''"), _
                                                        cand.Country.ToString.Replace("'", "''"), _
                                                        cand.Postcode.ToString.Replace("'", "''"), _
                                                        cand.MobileTel.ToString.Replace("'", "''"), _
                                                        cand.HomeTel.ToString.Replace("'", "''"), _
                                                        cand.Email.ToString.Replace("'", "''"), _
                                                        DateTime.Now.ToString("yyyy-MM-dd"),
                                                        StringLimit(summaryHighlights, 3500).Replace("'", "''"), _
                                                        cvSource.Trim.Replace("'", "''"))
            ' The Candidates row is inserted only after the Contacts insert reports success.
            If RSObjectModel.Application.DataService.Datasave.SQLNonQuery(insertContact) Then

                Dim sqlCan As String = "Insert Into Candidates (ContactId, Descriptor, Placed, CurrentSalary) Values (N'{0}',2, 'false',0)"
                Dim insertCandidate As String = String.Format(sqlCan, cand.ContactId)
                If RSObjectModel.Application.DataService.Datasave.SQLNonQuery(insertCandidate) Then

                    ' Success condition
                    Return 0

                Else
                    cand = Nothing
                    ' Error condition
                    Return -1
                End If

            Else
                cand = Nothing
                ' Error condition
                Return -1
            End If

        Catch ex As Exception
            '--- Trap error - can snag MessageBox if not running in the background
            If Not backTask Then
                MessageBox.Show(ex.ToString)
            End If
            ' Error Condition
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Removes spaces and keeps the last six characters for the LIKE match. Example: 07700 900123
    ''' becomes 07700900123, then 900123. Values of six characters or fewer are returned whole, and
    ''' null or empty is returned unchanged.
    ''' </summary>
    Private Function CleanMobileNumber(ByVal mob As String) As String

        If String.IsNullOrEmpty(mob) Then
            Return mob
        End If

        Dim cleanMob As String = mob.Replace(" ", "")
        If cleanMob.Length <= 6 Then Return cleanMob

        Return cleanMob.Substring(cleanMob.Length - 6, 6)

    End Function


    ''' <summary>
    ''' Returns str cut to at most len characters; with no return type declared, it returns Object.
    ''' </summary>
    Private Function StringLimit(ByVal str As String, ByVal len As Integer)
        If str.Length <= len Then
            Return str
        Else
            Return str.Substring(0, len)
        End If
    End Function

    ''' <summary>
    ''' Saves the CV through FileServer and writes attachment rows chosen by extension, all under
    ''' month paths such as CVDatabase\MMyyyy\cv.docx.
    ''' </summary>
    Private Sub CreateFiles(ByVal cvFile As String)
        ' Save original CV to File Server
        Dim fsPath As String = "CVDatabase\" & Me.monthFolder & "\" & Path.GetFileName(cvFile)
        ' Every extension gets this CVDatabase copy; extensions not listed below get nothing else,
        ' not even an attachment row.
        FileServer.SaveToFileServer(cvFile, fsPath)

        Dim ext As String = IO.Path.GetExtension(cvFile).ToLower
        Select Case ext
            ' An RTF CV needs no conversion, so it is saved to CVSummaries too and attached twice,
            ' as types 4 and 2.
            Case ".rtf"

                ' Save CV as RTF to File Server
                fsPath = "CVSummaries\" & Me.monthFolder & "\" & Path.GetFileName(cvFile)
                FileServer.SaveToFileServer(cvFile, fsPath)

                ' Create Attachment legal copy (Only for RTF CVs)
                CreateAttachment(cvFile, "CVSummaries", 4)
                CreateAttachment(cvFile, "CVDatabase", 2)

            ' These formats are attached as type 2, then converted through Word so that an RTF
            ' copy exists in CVSummaries.
            Case ".txt", ".htm", ".tmp", ".doc", ".docx"

                ' Create Attachment
                CreateAttachment(cvFile, "CVDatabase", 2)

                ' Convert File to RTF and Create Attachment
                ConvertToRTF(cvFile)

            ' PDFs are saved to both folders without conversion and attached as types 19 and 63.
            Case ".pdf"

                ' Save CV to File Server
                fsPath = "CVSummaries\" & Me.monthFolder & "\" & Path.GetFileName(cvFile)
                FileServer.SaveToFileServer(cvFile, fsPath)

                CreateAttachment(cvFile, "CVDatabase", 19)
                CreateAttachment(cvFile, "CVSummaries", 63)

        End Select
    End Sub

    ''' <summary>
    ''' Uses Word to save the CV as ContactId.rtf in the temp folder, then saves that file to
    ''' CVSummaries and attaches it as type 4. Any Word error ends the method with no attachment.
    ''' </summary>
    Private Sub ConvertToRTF(ByVal cvfile)

        Dim folder As String
        Dim newFile As String

        '--- Convert to RTF
        Dim contactId As String = Candidates(Candidates.Count - 1).ContactId
        ' Naming the RTF after the newest candidate's ContactId keeps temp files from different
        ' CVs apart.
        newFile = System.IO.Path.GetTempPath & contactId & ".rtf"

        If winWord Is Nothing Then
            winWord = New Word2000.Application
        End If

        Dim document As Word2000.Document = Nothing
        Try

            document = winWord.Documents.Open(cvfile, ReadOnly:=True)
            ' Password-protected documents are not saved as RTF.
            If Not winWord.ActiveDocument.HasPassword Then
                winWord.ActiveDocument.SaveAs(FileName:=newFile, FileFormat:=Word2000.WdSaveFormat.wdFormatRTF)

                ' Marking Normal as saved stops Word asking to save the template when it quits.
                winWord.NormalTemplate.Saved = True
            End If
            ' Closed whether or not it was saved, so no document stays open in the shared Word.
            winWord.ActiveDocument.Close()


        Catch ex As Exception
            '--- Close a document that opened, then end with no attachment
            If document IsNot Nothing Then document.Close()
            Exit Sub
        End Try


        ' Save CV as an RTF in the CVSummaries Bucket
        folder = "CVSummaries\" & Me.monthFolder & "\" & Path.GetFileName(newFile)
        FileServer.SaveToFileServer(newFile, folder)

        ' Create Attachment
        CreateAttachment(newFile, "CVSummaries", 4)

    End Sub

    ''' <summary>
    ''' Inserts one Attachments row for the newest entry in Candidates. Ref holds
    ''' folder\MMyyyy\filename and Folder holds only the month folder. For example, CVSummaries and
    ''' C:\Temp\abc.rtf give Ref CVSummaries\MMyyyy\abc.rtf and Filename abc.rtf. attachType fills
    ''' placeholder 6 unquoted, as a number.
    ''' </summary>
    Private Sub CreateAttachment(ByVal fileName As String, ByVal folder As String, ByVal attachType As Integer)

        ' Folder in which CV are saved in the Database
        Dim subfolder As String = folder & "\" & Me.monthFolder
        Dim filePath As String = subfolder & "\" & Path.GetFileName(fileName)

        ' Add in some default attachments
        Dim sqlInsert As New StringBuilder
        With sqlInsert
            .Append("Insert Into Attachments (")
            .Append("AttachmentId, Id, Type, AttachmentType, Ref, Folder, Filename, DateAttached)")
            .Append("Values (N'{0}',N'{1}',0,{6},N'{2}',N'{3}',N'{4}',N'{5}')")
        End With
        ' Candidates must already hold this CV's candidate as its last item; an empty list throws
        ' here.
        Dim insSQL As String = String.Format(sqlInsert.ToString, RSObjectModel.Application.Factory.GetStringKey, Candidates(Candidates.Count - 1).ContactId, filePath.Replace("'", "''"), monthFolder, Path.GetFileName(fileName).Replace("'", "''"), DateTime.Now.ToString("yyyy-MM-dd"), attachType.ToString)
        RSObjectModel.Application.DataService.Datasave.SQLNonQuery(insSQL)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the selected candidate, using the grid row index as the index into Candidates, the
    ''' list the grid is bound to.
    ''' </summary>
    Private Sub DataGridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DoubleClick
        If DataGridView1.SelectedRows.Count <> 0 Then
            Dim currentRow As Integer = DataGridView1.SelectedRows(0).Index
            RSObjectModel.Application.Factory.ShowContact(Candidates(currentRow).ContactId, Candidates(currentRow).DisplayName, 2)
        End If
    End Sub

End Class
