Imports System.IO
Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit

Public Class Form1Tests

    <Fact>
    Public Sub ToHexStringGivesTwoHexDigitsAByte()
        Dim form As New Form1
        ' Both overloads of toHexString are checked, one taking a String and one taking a Stream;
        ' the empty inputs show the result is never shorter than "0x".
        Assert.Equal("0x", form.toHexString(""))
        ' Each character or byte becomes two uppercase hex digits with a leading zero, so 0, 10,
        ' 171 and 255 give 00, 0A, AB and FF.
        Assert.Equal("0x000AABFF", form.toHexString(Chr(0) & Chr(10) & Chr(171) & Chr(255)))
        Assert.Equal("0x", form.toHexString(New MemoryStream()))
        Assert.Equal("0x000AABFF", form.toHexString(New MemoryStream(New Byte() {0, 10, 171, 255})))
    End Sub

    ' Runs with the shipped settings: LANVEVIK_DRIVE_C names stubs/C and stubs/mariadb.sh runs.
    <Fact>
    Public Sub AggiornaAbstractRewritesTheAbstracts()
        ' The ADOParm value from the INI file must be a connection string that MySqlConnector
        ' accepts, since it is passed to MySqlConnection unchanged.
        Dim settings As String = New Ini_Control().GetFromINI("ZLOAN", "ADOParm", "", "c:\windows\zetesis.ini")
        Using db As New MySqlConnection(settings)
            db.Open()
            ' Only keys starting with T are deleted, so the test clears what earlier runs left and
            ' leaves other rows alone.
            Run(db, "DELETE FROM BOOK_MAIN WHERE BK_INV LIKE 'T%'")
            ' The ? placeholders take the trailing byte arrays in order, so T1, T2 and T4 get them
            ' and T3 stays NULL; VALUES without a column list needs BOOK_MAIN to have exactly two
            ' columns.
            Run(db, "INSERT INTO BOOK_MAIN VALUES ('T1', ?), ('T2', ?), ('T3', NULL), ('T4', ?)",
                New Byte() {97, 13, 10, 98, 233, 10}, New Byte() {0, 97, 13}, New Byte() {13, 10})

            Assert.Equal("Elaborazione conclusa", ClickAggiornaAbstract())
            Assert.Equal(New Byte() {97, 98, 233}, Run(db, "SELECT BK_ABSTR FROM BOOK_MAIN WHERE BK_INV = 'T1'"))
            Assert.Equal(DBNull.Value, Run(db, "SELECT BK_ABSTR FROM BOOK_MAIN WHERE BK_INV = 'T2'"))
            Assert.Equal(DBNull.Value, Run(db, "SELECT BK_ABSTR FROM BOOK_MAIN WHERE BK_INV = 'T3'"))
            Assert.Equal(New Byte() {}, Run(db, "SELECT BK_ABSTR FROM BOOK_MAIN WHERE BK_INV = 'T4'"))
            Assert.Equal("N", Run(db, "SELECT LK_LOCKED FROM SYS_LOCK WHERE LK_NAME = 'LOG'"))

            ' A row update that fails frees the lock again.
            Run(db, "INSERT INTO BOOK_MAIN VALUES ('T5', ?)", New Byte() {97, 13})
            ' The trigger raises SQLSTATE 45000 only when the row being updated is T5, so only
            ' that update fails.
            Run(db, "CREATE TRIGGER T5_FAILS BEFORE UPDATE ON BOOK_MAIN FOR EACH ROW IF NEW.BK_INV = 'T5' THEN SIGNAL SQLSTATE '45000'; END IF")
            Try
                Assert.NotEqual("Elaborazione conclusa", ClickAggiornaAbstract())
            Finally
                ' Dropping the trigger in Finally means a failed assertion cannot leave it behind
                ' for later runs.
                Run(db, "DROP TRIGGER T5_FAILS")
            End Try
            Assert.Equal("N", Run(db, "SELECT LK_LOCKED FROM SYS_LOCK WHERE LK_NAME = 'LOG'"))
        End Using
    End Sub

    ' Clicks Button1 of a new Form1, closes the message boxes, and gives the status line.
    Private Function ClickAggiornaAbstract() As String
        Dim form As New Form1
        form.Show()
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' ToList takes a copy first, because closing a form changes
                                    ' Application.OpenForms while the loop runs.
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If box IsNot form Then box.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            ' The message boxes shown during the click run their own message loop, and the timer
            ' ticks inside it and closes them.
            CType(form.Controls("Button1"), Button).PerformClick()
            Return CType(form.Controls("StatusStrip1"), StatusStrip).Items(0).Text
        Finally
            closer.Stop()
            form.Close()
        End Try
    End Function

    Private Function Run(ByVal db As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd As New MySqlCommand(sql, db)
            For Each value As Object In values
                cmd.Parameters.Add(New MySqlParameter With {.Value = value})
            Next
            ' ExecuteScalar gives the first column of the first row, and Nothing when the
            ' statement returns no rows.
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Class
