' Stand-in for the CV-parsing service client (CVXtractorService): the parsing server can't be had,
' so ProcessCV reads the CV file's own text here and builds the XML profile from it by plain rules:
' the first line is the name, e-mail and phone numbers are found by pattern, and labelled lines
' such as "Skills:" or "Address:" give the rest.
Imports System.IO.Compression
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace DaxtraServices

    Public Class CVXtractorService

        Public Sub New(ByVal connectionString As String, ByVal logonName As String, ByVal flag As Boolean)
        End Sub

        Public Function ProcessCV(ByVal cvFile As String) As String
            Dim lines = ReadText(cvFile).Split(ControlChars.Lf).Select(Function(l) l.Trim).Where(Function(l) l <> "").ToList
            Dim text = String.Join(vbLf, lines)

            Dim contact As New XElement("ContactInfo")
            If lines.Count > 0 AndAlso Regex.IsMatch(lines(0), "^[\p{L}'\-\.]+( [\p{L}'\-\.]+){1,3}$") Then
                Dim words = lines(0).Split(" "c)
                contact.Add(New XElement("PersonName", New XElement("FormattedName", lines(0)),
                    New XElement("GivenName", words(0)), New XElement("FamilyName", words(words.Length - 1))))
            End If
            Dim method As New XElement("ContactMethod")
            Dim mobile = Labelled(lines, "Mobile", "Mob", "Cell")
            If mobile = "" Then mobile = Regex.Match(text, "(\+44\s?|\b0)7\d{3}\s?\d{3}\s?\d{3}\b").Value
            If mobile <> "" Then method.Add(New XElement("Mobile", New XElement("SubscriberNumber", NationalNumber(mobile))))
            Dim phone = Labelled(lines, "Telephone", "Tel", "Phone", "Home")
            If phone <> "" Then method.Add(New XElement("Telephone", New XElement("SubscriberNumber", phone)))
            Dim email = Regex.Match(text, "[\w.+\-']+@[\w\-]+(\.[\w\-]+)+").Value
            If email <> "" Then method.Add(New XElement("InternetEmailAddress", email))
            Dim address As New XElement("PostalAddress")
            AddIf(address, "CountryCode", Labelled(lines, "Country"))
            AddIf(address, "PostalCode", Labelled(lines, "Postcode", "Post code", "Postal code", "Zip"))
            AddIf(address, "Region", Labelled(lines, "County", "Region", "State"))
            AddIf(address, "Municipality", Labelled(lines, "City", "Town"))
            AddIf(address, "AddressLine", Labelled(lines, "Address"))
            method.Add(address)
            contact.Add(method)

            Dim profile As New XElement("Resume", contact)
            AddIf(profile, "ExecutiveSummary", Labelled(lines, "Summary", "Profile"))
            Dim skills As New XElement("Qualifications")
            For Each skill In Labelled(lines, "Skills").Split(","c, ";"c).Select(Function(s) s.Trim).Where(Function(s) s <> "")
                skills.Add(New XElement("Competency", New XAttribute("name", skill)))
            Next
            profile.Add(skills)
            Dim position As New XElement("PositionHistory")
            AddIf(position, "Title", Labelled(lines, "Job Title", "Title", "Position"))
            AddIf(position, "OrgName", Labelled(lines, "Company", "Employer"))
            profile.Add(position)
            Return profile.ToString
        End Function

        ''' <summary>The rest of the first line that starts with one of the labels and a colon.</summary>
        Private Shared Function Labelled(ByVal lines As List(Of String), ByVal ParamArray names() As String) As String
            For Each line In lines
                Dim m = Regex.Match(line, "^(" & String.Join("|", names) & ")\s*:\s*(.*)$", RegexOptions.IgnoreCase)
                If m.Success Then Return m.Groups(2).Value.Trim
            Next
            Return ""
        End Function

        Private Shared Sub AddIf(ByVal parent As XElement, ByVal name As String, ByVal value As String)
            If value <> "" Then parent.Add(New XElement(name, value))
        End Sub

        ''' <summary>Digits only, without country code or leading zero: +44 7700 900123 gives 7700900123.</summary>
        Private Shared Function NationalNumber(ByVal number As String) As String
            Dim digits = Regex.Replace(number, "\D", "")
            If number.TrimStart.StartsWith("+44") Then digits = digits.Substring(2)
            Return digits.TrimStart("0"c)
        End Function

        ''' <summary>The text of a .txt/.tmp, .htm/.html, .rtf or .docx file, one line per paragraph.</summary>
        Friend Shared Function ReadText(ByVal file As String) As String
            Select Case Path.GetExtension(file).ToLower
                Case ".txt", ".tmp"
                    Return IO.File.ReadAllText(file).Replace(vbCr, "")
                Case ".htm", ".html"
                    Dim html = Regex.Replace(IO.File.ReadAllText(file), "<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                    html = Regex.Replace(html, "<(br|/p|/div|/h\d|/li|/tr|/title)[^>]*>", vbLf, RegexOptions.IgnoreCase)
                    Return WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(html, "<[^>]*>", ""), "[ \t\r]+", " "))
                Case ".rtf"
                    Dim rtf = Regex.Replace(IO.File.ReadAllText(file), "\{\\(fonttbl|colortbl|stylesheet|info|\*)[^{}]*(\{[^{}]*\}[^{}]*)*\}", "")
                    rtf = Regex.Replace(rtf, "\\par[d]?\b ?", vbLf)
                    rtf = Regex.Replace(rtf, "\\'([0-9a-f]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)).ToString, RegexOptions.IgnoreCase)
                    rtf = Regex.Replace(rtf, "\\u(-?\d+)\??", Function(m) ChrW(CInt(m.Groups(1).Value) And &HFFFF).ToString)
                    rtf = Regex.Replace(rtf, "\\([\\{}])", "$1")
                    Return Regex.Replace(Regex.Replace(rtf, "\\[a-z]+-?\d* ?|[{}\r]", ""), "\\([\\{}])", "$1")
                Case ".docx"
                    Using zip = ZipFile.OpenRead(file), stream = zip.GetEntry("word/document.xml").Open()
                        Dim w As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
                        Return String.Join(vbLf, XDocument.Load(stream).Descendants(w + "p").Select(Function(p) String.Concat(p.Descendants(w + "t").Select(Function(t) t.Value))))
                    End Using
                Case Else
                    Throw New NotSupportedException("Cannot read the text of " & file)
            End Select
        End Function

    End Class

End Namespace
