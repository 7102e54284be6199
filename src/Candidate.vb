''' <summary>
''' One candidate read from a CV profile. The grid is bound to a list of these, and Form1 calls
''' ToString and Trim on the text values, so they start as "".
''' </summary>
Public Class Candidate
    Public Property FirstName As String = ""
    Public Property LastName As String = ""
    Public Property DisplayName As String = ""
    Public Property Notes As String = ""
    Public Property MobileTel As String = ""
    Public Property HomeTel As String = ""
    Public Property AddressLine1 As String = ""
    Public Property City As String = ""
    Public Property County As String = ""
    Public Property Country As String = ""
    Public Property Postcode As String = ""
    Public Property Email As String = ""
    Public Property JobTitle As String = ""
    Public Property Company As String = ""
    Public Property ContactId As String = ""
    Public Property Skills As New List(Of String)
End Class
