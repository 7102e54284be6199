' Stand-in for Word's object model (Microsoft.Office.Interop.Word): there is no COM or Word here.
' Only what Form1 calls: a document is opened by reading its text, and SaveAs writes that text
' as a plain RTF file.
Imports DaxtraServices

Namespace Microsoft.Office.Interop.Word

    Public Enum WdSaveFormat
        wdFormatRTF = 6
    End Enum

    Public Class Application
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document
        Public ReadOnly Property NormalTemplate As New Template

        Public Sub Quit()
            ActiveDocument = Nothing
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly word As Application

        Friend Sub New(ByVal word As Application)
            Me.word = word
        End Sub

        Public Function Open(ByVal FileName As Object, Optional ByVal [ReadOnly] As Object = Nothing) As Document
            word.ActiveDocument = New Document With {.Text = CVXtractorService.ReadText(FileName.ToString)}
            Return word.ActiveDocument
        End Function
    End Class

    Public Class Document
        Public Property HasPassword As Boolean
        Friend Property Text As String

        ''' <summary>
        ''' FileFormat is ignored and plain RTF of the bare text is always written, unlike Word,
        ''' which saves in the requested format with the document's formatting.
        ''' </summary>
        Public Sub SaveAs(ByVal FileName As Object, ByVal FileFormat As Object)
            Dim rtf As New Text.StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0 ")
            For Each c As Char In Text.Replace(vbCr, "")
                Select Case c
                    Case "\"c, "{"c, "}"c : rtf.Append("\" & c)
                    Case ControlChars.Lf : rtf.Append("\par" & vbCrLf)
                    Case Is > ChrW(127) : rtf.Append("\u" & AscW(c) & "?")
                    Case Else : rtf.Append(c)
                End Select
            Next
            IO.File.WriteAllText(FileName.ToString, rtf.Append("}").ToString)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Template
        Public Property Saved As Boolean
    End Class

End Namespace
