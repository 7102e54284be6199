' Stand-in for the CRM's object model (RSObjectModel.Application): only the members that Form1 calls.
' Queries and statements run for real on the PostgreSQL database named by the DatabaseConnection
' setting; the contact screen of the CRM is a host program and is replaced by a plain window.
Imports System.Configuration
Imports System.Windows.Forms
Imports Npgsql

Namespace RSDatasave2

    Public Class RSObjectModel
        Public Shared ReadOnly Property Application As New CRMApplication
    End Class

    Public Class CRMApplication
        Public ReadOnly Property DataService As New DataService
        Public ReadOnly Property CustomTables As New CustomTables
        Public ReadOnly Property Factory As New Factory
        Public ReadOnly Property LoginName As String = Environment.UserName
    End Class

    Public Class DataService
        Public ReadOnly Property DataServer As New DataServer
        Public ReadOnly Property Datasave As New Datasave

        Friend Shared Function Connect() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(ConfigurationManager.AppSettings("DatabaseConnection"))
            conn.Open()
            Return conn
        End Function
    End Class

    Public Class DataServer
        Public Function SQLQuery(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using conn = DataService.Connect(), cmd As New NpgsqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Dim dt As New DataTable
                Using adapter As New NpgsqlDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
                Return dt
            End Using
        End Function
    End Class

    Public Class Datasave
        ''' <summary>Runs a statement; True when it succeeds, False when the database refuses it.</summary>
        Public Function SQLNonQuery(ByVal sql As String) As Boolean
            Try
                Using conn = DataService.Connect(), cmd As New NpgsqlCommand(sql, conn)
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As NpgsqlException
                Return False
            End Try
        End Function
    End Class

    Public Class CustomTables
        ''' <summary>The whole Types or Services table.</summary>
        Public Function Tables(ByVal name As String) As DataTable
            Select Case name.ToLower
                Case "types" : Return New DataServer().SQLQuery("Select * From Types")
                Case "services" : Return New DataServer().SQLQuery("Select * From Services")
            End Select
            Throw New ArgumentException("No custom table " & name)
        End Function
    End Class

    Public Class Factory
        ''' <summary>A new unique key for each call.</summary>
        Public Function GetStringkey() As String
            Return Guid.NewGuid().ToString("N")
        End Function

        ''' <summary>
        ''' Stand-in for the CRM's contact screen: a window listing the stored Contacts row.
        ''' </summary>
        Public Sub ShowContact(ByVal contactId As String, ByVal displayName As String, ByVal descriptor As Integer)
            Dim dt = New DataServer().SQLQuery("Select * From Contacts Where ContactId = @p0", contactId)
            Dim text As New Text.StringBuilder
            For Each row As DataRow In dt.Rows
                For Each col As DataColumn In dt.Columns
                    text.AppendLine(col.ColumnName & ": " & row(col).ToString)
                Next
            Next
            Dim box As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill,
                                         .ScrollBars = ScrollBars.Vertical, .Text = text.ToString}
            Dim window As New Form With {.Text = displayName, .Width = 500, .Height = 500, .Tag = contactId}
            window.Controls.Add(box)
            window.Show()
        End Sub
    End Class

End Namespace
