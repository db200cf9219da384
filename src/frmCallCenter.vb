' Exports three pipe-delimited text files from a MySQL database and uploads them over FTP with
' SSL. The files hold customers, receipts and admission/discharge history. On load the form opens
' the shared connection dbCon from SuClient.ini settings and fills the job combo. When the first
' command-line argument is "1", it runs the daily job for yesterday without user input and then
' closes. DailyJob calls CustomerSearch, snSearch and itHistorySearch in that order, and each
' writes a file named with today's date under the callcenter folder. SendFTP then rebuilds those
' same names, so export and upload must happen on the same calendar day, and Daily decides whether
' errors are logged or shown.
#Region "Imports"

Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Microsoft.VisualBasic


#End Region

Public Class frmCallCenter

#Region "Variables"

    ''' <summary>
    ''' Key handed to AES_DECRYPT in Decryptsql and to the late-bound decrypt call in
    ''' DecryptValueFromHIRA.
    ''' </summary>
    Dim EnKey As String = "YOUR_ENCRYPTION_KEY"
    ''' <summary>
    ''' The single connection opened in Load by ConLoad, shared by every query in this form and
    ''' closed in FormClosed.
    ''' </summary>
    Dim dbCon As New MySql.Data.MySqlClient.MySqlConnection
    ''' <summary>
    ''' Command-line arguments. Load pads the array to at least two entries so Daily(1) can always
    ''' be read, and Daily(1) = "1" marks the unattended run that logs errors instead of showing
    ''' them and closes the form when done.
    ''' </summary>
    Dim Daily As String()

#End Region



    ''' <summary>
    ''' 설정파일로부터 문자열을 읽어온다
    ''' </summary>
    ''' <param name="iniFile">설정파일 경로 및 파일명</param>
    ''' <param name="iniSec">읽어들일 문자열이 있는 섹션 이름</param>
    ''' <param name="iniCode">읽어들일 문자열의 코드(키)</param>
    ''' <returns>읽어들인 문자열</returns>
    ''' <remarks>INI파일로부터 문자열만 읽어들일 수 있으며, 숫자로 변환이 필요한 경우는 직접 변환해 주어야 한다</remarks>
    Function IniFile_Read(ByVal iniFile As String, ByVal iniSec As String, ByVal iniCode As String) As String
        '문자열을 표시하기 위한 변수
        Dim szString As New Text.StringBuilder(255)
        ' When the section or key is missing, GetPrivateProfileString copies this default, so
        ' callers receive an empty string rather than an error.
        Dim szDefault As String = ""

        ' The buffer size of 255 caps the returned value, so longer settings come back truncated.
        GetPrivateProfileString(iniSec, iniCode, szDefault, szString, 255, iniFile)

        Return szString.ToString
    End Function

    ''' <summary>
    ''' 설정파일에 설정 문자열을 저장한다
    ''' </summary>
    ''' <param name="iniFile">설정파일 경로 및 이름</param>
    ''' <param name="section">저장하려는 항목의 섹션 이름</param>
    ''' <param name="key">저장하려는 문자열의 nCode</param>
    ''' <param name="value">저장할 문자열</param>
    Public Sub IniFile_Write(ByVal iniFile As String, ByVal section As String, ByVal key As String, ByVal value As String)
        ' WritePrivateProfileString creates the file, section and key when they do not exist yet.
        WritePrivateProfileString(section, key, value, iniFile)
    End Sub

    ''' <summary>
    ''' Reads from SuClient.ini in the application folder; SendFTP uses it for the FTP host and
    ''' credentials.
    ''' </summary>
    Public Function clientSetupRead(ByVal iniSec As String, ByVal iniCode As String) As String
        'iniSec = 읽으려는 값의 항목
        'iniCode = 읽으려는 값
        'INI 파일을 읽어온다.
        Dim IniFile As String
        IniFile = Application.StartupPath & "\SuClient.ini"

        Return IniFile_Read(IniFile, iniSec, iniCode)
    End Function

    Public Sub clientSetupSave(ByVal iniSec As String, ByVal iniCode As String, ByVal iniValue As String)
        Dim IniFile As String
        IniFile = Application.StartupPath & "\SuClient.ini"

        IniFile_Write(IniFile, iniSec, iniCode, iniValue)
    End Sub


    ''' <summary>
    ''' Builds a SQL select-list fragment for a column expression. When setup 00/171 is "Y", the
    ''' expression is wrapped in CAST(AES_DECRYPT(UNHEX(...), key) AS CHAR); otherwise it is
    ''' returned unchanged. For example, Decryptsql("wj_tel", "tel") gives "wj_tel AS tel " when the
    ''' setting is not "Y". The alias is appended only when Aliasname is non-blank.
    ''' </summary>
    Public Function Decryptsql(ByVal decodStr As String, Optional ByVal Aliasname As String = "") As String

        Dim sqlText As String
        Dim suEncType As String

        Decryptsql = ""
        ' Each call queries the setup table, so building many fragments costs one round trip
        ' apiece.
        suEncType = ServerSetupRead("00", "171")

        Select Case UCase(suEncType)
            Case "Y"
                ' Datareader 를 사용한 SQL문 작성시 return 문자열의 decoding

                sqlText = "CAST(AES_DECRYPT(UNHEX(" & decodStr & "), '" & EnKey & "') AS CHAR) "
            Case Else
                sqlText = decodStr

        End Select

        If Trim(Aliasname) <> "" Then
            sqlText = sqlText & " AS " & Aliasname & " "
        End If

        Decryptsql = sqlText

    End Function

    ''' <summary>
    ''' Decides per value whether to decrypt on the client. An explicit encType wins; when it is
    ''' blank, the same setup 00/171 value that Decryptsql checks is used. Only "H" decrypts,
    ''' through DecryptValueFromHIRA; any other type, including "Y" where the SQL already decrypted,
    ''' returns Value unchanged.
    ''' </summary>
    Public Function DecryptValue(ByVal Value As String, Optional ByVal encType As String = "") As String
        Dim tmp As String

        DecryptValue = Value

        Dim suEncType As String = ServerSetupRead("00", "171")

        tmp = encType
        If Trim(tmp) = "" Then tmp = UCase(suEncType)

        Select Case UCase(tmp)
            Case "H"
                DecryptValue = DecryptValueFromHIRA(Value)
        End Select

    End Function

    ''' <summary>
    ''' Creates clsCryption from a DLL in the startup folder through DllReflection and calls its
    ''' decrypt method late-bound with EnKey, the value and the startup path. If the DLL or class is
    ''' absent, DllReflection yields Nothing and the late-bound call raises an exception to the
    ''' caller.
    ''' </summary>
    Public Function DecryptValueFromHIRA(ByVal Value As String) As String
        ' Datareader 를 사용한 SQL문 작성시 return 문자열의 decoding
        Dim Cryption As Object = DllReflection("altaRioCryptCSharp.dll", "clsCryption")
        Dim decryptStr As String

        ' This one stored ciphertext is mapped straight to an empty string without calling the
        ' library.
        If Trim(Value) = "UgW4A4Ub6Y6Za/wUBVeXKg==" Then
            DecryptValueFromHIRA = ""
            Exit Function
        End If

        ' Cryption is late-bound, so decryptFromHiraEncryption is resolved by name at run time.
        decryptStr = Cryption.decryptFromHiraEncryption(EnKey, Value, Application.StartupPath)
        Cryption = Nothing

        DecryptValueFromHIRA = decryptStr
    End Function

    ''' <summary>
    ''' Loads the assembly file named Dll_NM from the startup folder. It then scans its public
    ''' exported types for the first one whose simple name equals Cls_NM ignoring case, and
    ''' instantiates it. It returns Nothing when the file does not exist or no type matches. Because
    ''' namespaces are ignored, two exported types with the same name resolve to whichever comes
    ''' first.
    ''' </summary>
    Public Function DllReflection(ByVal Dll_NM As String, ByVal Cls_NM As String) As Object
        ' 인식할 클래스를 포함하는 어셈블리 파일명
        Dim ResultClass As Object = Nothing
        Dim APPath As String = ""
        Dim i As Integer = 0

        APPath = Application.StartupPath & "\" & Dll_NM

        ' 어셈블리 파일이 존재하지 않으면 나간다.
        If Not File.Exists(APPath) Then
            Return Nothing
        End If

        ' 어셈블리를 읽음
        Dim assm As [Assembly] = Assembly.LoadFile(APPath)

        ' 로드 실패하면 나간다.
        If assm Is Nothing Then
            Return Nothing
        End If

        ' 어셈블리로부터 타입 배열을 가지고 온다.
        Dim ExTypeAy() As Type = assm.GetExportedTypes()
        Dim clsType As Type = Nothing

        For i = 0 To UBound(ExTypeAy)
            Debug.Print(ExTypeAy(i).Name)
            If String.Compare(ExTypeAy(i).Name, Cls_NM, True) = 0 Then
                clsType = ExTypeAy(i)
                Exit For
            End If
        Next

        ' 클래스 개체 생성
        If clsType Is Nothing Then
            Return Nothing
        End If

        ' Activator.CreateInstance needs a public parameterless constructor and throws if the type
        ' has none.
        ResultClass = Activator.CreateInstance(clsType)
        Return ResultClass

    End Function


    ''' <summary>
    ''' Runs raw SQL text and returns all rows in a new DataTable, with a 300-second timeout. Before
    ''' running, it switches tCon to DBNm (default cs2002) when the current database differs,
    ''' compared case-insensitively. The switch stays on the shared connection, so later queries on
    ''' it run against that database too.
    ''' </summary>
    Public Function My_SELECT(ByVal tCon As MySqlConnection, ByVal SQuery As String, Optional ByVal DBNm As String = "") As DataTable

        Dim MyAd As New MySqlDataAdapter
        Dim MyCmd As New MySqlCommand
        Dim MyDt As New DataTable

        If Trim(DBNm) = "" Then
            DBNm = "cs2002"
        End If

        MyCmd.CommandTimeout = 300

        MyCmd.Connection = tCon
        If UCase(tCon.Database) <> UCase(DBNm) Then
            tCon.ChangeDatabase(DBNm)
        End If

        MyCmd.CommandText = SQuery
        MyAd.SelectCommand = MyCmd
        MyAd.Fill(MyDt)

        My_SELECT = MyDt

    End Function

    Private Function My_SELECT_Param(ByVal tCon As MySqlConnection, ByVal SQuery As String, ByVal ParamArray Values() As String) As DataTable

        Dim MyAd As New MySqlDataAdapter
        Dim MyCmd As New MySqlCommand
        Dim MyDt As New DataTable
        Dim i As Integer

        MyCmd.CommandTimeout = 300

        MyCmd.Connection = tCon
        If UCase(tCon.Database) <> UCase("cs2002") Then
            tCon.ChangeDatabase("cs2002")
        End If

        MyCmd.CommandText = SQuery
        For i = 0 To UBound(Values)
            MyCmd.Parameters.AddWithValue("@p" & i, Values(i))
        Next
        MyAd.SelectCommand = MyCmd
        MyAd.Fill(MyDt)

        Return MyDt

    End Function


    ''' <summary>
    ''' Builds the connection string from section 0002 of suclient.ini: key 02 is the server, 106
    ''' the port and PWD the password, with a fixed user name. No database is named in the string;
    ''' My_SELECT and My_SELECT_Param pick one with ChangeDatabase before each query.
    ''' </summary>
    Private Sub ConLoad(ByRef Con As MySqlConnection)
        'setupuser
        Dim IniFile As String

        Dim SvrNm As String
        Dim dbNm As String
        Dim dbPort As String
        Dim UName As String
        Dim UPswd As String
        Dim ConStr As String

        IniFile = Application.StartupPath & "\suclient.ini"
        SvrNm = Trim(IniFile_Read(IniFile, "0002", "02"))
        dbNm = Trim(IniFile_Read(IniFile, "0002", "04"))
        dbPort = Trim(IniFile_Read(IniFile, "0002", "106"))
        ' Val returns 0 for empty or non-numeric text, so a missing, zero or invalid port setting
        ' falls back to 3306.
        If Val(dbPort) < 1 Then
            dbPort = "3306"
        End If

        UName = "csuser"
        UPswd = IniFile_Read(IniFile, "0002", "PWD")

        ConStr = "SERVER=" + SvrNm + ";"
        ConStr = ConStr + "PORT=" + dbPort + ";"
        ConStr = ConStr + "UID=" + UName + ";"
        ConStr = ConStr + "PWD=" + UPswd + ";"
        ' Lets SQL containing @name user variables run without the connector treating them as
        ' undefined parameters.
        ConStr = ConStr + "ALLOW USER VARIABLES=TRUE;"

        Con.ConnectionString = ConStr
        ' Opened once here and kept open for the form's lifetime.
        Con.Open()

    End Sub
    ''' <summary>
    ''' The combo keys and DailyJob's job codes are inverted. Key "1" (initial setup) runs job 2,
    ''' which exports receipts and history without a date limit. Key "2" (daily data) runs job 1,
    ''' which limits them to one month before yesterday.
    ''' </summary>
    Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
        '일괄 생성

        Dim Yesterday As String
        Dim job As Integer

        ' DateAdd returns a Date, which becomes text in the system short-date format when assigned
        ' to the String. snSearch later takes its first four characters as the year and strips
        ' hyphens to get yyyyMMdd, so both rely on a yyyy-MM-dd style short date.
        Yesterday = DateAdd("D", -1, Format(Now(), "yyyy-MM-dd"))

        If cmbJob.SelectedValue = "1" Then
            job = 2
            DailyJob(job, Yesterday)

        Else
            job = 1
            DailyJob(job, Yesterday)
        End If

    End Sub

    Private Sub frmCallCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Yesterday As String
        Dim dic As Dictionary(Of String, String)

        ' The connection must be open before the unattended run below, which queries immediately.
        ConLoad(dbCon)

        cmbJob.Text = ""
        lblinfo.Text = ""

        dic = New Dictionary(Of String, String)
        ' The keys become cmbJob.SelectedValue through ValueMember, which btnCreate_Click maps to
        ' a job code.
        dic.Add("1", "1 초기세팅")
        dic.Add("2", "2 Daily Data")

        With cmbJob
            .DataSource = New BindingSource(dic, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedIndex = 0
        End With


        ' Element 0 is the executable path, so the first real argument is Daily(1).
        Daily = System.Environment.GetCommandLineArgs()

        ErrLog("Daily==" & Daily.Length)

        ' Padding adds an element that is Nothing, which compares unequal to "1", so a run without
        ' arguments stays interactive.
        If Daily.Length < 2 Then ReDim Preserve Daily(1)

        ' The unattended run uses job 1, the one-month window, and DailyJob closes the form when
        ' it finishes.
        If Daily(1) = "1" Then
            ErrLog("DailyJob")

            Yesterday = DateAdd("D", -1, Format(Now(), "yyyy-MM-dd"))
            DailyJob(1, Yesterday)

        End If

    End Sub

    ''' <summary>
    ''' The three exports must finish before SendFTP, which opens the files by today's names. The
    ''' form closes here only in the unattended run; a run started from the button leaves it open.
    ''' </summary>
    Private Sub DailyJob(ByVal Job As Integer, ByVal Yesterday As String)

        '초기 = 2, 전날 = 1
        '고객정보
        CustomerSearch(Job, Yesterday)
        '수납정보
        snSearch(Job, Yesterday)
        '입퇴원정보
        itHistorySearch(Job, Yesterday)

        'FTP전송
        SendFTP()

        ErrLog("daily(1)==종료시도" & Daily(1))

        If Daily(1) = "1" Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Copies the first StrSize characters, or the whole string when StrSize is 0. It drops NUL
    ''' characters and turns single quotes into backticks; for example, "O'Ne" &amp; Chr(0) &amp;
    ''' "il" becomes "O`Neil". StrSize must not exceed the length, because Mid$ past the end returns
    ''' "" and Asc raises an error on an empty string.
    ''' </summary>
    Public Function GetStr(ByVal Myung As String, Optional ByVal StrSize As Integer = 0) As String

        Dim Temp_Str As String
        Dim i As Integer
        Dim Mun As String

        If StrSize = 0 Then
            StrSize = Len(Myung)
        End If

        ' Empty or Nothing input returns "" before the loop runs.
        If Myung = "" Then
            GetStr = ""
            Exit Function
        End If

        Temp_Str = ""

        For i = 1 To StrSize

            Mun = Mid$(Myung, i, 1)

            Select Case Asc(Mun)
                Case 0
                    Mun = ""
                Case Else
                    Select Case Mun
                        Case "'" : Mun = "`"
                    End Select
            End Select

            Temp_Str = Temp_Str + Mun

        Next
        GetStr = Temp_Str
    End Function

    ''' <summary>
    ''' Looks up one setup row by su_kwamok and su_no and returns its trimmed su_value. It returns
    ''' "" when no row exists, and appending "" turns a DBNull value into "" as well.
    ''' </summary>
    Public Function ServerSetupRead(ByVal Saup As String, ByVal SuNo As String) As String
        'Setup에서 su value reading
        Dim sql As String
        Dim Rs As DataTable

        sql = " SELECT su_no, su_value FROM setup "
        sql = sql & " WHERE su_kwamok = @p0 "
        sql = sql & " AND su_no = @p1 "

        Rs = My_SELECT_Param(dbCon, sql, Saup, SuNo)

        If Rs.Rows.Count = 0 Then
            ServerSetupRead = ""
        Else
            With Rs.Rows(0)
                ServerSetupRead = Trim(.Item("su_value") & "")

            End With
        End If

        Rs = Nothing
    End Function

    ''' <summary>
    ''' Writes customer_yyyyMMdd.txt with one line per chart from the it and wj join. The query has
    ''' no date condition, so every run exports all customers. Rows arrive ordered by chart, and
    ''' BeforeChart skips later rows with the same chart, so the first row returned for each chart
    ''' supplies the line.
    ''' </summary>
    Private Sub CustomerSearch(ByVal Job As Integer, ByVal Yesterday As String)

        Dim sql As String
        Dim Rs As DataTable
        Dim Rs1 As DataTable
        Dim FileStr As String
        Dim BeforeChart As String = ""
        Dim sBirthDay As String
        Dim sHpTel As String
        Dim sTel As String
        Dim Bscode As String
        Dim Misu As String
        Dim Job_date As String
        Dim FilePath As String
        Dim Savepath As String
        Dim FullPath As String
        Dim writer As System.IO.StreamWriter

        lblinfo.Text = " 고객정보 추출중..."

        sql = " SELECT DISTINCT it.it_chart, CASE it.it_gubun WHEN '0' THEN '입원' WHEN '2' THEN '퇴원'  END as it_gubun,"
        sql = sql + vbCrLf + " wj.wj_suname, it.it_bscode,  wj.wj_birthday, it.it_sex, "
        ' Strips '-', '*' and '(' from phone numbers in SQL; MunjaCheck later keeps only digits
        ' anyway.
        sql = sql + vbCrLf + " REPLACE(REPLACE(REPLACE(wj.wj_hptel,'-',''),'*',''),'(','') as wj_hptel, "
        sql = sql + vbCrLf + " REPLACE(REPLACE(REPLACE(wj.wj_tel,'-',''),'*',''),'(','') as wj_tel "
        sql = sql + vbCrLf + " FROM cs2002.it, cs2002.wj "
        sql = sql + vbCrLf + " WHERE it.it_chart = wj.wj_chart "
        sql = sql + vbCrLf + " ORDER BY it.it_chart, it_gubun "

        Rs = My_SELECT(dbCon, sql)

        ' No file is created when the query returns no rows.
        If Rs.Rows.Count > 0 Then
            Job_date = Format(Now(), "yyyyMMdd")
            FilePath = "customer_" & Job_date & ".txt"
            Savepath = Application.StartupPath & "\callcenter"
            If Not Directory.Exists(Savepath) Then
                Directory.CreateDirectory(Savepath)
            End If

            FullPath = Savepath & "\" & FilePath
            ' False overwrites any file from an earlier run that day, and the text is written in
            ' the Korean code page.
            writer = New StreamWriter(FullPath, False, System.Text.Encoding.GetEncoding("ks_c_5601-1987"))

            bar.Value = 0
            bar.Maximum = Rs.Rows.Count()

            For Each row As DataRow In Rs.Rows()
                ' Lets the form repaint and update the progress bar during a long export.
                Application.DoEvents()
                If BeforeChart <> Trim(row!it_chart & "") Then

                    sBirthDay = MunjaCheck(Trim(row!wj_birthday & ""))
                    sHpTel = MunjaCheck(Trim(row!wj_hptel & ""))
                    sTel = MunjaCheck(Trim(row!wj_tel & ""))
                    ' Reformats the code as characters 1-3, 4-7 and 9-10 joined by slashes,
                    ' dropping character 8. For example, "ABCDEFGHIJ" becomes "ABC/DEFG/IJ", and a
                    ' shorter value such as "ABC" becomes "ABC//".
                    Bscode = Mid(Trim(row!it_bscode & ""), 1, 3) & "/" & Mid(Trim(row!it_bscode & ""), 4, 4) & "/" & Mid(Trim(row!it_bscode & ""), 9, 2)

                    ' Sums the remaining balance over rows not marked ended, treating a NULL
                    ' ms_end as not ended. SUM over no rows still returns one NULL row, so Val of
                    ' the empty text gives 0; a sum such as "15000.00" is written as "15000".
                    sql = " SELECT  sum(ms_restkumak) as Misu "
                    sql = sql + vbCrLf + " FROM misu "
                    sql = sql + vbCrLf + " WHERE ms_chart = @p0 "
                    sql = sql + vbCrLf + " AND ifnull(ms_end,'0') <> '1'  "
                    Rs1 = My_SELECT_Param(dbCon, sql, Trim(row!it_chart & ""))

                    If Rs1.Rows.Count > 0 Then
                        Misu = Val(Trim(Rs1.Rows(0).Item("misu") & ""))
                    Else
                        Misu = "0"
                    End If

                    FileStr = Trim(row!it_chart & "") & "|" & Trim(row!it_gubun & "") & "|" & Trim(row!wj_suname & "") & "|" & Bscode & "|" & sBirthDay & "|" & Trim(row!it_sex & "") & "|" & sHpTel & "|" & sTel & "|" & Misu

                    writer.WriteLine(FileStr)
                    Rs1 = Nothing
                End If

                BeforeChart = row!it_chart

                bar.Value += 1

                lblinfo.Text = " 고객정보 추출중..." & bar.Value & "/" & Rs.Rows.Count

            Next
            writer.Close()

        End If

        If Rs.Rows.Count > 0 Then
            lblinfo.Text = " 고객정보 추출이 완료되었습니다"
        Else
            lblinfo.Text = " 추출할 고객정보가 없습니다."
        End If

        Rs = Nothing

    End Sub
    ''' <summary>
    ''' Writes receipt_yyyyMMdd.txt from the year table cs2002.snYYYY, taking the year from the
    ''' first four characters of Yesterday. Only rows with sn_weibgu = '1' are read, and job 1 adds
    ''' sn_ymd &gt;= one month before yesterday. Each line gets a card-approval check against the
    ''' card table.
    ''' </summary>
    Private Sub snSearch(ByVal Job As Integer, ByVal Yesterday As String)

        Dim sql As String
        Dim Rs As DataTable
        Dim Rs1 As DataTable

        Dim FileStr As String
        Dim BeforeSnNo As String = ""
        Dim SuNm As String
        Dim beforemonth As String
        Dim CashYNM As String
        Dim Job_date As String
        Dim FilePath As String
        Dim Savepath As String
        Dim FullPath As String
        Dim writer As System.IO.StreamWriter

        lblinfo.Text = " 수납정보 추출중..."

        ' After Replace removes the hyphens, this gives a yyyyMMdd string that is compared to
        ' sn_ymd as text.
        beforemonth = DateAdd("m", -1, CDate(Yesterday))

        sql = " SELECT sn_number, sn_chart,sn_yuhyung, sn_sunapgu, sn_magamgu, sn_saup, sn_suname, sn_fymd, sn_lymd, sn_ymd, sn_cash + sn_card+ sn_cashyongkumak as kumak, "
        ' The payment label is cash+card when both card and cash amounts are positive, card or
        ' cash when only one is, and NULL (an empty field) when neither is.
        sql = sql + vbCrLf + " CASE WHEN sn_card>0 THEN  CASE WHEN sn_cash + sn_cashyongkumak> 0  THEN '현금+카드' ELSE '카드' END "
        sql = sql + vbCrLf + "      WHEN sn_cash + sn_cashyongkumak >0 THEN '현금' END cashcard, "
        ' A NULL approval number does not match WHEN '', so it also falls to the cash-approval
        ' label.
        sql = sql + vbCrLf + " CASE sn_cashyongnum WHEN '' THEN '' ELSE '현금승인' END as auth, sn_misukumak, wj_suname"
        sql = sql + vbCrLf + " FROM cs2002.sn" & Microsoft.VisualBasic.Left(Yesterday, 4) & ", cs2002.wj "
        sql = sql + vbCrLf + " WHERE sn_chart = wj_chart "
        If Job = 1 Then
            sql = sql + vbCrLf + " AND sn_ymd >= @p0 "
        End If
        sql = sql + vbCrLf + " AND sn_weibgu = '1' "
        Rs = My_SELECT_Param(dbCon, sql, Replace(beforemonth, "-", ""))


        If Rs.Rows.Count > 0 Then
            Job_date = Format(Now(), "yyyyMMdd")
            FilePath = "receipt_" & Job_date & ".txt"
            Savepath = Application.StartupPath & "\callcenter"
            If Not Directory.Exists(Savepath) Then
                Directory.CreateDirectory(Savepath)
            End If

            FullPath = Savepath & "\" & FilePath
            writer = New StreamWriter(FullPath, False, System.Text.Encoding.GetEncoding("ks_c_5601-1987"))

            bar.Value = 0
            bar.Maximum = Rs.Rows.Count()

            For Each row As DataRow In Rs.Rows()
                Application.DoEvents()

                ' The key is receipt number followed by chart. The query has no ORDER BY, so only
                ' consecutive rows with the same key collapse into one line.
                If BeforeSnNo <> Trim(row!sn_number & "") & Trim(row!sn_chart & "") Then
                    ' Falls back to the customer name from wj when the receipt carries none.
                    SuNm = IIf(Trim(row!sn_suname & "") = "", Trim(row!wj_suname & ""), row!sn_suname)

                    ' A matching card row on business, chart, type, number and date sets the
                    ' card-approval label. The label is prefixed with "+" when the row already has
                    ' a cash approval; without a match, the field is the cash-approval label or
                    ' empty.
                    sql = " SELECT * FROM card WHERE ca_saup = @p0 "
                    sql = sql + vbCrLf + " AND ca_weibgu = '1' "
                    sql = sql + vbCrLf + " AND ca_chart = @p1 "
                    sql = sql + vbCrLf + " AND ca_yuhyung = @p2 "
                    sql = sql + vbCrLf + " AND ca_number = @p3 "
                    sql = sql + vbCrLf + " AND ca_ymd = @p4 "
                    Rs1 = My_SELECT_Param(dbCon, sql, Trim(row!sn_saup & ""), Trim(row!sn_chart & ""), Trim(row!sn_yuhyung & ""), Trim(row!sn_number & ""), Trim(row!sn_ymd & ""))

                    If Rs1.Rows.Count > 0 Then
                        If Trim(row!auth & "") = "" Then
                            CashYNM = "카드승인"
                        Else
                            CashYNM = "+카드승인"
                        End If
                    Else
                        CashYNM = Trim(row!auth & "")
                    End If
                    Rs1 = Nothing

                    FileStr = Trim(row!sn_number & "") & "|" & Trim(row!sn_chart & "") & "|" & SuNm & "|" & Trim(row!sn_fymd & "") & "|" & Trim(row!sn_lymd & "") & "|" & Trim(row!sn_ymd & "") & "|" & Trim(row!kumak & "") & "|" & Trim(row!cashcard & "") & "|" & CashYNM & "|" & Trim(row!sn_misukumak & "")

                    writer.WriteLine(FileStr)
                End If

                BeforeSnNo = Trim(row!sn_number & "") & Trim(row!sn_chart & "")

                bar.Value += 1

                lblinfo.Text = " 수납정보 추출중..." & bar.Value & "/" & Rs.Rows.Count

            Next

            writer.Close()

        End If

        If Rs.Rows.Count > 0 Then
            lblinfo.Text = " 수납정보 추출이 완료되었습니다"
        Else
            lblinfo.Text = " 추출할 수납정보가 없습니다."
        End If

        Rs = Nothing


    End Sub
    ''' <summary>
    ''' Writes enter_hospital_yyyyMMdd.txt from admissions joined to a doctor and to kt codes
    ''' starting with '16' whose characters 3-4 equal the doctor's kwamok, keeping only doctors with
    ''' an empty doctor_jungji. Job 1 runs two passes into the same file: records admitted or
    ''' discharged since the cutoff, then records with bsh entries since the cutoff. An admission
    ''' can therefore appear twice. Job 2 runs only the first pass, without a date limit.
    ''' </summary>
    Private Sub itHistorySearch(ByVal Job As Integer, ByVal Yesterday As String)

        Dim sql As String
        Dim Rs As DataTable
        Dim FileStr As String
        Dim beforemonth As String
        Dim Job_Isok As Boolean
        Dim Job_date As String
        Dim FilePath As String
        Dim Savepath As String
        Dim FullPath As String
        Dim writer As System.IO.StreamWriter

        lblinfo.Text = " 입퇴원정보 추출중..."

        beforemonth = DateAdd("m", -1, CDate(Yesterday))

        Job_date = Format(Now(), "yyyyMMdd")
        FilePath = "enter_hospital_" & Job_date & ".txt"
        Savepath = Application.StartupPath & "\callcenter"
        If Not Directory.Exists(Savepath) Then
            Directory.CreateDirectory(Savepath)
        End If

        FullPath = Savepath & "\" & FilePath
        ' The file is opened before querying, so it exists even when empty, unlike the other two
        ' exports.
        writer = New StreamWriter(FullPath, False, System.Text.Encoding.GetEncoding("ks_c_5601-1987"))

        bar.Value = 0

        sql = " SELECT it_auto, it_chart, it_bscode, it_suname, it_fymd, it_ibymd, it_teymd,  kt_myung,  doctor_name "
        sql = sql + vbCrLf + " FROM cs2002.it, cs2002.doctor, cs2002.kt "
        sql = sql + vbCrLf + " WHERE it_jinchal = doctor_code "
        sql = sql + vbCrLf + " AND doctor_kwamok = mid(kt_code,3,2) "
        sql = sql + vbCrLf + " AND left(kt_code,2) ='16' "
        sql = sql + vbCrLf + " AND doctor_jungji = '' "
        If Job = 1 Then
            ' One bound value serves both @p0 occurrences.
            sql = sql + vbCrLf + " AND (it_ibymd >= @p0 OR it_teymd >= @p0 )"
        End If
        sql = sql + vbCrLf + " ORDER BY it_chart "
        Rs = My_SELECT_Param(dbCon, sql, Replace(beforemonth, "-", ""))

        If Rs.Rows.Count > 0 Then
            bar.Maximum = Rs.Rows.Count()
            Job_Isok = True

            For Each row As DataRow In Rs.Rows()
                Application.DoEvents()
                FileStr = Trim(row!it_auto & "") & "|" & Trim(row!it_chart & "") & "|" & Trim(row!it_suname & "") & "|" & Mid(Trim(row!it_bscode & ""), 1, 3) & "/" & Mid(Trim(row!it_bscode & ""), 4, 4) & "/" & Mid(Trim(row!it_bscode & ""), 9, 2) & "|" & Trim(row!it_fymd & "") & "|" & Trim(row!it_ibymd & "") & "|" & Trim(row!it_teymd & "") & "|" & Trim(row!kt_myung & "") & "|" & Trim(row!doctor_name & "")

                writer.WriteLine(FileStr)
                bar.Value += 1

                lblinfo.Text = " 입퇴원정보 추출중..." & bar.Value & "/" & Rs.Rows.Count
            Next row

        End If

        Rs = Nothing
        ' The second pass, through bsh_itauto, runs only for job 1.
        If Job = 1 Then
            sql = " SELECT it_auto, it_chart, it_suname, it_bscode, it_fymd, it_ibymd, it_teymd,  kt_myung,  doctor_name "
            sql = sql + vbCrLf + " FROM cs2002.it, cs2002.bsh, cs2002.doctor, cs2002.kt "
            sql = sql + vbCrLf + " WHERE it_auto = bsh_itauto "
            sql = sql + vbCrLf + " AND it_jinchal = doctor_code "
            sql = sql + vbCrLf + " AND doctor_kwamok = mid(kt_code,3,2) "
            sql = sql + vbCrLf + " AND left(kt_code,2) ='16' "
            sql = sql + vbCrLf + " AND doctor_jungji = '' "
            sql = sql + vbCrLf + " AND bsh_ymd >= @p0 "
            sql = sql + vbCrLf + " ORDER BY it_chart "
            Rs = My_SELECT_Param(dbCon, sql, Replace(beforemonth, "-", ""))

            If Rs.Rows.Count > 0 Then
                bar.Value = 0
                bar.Maximum = Rs.Rows.Count()
                Job_Isok = True
                For Each row As DataRow In Rs.Rows()
                    Application.DoEvents()
                    FileStr = Trim(row!it_auto & "") & "|" & Trim(row!it_chart & "") & "|" & Trim(row!it_suname & "") & "|" & Mid(Trim(row!it_bscode & ""), 1, 3) & "/" & Mid(Trim(row!it_bscode & ""), 4, 4) & "/" & Mid(Trim(row!it_bscode & ""), 9, 2) & "|" & Trim(row!it_fymd & "") & "|" & Trim(row!it_ibymd & "") & "|" & Trim(row!it_teymd & "") & "|" & Trim(row!kt_myung & "") & "|" & Trim(row!doctor_name & "")

                    writer.WriteLine(FileStr)
                    bar.Value += 1

                    lblinfo.Text = " 입퇴원정보 추출중..." & bar.Value & "/" & Rs.Rows.Count
                Next row
            End If
            Rs = Nothing

        End If

        writer.Close()


        ' Job_Isok starts False and becomes True when either pass returned rows.
        If Job_Isok = True Then
            lblinfo.Text = " 입퇴원정보 추출이 완료되었습니다"
        Else
            lblinfo.Text = " 추출할 입퇴원정보가 없습니다."
        End If


    End Sub
    ''' <summary>
    ''' Keeps only characters that IsNumeric accepts one at a time, which are the digits, so
    ''' separators and spaces are dropped; for example, "12-34 (5)" becomes "12345".
    ''' </summary>
    Private Function MunjaCheck(ByVal temp As String) As String

        Dim Check_temp As String
        Dim ItLen As Integer
        Dim i As Integer

        Check_temp = ""
        ItLen = Len(temp)

        For i = 1 To ItLen
            If IsNumeric(Mid(temp, i, 1)) = True Then
                Check_temp = Check_temp & Mid(temp, i, 1)
            End If
        Next i

        Return Check_temp

    End Function

    ''' <summary>
    ''' Uploads the customer, receipt and history files in that order, under today's names, to the
    ''' FTP location from SuClient.ini or a built-in default host. Credentials come from the same
    ''' section. A failure in either of the first two uploads ends the method, so later files are
    ''' not sent; a failure in the third is only reported.
    ''' </summary>
    Private Sub SendFTP()

        Dim ftp As String = "ftp://203.0.113.10"
        Dim ftpSetting As String = clientSetupRead("0002", "FTP")
        If ftpSetting <> "" Then ftp = ftpSetting
        Dim userName As String = clientSetupRead("0002", "FTPUSER")
        Dim password As String = clientSetupRead("0002", "FTPPWD")

        Dim Job_date As String
        Dim strCustomerFile As String
        Dim strReceiptFile As String
        Dim strHistoryFile As String
        Dim FilePath As String
        Dim strCustomerPath As String
        Dim strReceiptPath As String
        Dim strHistoryPath As String

        ErrLog("sendftp")

        Job_date = Format(Now(), "yyyyMMdd")
        strCustomerFile = "customer_" & Job_date & ".txt"
        strReceiptFile = "receipt_" & Job_date & ".txt"
        strHistoryFile = "enter_hospital_" & Job_date & ".txt"
        FilePath = Application.StartupPath & "\callcenter\"
        strCustomerPath = FilePath & strCustomerFile
        strReceiptPath = FilePath & strReceiptFile
        strHistoryPath = FilePath & strHistoryFile


        Try
            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(ftp & "/" & strCustomerFile), FtpWebRequest)
            ' 인증 정보 설정
            request.Credentials = New NetworkCredential(userName, password)
            request.Method = WebRequestMethods.Ftp.UploadFile
            ' Requests explicit TLS on the control and data connections; a server without it makes
            ' GetRequestStream throw, which the Catch below handles.
            request.EnableSsl = True

            ' 파일 complete path에서 파일을 읽기위해서 스트림설정
            Using cmdStream = File.OpenRead(strCustomerPath)
                ' 전송에 관련된 스트림 설정
                Using requestStream = request.GetRequestStream
                    ' Closing the request stream at End Using completes the upload of the copied
                    ' bytes.
                    cmdStream.CopyTo(requestStream)
                End Using
            End Using

            '' 파일 전송 완료.
        Catch ex As Exception
            ' A failure here, including a missing file when no rows were exported, shows a message
            ' (in the unattended run, writes it to the log) and skips the remaining uploads.
            If Daily(1) = "1" Then ErrLog(ex.Message) Else MessageBox.Show(ex.Message)
            Exit Sub
        End Try


        Try
            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(ftp & "/" & strReceiptFile), FtpWebRequest)
            ' 인증 정보 설정
            request.Credentials = New NetworkCredential(userName, password)
            request.Method = WebRequestMethods.Ftp.UploadFile
            request.EnableSsl = True

            ' 파일 complete path에서 파일을 읽기위해서 스트림설정
            Using cmdStream = File.OpenRead(strReceiptPath)
                ' 전송에 관련된 스트림 설정
                Using requestStream = request.GetRequestStream
                    cmdStream.CopyTo(requestStream)
                End Using
            End Using

            '' 파일 전송 완료.
        Catch ex As Exception
            ' Stopping here means the history file is not uploaded after a receipt upload fails.
            If Daily(1) = "1" Then ErrLog(ex.Message) Else MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Try
            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(ftp & "/" & strHistoryFile), FtpWebRequest)
            ' 인증 정보 설정
            request.Credentials = New NetworkCredential(userName, password)
            request.Method = WebRequestMethods.Ftp.UploadFile
            request.EnableSsl = True

            ' 파일 complete path에서 파일을 읽기위해서 스트림설정
            Using cmdStream = File.OpenRead(strHistoryPath)
                ' 전송에 관련된 스트림 설정
                Using requestStream = request.GetRequestStream
                    cmdStream.CopyTo(requestStream)
                End Using
            End Using

            '' 파일 전송 완료.
        Catch ex As Exception
            If Daily(1) = "1" Then ErrLog(ex.Message) Else MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Closing raises FormClosed, which releases the connection.
    ''' </summary>
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close path, including DailyJob's automatic close, and closes the shared
    ''' connection.
    ''' </summary>
    Private Sub frmCallCenter_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        dbCon.Close()
        dbCon = Nothing

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' 에러 로그 작성
    '''   Application.StartupPath\Log\yyyy\yyyyMMdd\어셈블리명.txt
    ''' </summary>
    ''' <param name="Message">작성할 로그 문자열</param>
    Public Sub ErrLog(Message As String)
        ' Frame 1 is the caller, logged as Type.Method; frame 0 is ErrLog itself and only supplies
        ' the assembly name used as the file name. Each call appends one tab-separated line
        ' holding a timestamp, the caller and the message, creating the dated folder as needed.
        ' Any exception is swallowed, so logging never interrupts an export or upload.
        Dim trace As StackTrace = New StackTrace()
        Dim frame As StackFrame = trace.GetFrame(1)

        Dim LogPath As String = Application.StartupPath & "\Log\" & DateTime.Now.ToString("yyyy") & "\" & DateTime.Now.ToString("yyyyMMdd")
        Dim fileName As String = trace.GetFrame(0).GetMethod().ReflectedType.Assembly.GetName().Name & ".txt"
        Dim logMethod As String = frame.GetMethod().ReflectedType.Name & "." & frame.GetMethod().Name

        Try
            If Not Directory.Exists(LogPath) Then
                Directory.CreateDirectory(LogPath)
            End If

            Dim sw As New StreamWriter(LogPath + "\" + fileName, True)
            sw.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & logMethod & vbTab & Message)
            sw.Close()
        Catch ex As Exception
        End Try

    End Sub

End Class
