Imports System.Text.RegularExpressions

' The tests share one database and one FTP folder, so they run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module TestSupport

    ''' <summary>The key that frmCallCenter encrypts and decrypts with.</summary>
    Public Const Key As String = "YOUR_ENCRYPTION_KEY"
    ''' <summary>The folder that the FTP stand-in of services.sh writes uploads into.</summary>
    Public ReadOnly FtpFolder As String = IO.Path.GetFullPath(IO.Path.Combine(Application.StartupPath, "../../../../ftp-inbox"))

    Function Connect() As MySqlConnection
        Dim con As New MySqlConnection("SERVER=127.0.0.1;UID=csuser;PWD=YOUR_DB_PASSWORD;DATABASE=cs2002;ALLOW USER VARIABLES=TRUE")
        con.Open()
        Return con
    End Function

    Function Sql(ByVal text As String, ByVal ParamArray values() As String) As DataTable
        Dim table As New DataTable
        Using con As MySqlConnection = Connect()
            Dim cmd As New MySqlCommand(text, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Call New MySqlDataAdapter(cmd).Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>Loads seed.sql into cs2002 and empties the FTP folder.</summary>
    Sub Seed()
        Dim receipts As String = "sn" & Now.AddDays(-1).Year
        Sql(IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "seed.sql")).Replace("snYYYY", receipts))
        For Each uploaded As String In IO.Directory.GetFiles(FtpFolder)
            IO.File.Delete(uploaded)
        Next
    End Sub

    ''' <summary>The text as TO_BASE64(AES_ENCRYPT(text, Key)), the input of DecryptValue's type H.</summary>
    Function Encrypted(ByVal text As String) As String
        Return Sql("SELECT TO_BASE64(AES_ENCRYPT(@p0, @p1))", text, Key).Rows(0)(0)
    End Function

    Sub SetEncType(ByVal value As String)
        Sql("UPDATE setup SET su_value = @p0 WHERE su_kwamok = '00' AND su_no = '171'", value)
    End Sub

    ''' <summary>The form as the program shows it: Load has run and opened its connection.</summary>
    Function ShowForm() As frmCallCenter
        Dim form As New frmCallCenter
        form.Show()
        Return form
    End Function

    Sub Click(ByVal form As Form, ByVal button As String)
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    ''' <summary>The lines of today's upload of that name, read in the Korean code page.</summary>
    Function Uploaded(ByVal name As String) As String()
        Dim path As String = IO.Path.Combine(FtpFolder, name & "_" & Now.ToString("yyyyMMdd") & ".txt")
        Return IO.File.ReadAllLines(path, Text.Encoding.GetEncoding("ks_c_5601-1987"))
    End Function

    ''' <summary>Compares lines in any order; @dN in the expected lines stands for the date N days ago.</summary>
    Sub AssertLines(ByVal expected As IEnumerable(Of String), ByVal actual() As String)
        Dim dated = expected.Select(Function(l) Regex.Replace(l, "@d(\d+)", Function(m) Now.AddDays(-CInt(m.Groups(1).Value)).ToString("yyyyMMdd")))
        Assert.Equal(dated.OrderBy(Function(l) l), actual.OrderBy(Function(l) l))
    End Sub

End Module
