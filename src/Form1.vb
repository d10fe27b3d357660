' Strips carriage-return and line-feed bytes from every non-null book abstract in BOOK_MAIN, using
' an ADO connection string read from an ini file at load. The click handler sets the LOG lock row,
' nulls abstracts whose first byte is zero, then rewrites each remaining abstract as a hex literal
' built by toHexString and DecToHex. The Finally block releases the lock and closes the
' connection.
Imports System.IO
Imports ADODB


Public Class Form1

    ''' <summary>
    ''' Connection string set in Form1_Load and read by each click, so the form must load before
    ''' Button1 works.
    ''' </summary>
    Dim Zetesis_Con As String
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cini As Ini_Control = New Ini_Control
        ToolStripStatusLabel1.Text = "Configuration load..."
        ToolStripStatusLabel1.Text = "Read Zetesis.ini..."
        Zetesis_Con = cini.GetFromINI("ZLOAN", "ADOParm", "", "c:\windows\zetesis.ini")
        ToolStripStatusLabel1.Text = "Configurazione caricata."
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim cn As Connection
        Dim rs As Recordset
        Dim s As String
        Dim inv As String

        s = ""
        inv = ""

        Button1.Enabled = False
        cn = New Connection
        rs = New Recordset

        MsgBox("ATTENZIONE: verificare che nessuno stia utilizzando il programma.")

        ToolStripStatusLabel1.Text = "Elaborazione in corso ..."
        cn.Open(Zetesis_Con, "", "")

        ' The LOG lock row is marked as taken before any abstract changes, and is set back to N
        ' after every row is rewritten, or when the work fails.
        cn.Execute("UPDATE SYS_LOCK SET LK_LOCKED = 'S' WHERE LK_NAME = 'LOG'")
        Try
            ' Abstracts whose first byte is 0x00 become NULL, so the SELECT below skips them.
            cn.Execute("update book_main set BK_ABSTR=null where cast(BK_ABSTR as binary(1))=0x00")
            rs = cn.Execute("SELECT bk_inv,bk_ABSTR FROM BOOK_MAIN WHERE BK_ABSTR IS NOT NULL")

            Dim ch As Byte

            Do Until rs.EOF

                inv = rs.Fields("bk_inv").Value
                s = ""


                ''''''''''''''''HEX 

                For Each ch In rs.Fields("bk_ABSTR").Value
                    ' Both string operands are converted to numbers, so bytes 13 and 10 are
                    ' dropped; e.g. bytes 65,13,10,66 leave "AB".
                    If ch <> "13" And ch <> "10" Then s = s & Chr(ch)
                Next

                Dim cmd As Command = New Command
                cmd.ActiveConnection = cn
                ' Only the inventory key is a parameter; the abstract goes into the SQL text as a
                ' literal, e.g. "AB" becomes 0x4142.
                cmd.CommandText = "update book_main set bk_abstr= (" & toHexString(s) & ") where bk_inv=?"
                ' Math.Max keeps the declared size at least 1 when inv is empty.
                cmd.Parameters.Append(cmd.CreateParameter("inv", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(inv), 1), inv))
                cmd.Execute()


                rs.MoveNext()

            Loop
            rs.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            ' Exit Sub still runs Finally, so the lock is reset and the button re-enabled, but the
            ' completion message is skipped.
            Exit Sub
        Finally
            cn.Execute("UPDATE SYS_LOCK SET LK_LOCKED = 'N' WHERE LK_NAME = 'LOG'")

            cn.Close()

            Button1.Enabled = True
        End Try

        MsgBox("Operazione Completata.")
        ToolStripStatusLabel1.Text = "Elaborazione conclusa"

    End Sub


    ''' <summary>
    ''' Splits the value into a high digit (divide by 16) and a low digit (Mod 16), then maps 10–15
    ''' to A–F by text replacement; e.g. 171 gives 10 and 11, so "AB". Only inputs 0–255 give
    ''' exactly two digits.
    ''' </summary>
    Function DecToHex(ByVal input As Integer) As String
        Dim sRet As String

        sRet = Math.Floor(input / 16).ToString.Replace("10", "A").Replace("11", "B").Replace("12", "C").Replace("13", "D").Replace("14", "E").Replace("15", "F")
        sRet += Math.Floor(input Mod 16).ToString.Replace("10", "A").Replace("11", "B").Replace("12", "C").Replace("13", "D").Replace("14", "E").Replace("15", "F")

        Return sRet

    End Function

    ''' <summary>
    ''' Each character becomes two hex digits of its Asc code after a leading 0x.
    ''' </summary>
    Function toHexString(ByVal input As String) As String

        Dim ch As Integer
        Dim s As String = "0x"

        If input.Length > 0 Then
            For ch = 0 To input.Length - 1
                s = s & DecToHex(Asc(input.Substring(ch, 1)))
            Next
        End If

        Return s

    End Function

    ''' <summary>
    ''' Reads byte by byte from the current Position to the end, leaving the stream at its end.
    ''' </summary>
    Function toHexString(ByVal input As Stream) As String

        Dim s As String = "0x"

        While input.Position < input.Length
            s = s & DecToHex(input.ReadByte)
        End While

        Return s
    End Function


End Class
