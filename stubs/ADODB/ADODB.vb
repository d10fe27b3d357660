' Stand-in for ADODB, the COM library over a Windows OLE DB provider and SQL Server, with only
' the members that Form1 calls. It hands the work on to MySqlConnector and a MariaDB server.
Imports MySqlConnector
Imports System.Text.RegularExpressions

Namespace Global.ADODB

    Public Enum DataTypeEnum
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Private Db As MySqlConnection

        Public Sub Open(ByVal ConnectionString As String, ByVal UserID As String, ByVal Password As String)
            Dim settings As New MySqlConnectionStringBuilder(ConnectionString)
            If UserID <> "" Then settings.UserID = UserID
            If Password <> "" Then settings.Password = Password
            Db = New MySqlConnection(settings.ConnectionString)
            Db.Open()
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Return Run(CommandText, New Parameters)
        End Function

        ' Runs the SQL with its parameters filling the ? placeholders in order, and reads every row
        ' before it returns, so that the connection is free again for the caller's next command.
        Friend Function Run(ByVal CommandText As String, ByVal Parameters As Parameters) As Recordset
            ' SQL Server's empty binary literal 0x is X'' in MariaDB.
            Dim sql As String = Regex.Replace(CommandText, "(?<!\w)0x(?![0-9A-Fa-f])", "X''")
            Using cmd As New MySqlCommand(sql, Db)
                For Each p As Parameter In Parameters
                    cmd.Parameters.Add(New MySqlParameter With {.Value = p.Value})
                Next
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    Dim rs As New Recordset
                    While reader.Read()
                        Dim row As New Fields
                        For i As Integer = 0 To reader.FieldCount - 1
                            row.Add(reader.GetName(i), New Field With {.Value = reader.GetValue(i)})
                        Next
                        rs.Rows.Add(row)
                    End While
                    Return rs
                End Using
            End Using
        End Function

        Public Sub Close()
            Db.Close()
        End Sub
    End Class

    Public Class Recordset
        Friend ReadOnly Rows As New List(Of Fields)
        Private Position As Integer

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return Rows(Position)
            End Get
        End Property

        Public Sub MoveNext()
            Position += 1
        End Sub

        Public Sub Close()
            Rows.Clear()
        End Sub
    End Class

    ' The fields of the current row by name, whatever its case.
    Public Class Fields
        Inherits Dictionary(Of String, Field)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, ByVal Value As Object) As Parameter
            Return New Parameter With {.Value = Value}
        End Function

        Public Function Execute() As Recordset
            Return ActiveConnection.Run(CommandText, Parameters)
        End Function
    End Class

    Public Class Parameters
        Inherits List(Of Parameter)

        Public Sub Append(ByVal Parameter As Parameter)
            Add(Parameter)
        End Sub
    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class

End Namespace
