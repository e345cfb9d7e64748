Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Data.Odbc

Module modUpdate

    ''' <summary>
    ''' Opened by HospConnection from the server and port in SuClient.ini. Most local reads and
    ''' writes go through it, and My_SELECT and My_EXECUTE switch its current database on the fly.
    ''' </summary>
    Friend MainConnection As MySqlConnection
    ''' <summary>
    ''' Opened by ClickConnection to the host in the ClickServer setting on port 3108, and queried
    ''' in the "cpm" database. It stays Nothing in HospFile mode, because Main never calls
    ''' ClickConnection then.
    ''' </summary>
    Friend ServerConnection As MySqlConnection

    ''' <summary>
    ''' Shared by every routine in the module. SettingRead_SuClient fills it first and
    ''' SettingRead_ServerSetup fills it second. Main may then switch FileTable, VersionTable and
    ''' Arg to the hptest set, so it must not be read for table names before that point.
    ''' </summary>
    Friend setR As SetupRecord
    Structure SetupRecord
        Dim DbDir As String
        Dim Server As String
        Dim Port As String
        Dim ClientVersion As String
        Dim Test As Boolean
        Dim FileTable As String
        Dim VersionTable As String
        Dim YoyangNo As String
        Dim Sangho As String
        Dim ServerVersion As String
        Dim GongjiComputer As String
        Dim Arg As String
        Dim TestUpdate As Boolean
        Dim UpdatePath As String
        Dim DeletePath As String
        Dim myUID As String
        Dim ServerPassword As String
        Dim ServerIp As String
    End Structure

    ''' <summary>
    ''' Mirrors the ef_ columns of the file tables. File holds the raw ef_file blob, which
    ''' eClickFilesDownLoad passes to DecompressFile_FromByte rather than writing it as it is.
    ''' </summary>
    Friend Structure eclickfilesRecord
        Dim FileName As String
        Dim Path As String
        Dim Version As String
        Dim FileVersion As String
        Dim LastWriteTime As Date
        Dim File() As Byte
        Dim fByte As Integer
        Dim Etc1 As String
        Dim Etc2 As String
        Dim Etc3 As String
        Dim Etc4 As String
        Dim Etc5 As String
    End Structure

    Friend Structure ProgramListRecord
        Dim proMyung As String
        Dim Version As String
        Dim inDate As Date
        Dim LastWriteTime As String
    End Structure

    ''' <summary>
    ''' These are the ANSI forms of the INI API. clientSetupRead and IniFile_Read give them a
    ''' 255-character buffer, so returned values are cut at 254 characters.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Used only by FindWindowClose, to locate a top-level window and post a close request to it.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal WParam As IntPtr, ByVal LParam As IntPtr) As Integer
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String,
     ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Nothing becomes an empty string, so concatenated SQL gets '' rather than failing. Quote
    ''' characters are escaped for use inside single-quoted literals. Table names built from setR
    ''' are concatenated directly and do not pass through here.
    ''' </summary>
    Private Function SqlEscape(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return MySqlHelper.EscapeString(value)
    End Function

    ''' <summary>
    ''' Returns True only when the column exists as a varchar of exactly charLength. A missing
    ''' column, a different type, or varchar(50) when 70 is asked for all give False. The query runs
    ''' against information_schema after switching MainConnection to the "mysql" database.
    ''' </summary>
    Private Function IsColumnTypeExists(ByVal databaseName As String,
                                        ByVal tableName As String,
                                        ByVal columnName As String,
                                        charLength As Integer) As Boolean
        Dim sSql As String
        Dim result As Boolean

        sSql = String.Format("
SELECT DATA_TYPE, CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS 
WHERE TABLE_SCHEMA = '{0}' AND TABLE_NAME = '{1}' AND COLUMN_NAME = '{2}'
AND DATA_TYPE = 'varchar' AND CHARACTER_MAXIMUM_LENGTH = {3}",
                               databaseName, tableName, columnName, charLength)

        Using dt As DataTable = My_SELECT(MainConnection, sSql, "mysql")
            result = dt.Rows.Count > 0

        End Using

        Return result

    End Function

    ''' <summary>
    ''' Widens eclickfiles.ef_filename in the cs2002 database to varchar(70). It works on that fixed
    ''' table whatever setR.FileTable holds. TableCreate_eclickfiles creates the column at 50 and
    ''' runs after this in Main, so a freshly created table is widened on the next run.
    ''' </summary>
    Private Sub AlterTable()
        Try

            Dim databaseName As String = "cs2002"
            Dim tableName As String = "eclickfiles"
            Dim columnName As String = "ef_filename"
            Dim desiredCharLength As Integer = 70


            ' For example, a column currently varchar(50) makes the check False and the ALTER
            ' runs. A column already varchar(70) skips it, so repeated startups do not rebuild the
            ' table.
            If Not IsColumnTypeExists(databaseName, tableName, columnName, desiredCharLength) Then
                Dim sSql As String = String.Format("
ALTER TABLE {0} 
MODIFY COLUMN {1} VARCHAR({2}) Not NULL",
                               tableName, columnName, desiredCharLength)

                My_EXECUTE(MainConnection, sSql, "cs2002")
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Checks the remote cs table for this site's code (YoyangNo) and returns True only if the
    ''' first matching row has cs_testupdate = "1". Dates are compared as yyyyMMdd text, which sorts
    ''' the same as calendar order. A blank cs_lymd or cs_jungji counts as no limit.
    ''' </summary>
    Public Function CPMTestUpChk() As Boolean
        Dim sSql As String
        Dim D_Today As String = Now.ToString("yyyyMMdd")

        sSql = String.Format(" SELECT cs_testupdate FROM cs WHERE cs_gubun = '001'
AND (cs_lymd >= '{0}' OR cs_lymd = '' )
AND (cs_jungji >= '{1}' or cs_jungji = '')
AND cs_etc15 <> '1'
AND cs_code = '{2}' ", D_Today, D_Today, SqlEscape(setR.YoyangNo))

        Dim reDt As DataTable = My_SELECT(ServerConnection, sSql, "cpm")
        If reDt.Rows.Count <> 0 Then
            If Trim(reDt.Rows(0)("cs_testupdate") & "") = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' STAThread is required because the Case Else branch runs a Windows Forms message loop.
    ''' </summary>
    <STAThread()>
    Sub Main()

        ' Element 0 is the program path, so arguments(1) is the first real argument. With no
        ' argument the mode is "A", the only mode in which the connection routines show a failure
        ' message box.
        Dim arguments As String() = Environment.GetCommandLineArgs()

        If UBound(arguments) > 0 Then
            setR.Arg = arguments(1)
        Else
            setR.Arg = "A"
        End If

        ' Downloaded files are unpacked into update, and files they replace are moved into
        ' DeletedFiles with a timestamp suffix. Both folders must exist before any download or
        ' move.
        setR.UpdatePath = Application.StartupPath & "\update"
        setR.DeletePath = Application.StartupPath & "\DeletedFiles"

        If Not IO.Directory.Exists(setR.UpdatePath) Then
            IO.Directory.CreateDirectory(setR.UpdatePath)
        End If

        If Not IO.Directory.Exists(setR.DeletePath) Then
            IO.Directory.CreateDirectory(setR.DeletePath)
        End If

        ' The order matters. HospConnection needs Server and Port from the INI file, and
        ' SettingRead_ServerSetup queries MainConnection, so it can only run after that connection
        ' is open.
        SettingRead_SuClient()
        If Not HospConnection() Then Exit Sub
        SettingRead_ServerSetup()

        ' HospFile mode never opens the remote connection or widens the column. The test-update
        ' check below is skipped for the same reason, since it needs ServerConnection.
        If setR.Arg <> "HospFile" Then
            If Not ClickConnection() Then Exit Sub
            AlterTable()
        End If

        ' Sites flagged for test updates switch to the _hptest tables and INI key 149. Arg becomes
        ' "HpTest", which sends the Select below to the form branch. When the server has no
        ' version, GetLatestVersionByServer returns Nothing, which VB treats as equal to "". The
        ' site is then seeded with "V00010000" in the INI file before the server-side setup row is
        ' written.
        If setR.Arg <> "HospFile" AndAlso CPMTestUpChk() Then
            setR.TestUpdate = True
            setR.FileTable = "eclickfiles_hptest"
            setR.VersionTable = "versionlist_hptest"
            setR.Arg = "HpTest"
            setR.ClientVersion = clientSetupRead("0002", "149")
            Dim ServerLatestVersionHpTest As String = GetLatestVersionByServer(True)
            If ServerLatestVersionHpTest = "" Then
                ServerLatestVersionHpTest = "V00010000"
                SetupUpdateHpTest(False, ServerLatestVersionHpTest)
                setR.ClientVersion = clientSetupRead("0002", "149")
            End If
            SetupUpdateHpTest(True, ServerLatestVersionHpTest)
        End If

        ' Runs after the table names are final, so it creates whichever file table this session
        ' will use.
        TableCreate_eclickfiles()

        ' Late-bound through Option Strict Off. Check must return 1 for the update to proceed, and
        ' "C1" mode asks it to stay silent. If the file or class is absent, obj is Nothing and the
        ' check is skipped entirely.
        Dim obj As Object = DllReflection("pelnodexMain.exe", "ClickAS")
        If obj IsNot Nothing Then
            If obj.Check(YoyangKiho:=setR.YoyangNo, maCon:=ServerConnection, showMessage:=UCase(setR.Arg) <> "C1") <> 1 Then
                GoTo Exithpp
            End If
        End If

        Select Case UCase(setR.Arg)
            ' Unattended path. Get_FileList copies changed file rows from the server into the
            ' local table. Each copied row is then only checked with FileCreate False, so no files
            ' are written to disk here.
            Case "C1"
                Dim serverLatestVer As String
                Dim List1 As List(Of eclickfilesRecord) = Get_FileList(, AllDown:=False)
                If List1.Count > 0 Then
                    For i As Integer = 0 To List1.Count - 1
                        eClickFilesDownLoad(List1(i), False)
                    Next
                End If

                ' Copies newer version rows from the server into the local version table and
                ' returns their numbers, which drive the setup update and the proupdate records
                ' below.
                Dim ListServerVer As List(Of String) = GetList_Version(True, setR.ServerVersion)

                ' Runs after GetList_Version so that newly copied version rows are already local
                ' when GetDic_Conversion reads them.
                VersionConversion(GetDic_Conversion)

                ' Enumerable.Max returns Nothing for an empty list of strings. SetupUpdate then
                ' exits because Nothing equals "". With {"V00021500","V00021501"} the result is
                ' "V00021501".
                serverLatestVer = ListServerVer.Max

                SetupUpdate(True, serverLatestVer)
                ServerVersionInsert(ListServerVer)
                Clear_Directory(setR.DeletePath)

            Case Else
                Application.Run(frmMainUpdate)

        End Select

' Reached both by the GoTo when Check refuses the update and by normal fall-through. ConClose
' takes its argument ByRef, so both module fields end up Nothing.
Exithpp:

        ConClose(MainConnection)
        ConClose(ServerConnection)

    End Sub

    ''' <summary>
    ''' Builds a map from version to conversion text. It covers local version rows above V00021420
    ''' that have a conversion, are not yet marked done in vl_etc1, and are dated within the last
    ''' three months. Dictionary.Add throws if the same trimmed version appears twice.
    ''' </summary>
    Friend Function GetDic_Conversion() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim sSql As String
        Dim Dt As DataTable

        sSql = " SELECT vl_version, vl_conversion FROM " & setR.VersionTable
        sSql += " WHERE vl_gubun = '001' "
        ' Versions compare as text. The literals here share the V-plus-eight-digit shape, and text
        ' order matches numeric order only while that width holds.
        sSql += " AND vl_version > 'V00021420' "
        sSql += " AND IFNULL(vl_conversion, '') <> '' "
        sSql += " AND IFNULL(vl_etc1, '') <> '1' "
        sSql += " AND vl_date >= DATE_ADD(now() , INTERVAL -3 MONTH) "

        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count > 0 Then
            For Each R As DataRow In Dt.Rows
                result.Add(Trim(R("vl_version") & ""), Trim(R("vl_conversion") & ""))
            Next
        End If

        Dt.Dispose() : Dt = Nothing

        Return result

    End Function

    ''' <summary>
    ''' Returns False after closing the half-made connection, which lets Main exit at once. A
    ''' message appears only in mode "A".
    ''' </summary>
    Private Function HospConnection() As Boolean
        If Not myConnection(MainConnection, setR.Server, setR.Port, "csuser", "<HOSPITAL_DB_PASSWORD>") Then
            ConClose(MainConnection)
            If setR.Arg = "A" Then
                MsgBox("병원 서버 데이터베이스 연결에 실패하였습니다.")
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Closes both connections on failure, so Main can exit without cleaning up itself.
    ''' </summary>
    Private Function ClickConnection() As Boolean
        If Not myConnection(ServerConnection, My.MySettings.Default.ClickServer, "3108", "root", "<VENDOR_DB_PASSWORD>") Then
            ConClose(MainConnection)
            ConClose(ServerConnection)
            If setR.Arg = "A" Then
                MsgBox("예시시스템 서버 데이터베이스 연결에 실패하였습니다.")
            End If
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the local connection settings, using defaults for blank INI values. A value in key 148
    ''' starting with "Y" selects the _test file and version tables. Main may later override these
    ''' with the _hptest tables.
    ''' </summary>
    Private Sub SettingRead_SuClient()
        With setR
            .DbDir = clientSetupRead("0002", "04")
            If Trim(.DbDir) = "" Then .DbDir = "cs2002"
            .Server = clientSetupRead("0002", "02")
            If Trim(.Server) = "" Then .Server = "LOCALHOST"
            .Port = clientSetupRead("0002", "106")
            If Trim(.Port) = "" Then .Port = "3106"
            .ClientVersion = clientSetupRead("0002", "150")
            .Test = Left(clientSetupRead("0002", "148"), 1) = "Y"
            If .Test Then
                .FileTable = "eclickfiles_test"
                .VersionTable = "versionlist_test"
            Else
                .FileTable = "eclickfiles"
                .VersionTable = "versionlist"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Setup row 00/098 holds the version last applied on the server side, and SetupUpdate(True, …)
    ''' writes to the same row.
    ''' </summary>
    Private Sub SettingRead_ServerSetup()
        With setR
            .YoyangNo = ServerSetupRead("01", "001")
            .Sangho = ServerSetupRead("01", "005")
            .ServerVersion = ServerSetupRead("00", "098")
            .GongjiComputer = ServerSetupRead("00", "125")
            .ServerIp = ServerSetupRead("00", "083")
            .myUID = ServerSetupRead("00", "085")
            .ServerPassword = ServerSetupRead("00", "086")
        End With
    End Sub

    ''' <summary>
    ''' A missing key or section yields an empty string, because the default passed to the API is
    ''' "".
    ''' </summary>
    Public Function clientSetupRead(ByVal iniSec As String, ByVal iniCode As String) As String
        Dim IniFileName As String = Application.StartupPath + "\SuClient.ini"
        Dim StrData As StringBuilder = New StringBuilder(255)
        Dim DefaultValue As String = ""

        GetPrivateProfileString(iniSec, iniCode, DefaultValue, StrData, 255, IniFileName)

        Return StrData.ToString

    End Function

    ''' <summary>
    ''' Writes the value as text, creating the section or key when it is absent.
    ''' </summary>
    Public Sub IniFile_Write(ByVal iniFile As String, ByVal section As String, ByVal key As String, ByVal value As String)
        WritePrivateProfileString(section, key, value, iniFile)
    End Sub

    Public Function IniFile_Read(ByVal iniFile As String, ByVal iniSec As String, ByVal iniCode As String) As String
        Dim StrData As StringBuilder = New StringBuilder(255)
        Dim DefaultValue As String = ""

        GetPrivateProfileString(iniSec, iniCode, DefaultValue, StrData, 255, iniFile)

        Return StrData.ToString

    End Function

    ''' <summary>
    ''' Returns the trimmed su_value of the first matching row, or "" when there is none. The result
    ''' is assigned through the function name.
    ''' </summary>
    Public Function ServerSetupRead(ByVal Saup As String, ByVal SuNo As String) As String

        Dim sSql As String
        Dim Dt As DataTable

        sSql = " SELECT su_no, su_value FROM setup "
        sSql += " WHERE su_kwamok = '" & SqlEscape(Saup) & "' "
        sSql += " AND su_no = '" & SqlEscape(SuNo) & "' "

        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count = 0 Then
            ServerSetupRead = ""
        Else
            ServerSetupRead = Trim(Dt.Rows(0)("su_value") & "")
        End If

        Dt = Nothing

    End Function

    ''' <summary>
    ''' Tries to open the connection up to seven times: the first attempt plus six retries, each
    ''' after a 3-second sleep. That is about 18 seconds of waiting before it returns False. The
    ''' connection string names no database, so later calls select one through ChangeDatabase.
    ''' </summary>
    Private Function myConnection(ByRef Con As MySqlConnection, ByVal Server As String, ByVal Port As String, ByVal UID As String, ByVal Pwd As String) As Boolean
        Dim conString As String
        Dim cCnt As Integer = 0

        While True
            Try
                conString = "SERVER=" & Server & ";"
                conString = conString & "PORT=" & Port & ";"
                conString = conString & "UID=" & UID & ";"
                conString = conString & "PWD=" & Pwd & ";"
                conString = conString & "ALLOW USER VARIABLES=TRUE;"

                Con = New MySqlConnection
                Con.ConnectionString = conString
                Con.Open()
                Exit While
            Catch ex As Exception
                If cCnt < 6 Then
                    cCnt += 1
                    Thread.Sleep(3000)
                    Continue While
                Else
                    Return False
                End If
            End Try
        End While

        Return True

    End Function

    ''' <summary>
    ''' Switches the shared connection's current database when it differs, ignoring case, and the
    ''' switch stays in effect for later callers. The command timeout is 300 seconds. The whole
    ''' result is loaded into a new DataTable that the caller owns.
    ''' </summary>
    Public Function My_SELECT(ByVal tCon As MySqlConnection, ByVal SQuery As String, Optional ByVal DBNm As String = "") As DataTable

        Dim Da As New MySqlDataAdapter
        Dim Cmd As New MySqlCommand With {
            .CommandTimeout = 300
        }
        Dim Dt As New DataTable

        Cmd.Connection = tCon

        If UCase(tCon.Database) <> UCase(DBNm) Then
            tCon.ChangeDatabase(DBNm)
        End If

        Cmd.CommandText = SQuery
        Da.SelectCommand = Cmd

        Da.Fill(Dt)

        Return Dt

    End Function

    ''' <summary>
    ''' Works like My_SELECT, including the persistent database switch, but runs the statement
    ''' without returning rows.
    ''' </summary>
    Public Sub My_EXECUTE(ByVal tCon As MySqlConnection, ByVal SQuery As String, Optional ByVal DBNm As String = "")


        Dim Cmd As New MySqlCommand With {
            .CommandTimeout = 300,
            .Connection = tCon
        }

        If UCase(tCon.Database) <> UCase(DBNm) Then
            tCon.ChangeDatabase(DBNm)
        End If

        Cmd.CommandText = SQuery
        Cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Accepts any object late-bound and closes it only when open. Setting the ByRef argument to
    ''' Nothing makes a second call on the same field do nothing.
    ''' </summary>
    Friend Sub ConClose(ByRef Con As Object)
        If Con IsNot Nothing Then
            If Con.State = ConnectionState.Open Then
                Con.Close()
            End If
            Con.Dispose()
        End If
        Con = Nothing
    End Sub

    ''' <summary>
    ''' The SQL must contain exactly one "?" placeholder, which is bound to Buffer. Callers use it
    ''' for ef_file and vl_convfile. The database name is compared case-sensitively here, unlike
    ''' My_SELECT. Errors are shown in a message box and not rethrown, so callers continue as if the
    ''' write succeeded.
    ''' </summary>
    Public Sub byteToBlobField(ByVal tCon As MySqlConnection, ByVal Sql As String, ByVal Buffer As Byte(), Optional ByVal DBName As String = "cpm")
        Dim cmd As MySqlCommand = New MySqlCommand
        cmd.Parameters.Add("?", MySqlDbType.Binary).Value = Buffer
        If tCon.Database <> DBName Then tCon.ChangeDatabase(DBName)
        cmd.Connection = tCon
        cmd.CommandText = Sql
        cmd.CommandType = CommandType.Text
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the blob from the server's file table by file name and path, the key columns of the
    ''' table layout in TableCreate_eclickfiles. Returns Nothing when no row matches.
    ''' </summary>
    Private Function GetBuf_File(ByVal efR As eclickfilesRecord) As Byte()

        Dim Buf As Byte() = Nothing
        Dim sSql As String

        sSql = " SELECT ef_file FROM " & setR.FileTable
        sSql += " WHERE ef_filename = '" & SqlEscape(efR.FileName) & "' "
        sSql += " AND ef_path = '" & SqlEscape(efR.Path) & "' "

        Dim Dt As DataTable = My_SELECT(ServerConnection, sSql, "cpm")

        If Dt.Rows.Count > 0 Then
            Buf = Dt.Rows(0)("ef_file")
        End If

        Dt.Dispose() : Dt = Nothing

        Return Buf

    End Function

    ''' <summary>
    ''' Appends the name as one UTF-8 line to temp\test.txt under the startup folder.
    ''' </summary>
    Private Sub TestWr(ByVal fileName As String)
        Using writer As New System.IO.StreamWriter(String.Format("{0}\temp\test.txt", Application.StartupPath), True, System.Text.Encoding.UTF8)
            writer.WriteLine(fileName)
        End Using
    End Sub

    ''' <summary>
    ''' The file table's key is file name plus path, so one file name can have rows under several
    ''' paths. When it does, every row except the one with the highest version is deleted. Up to ten
    ''' older rows are removed per call.
    ''' </summary>
    Private Sub LocalListChk(ByVal efR As eclickfilesRecord)
        Dim sSql As String
        Dim Dt As DataTable
        Dim R As DataRow

        '- 같은 파일명이 이전버전이 있으면 전부 삭제 후 업데이트
        sSql = String.Format(" SELECT 1 FROM {0} 
             WHERE ef_filename = '{1}'
             AND ef_version > 'V00000000' ", setR.FileTable, SqlEscape(efR.FileName))

        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        ' With zero or one versioned row there is nothing to prune.
        If Dt.Rows.Count <= 1 Then
            Exit Sub
        End If

        ' OFFSET 1 skips the newest row. For rows V00000001, V00000002 and V00000003 it returns
        ' the first two, and those are the rows deleted.
        sSql = String.Format(" SELECT ef_filename, ef_version, ef_path FROM {0} 
             WHERE ef_filename = '{1}'
             AND ef_version > 'V00000000' 
             ORDER BY ef_version desc limit 10 offset 1", setR.FileTable, SqlEscape(efR.FileName))

        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count = 0 Then
            Exit Sub
        End If

        For Each R In Dt.Rows
            Dim sr As New eclickfilesRecord
            sr.FileName = R("ef_filename")
            sr.Version = R("ef_version")
            sr.Path = R("ef_path")

            sSql = String.Format(" DELETE FROM {0}
                   WHERE ef_filename = '{1}'
                   AND ef_version = '{2}'
                   AND ef_path = '{3}' ", setR.FileTable, SqlEscape(sr.FileName), SqlEscape(sr.Version), SqlEscape(sr.Path))

            My_EXECUTE(MainConnection, sSql, setR.DbDir)

        Next


    End Sub

    ''' <summary>
    ''' Reads every versioned row from the server's file table. Each file name is pruned locally
    ''' first. Then the row is copied, with its blob, into the local table when AllDown is set or no
    ''' identical local row exists. Only copied rows are returned. ListClientVer, when given,
    ''' collects the versions of all rows, copied or not.
    ''' </summary>
    Friend Function Get_FileList(Optional ByRef ListClientVer As List(Of String) = Nothing,
                                 Optional Bar1 As DevComponents.DotNetBar.Controls.ProgressBarX = Nothing,
                                 Optional AllDown As Boolean = False) As List(Of eclickfilesRecord)

        Dim List1 As New List(Of eclickfilesRecord)
        Dim Dt As DataTable
        Dim sSql As String
        Dim efR As eclickfilesRecord
        Dim R As DataRow

        sSql = " SELECT ef_filename, ef_path, ef_version, ef_fileversion, ef_lastwritetime, ef_byte, ef_etc1, ef_etc2, ef_etc3, ef_etc4, ef_etc5 FROM " & setR.FileTable
        sSql += " WHERE ef_version > 'V00000000' "

        Dt = My_SELECT(ServerConnection, sSql, "cpm")


        If Dt.Rows.Count > 0 Then
            Dim TotalCount As Integer = Dt.Rows.Count
            Dim iCount As Integer = 0

            For Each R In Dt.Rows
                efR = New eclickfilesRecord
                efR.FileName = R("ef_filename")
                efR.Path = Trim(R("ef_path"))
                efR.Version = R("ef_version")
                efR.FileVersion = R("ef_fileversion")
                efR.LastWriteTime = R("ef_lastwritetime")
                efR.fByte = R("ef_byte")
                efR.Etc1 = R("ef_etc1")
                efR.Etc2 = R("ef_etc2")
                efR.Etc3 = R("ef_etc3")
                efR.Etc4 = R("ef_etc4")
                efR.Etc5 = R("ef_etc5")

                '- 같은 파일명을 지울것들이 있으면 전부 삭제
                LocalListChk(efR)


                ' Or does not short-circuit, so eClickFiles_DataExists runs even when AllDown is
                ' True.
                If AllDown Or Not eClickFiles_DataExists(efR) Then

                    efR.File = GetBuf_File(efR)

                    ' REPLACE overwrites any local row with the same file name and path, so the
                    ' local copy always ends up matching the server's row.
                    sSql = " REPLACE " & setR.FileTable & " SET "
                    sSql += " ef_filename = '" & SqlEscape(efR.FileName) & "', "
                    sSql += " ef_path = '" & SqlEscape(efR.Path) & "', "
                    sSql += " ef_version = '" & SqlEscape(efR.Version) & "', "
                    sSql += " ef_fileversion = '" & SqlEscape(efR.FileVersion) & "', "
                    ' Seconds precision with this exact format keeps the stored value comparable
                    ' with the text eClickFiles_DataExists builds.
                    sSql += " ef_lastwritetime = '" & Format(efR.LastWriteTime, "yyyy-MM-dd HH:mm:ss") & "', "
                    sSql += " ef_file = ?, "
                    sSql += " ef_byte = " & efR.fByte & ", "
                    sSql += " ef_etc1 = '" & SqlEscape(efR.Etc1) & "', "
                    sSql += " ef_etc2 = '" & SqlEscape(efR.Etc2) & "', "
                    sSql += " ef_etc3 = '" & SqlEscape(efR.Etc3) & "', "
                    sSql += " ef_etc4 = '" & SqlEscape(efR.Etc4) & "', "
                    sSql += " ef_etc5 = '" & SqlEscape(efR.Etc5) & "' "

                    byteToBlobField(MainConnection, sSql, efR.File, setR.DbDir)

                    List1.Add(efR)

                End If

                If Bar1 IsNot Nothing Then
                    iCount += 1
                    ' For example, after 3 of 8 rows the bar shows Int(37.5) = 37.
                    Bar1.Value = Int(iCount / TotalCount * 100)
                    Bar1.Refresh()
                End If

                If ListClientVer IsNot Nothing Then ListClientVer.Add(efR.Version)
            Next
        End If

        Dt.Dispose() : Dt = Nothing

        Return List1

    End Function

    ''' <summary>
    ''' A row counts as present only if name, path, version, timestamp and byte count all match. A
    ''' file re-sent under the same version but with a different size or timestamp is therefore
    ''' copied again.
    ''' </summary>
    Private Function eClickFiles_DataExists(ByVal efR As eclickfilesRecord) As Boolean
        Dim result As Boolean = False
        Dim Dt As DataTable
        Dim sSql As String

        sSql = " SELECT 1 FROM " & setR.FileTable
        sSql += " WHERE ef_filename = '" & SqlEscape(efR.FileName) & "' "
        sSql += " AND ef_path = '" & SqlEscape(efR.Path) & "' "
        sSql += " AND ef_version = '" & SqlEscape(efR.Version) & "' "
        sSql += " AND ef_lastwritetime = '" & Format(efR.LastWriteTime, "yyyy-MM-dd HH:mm:ss") & "' "
        sSql += " AND ef_byte = " & efR.fByte & " "


        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count > 0 Then
            result = True
        Else
            result = False
        End If

        Dt.Dispose()

        Return result

    End Function

    ''' <summary>
    ''' Reads the blob from the local table by name, path and version. With FileCreate False it only
    ''' reports whether the row exists. Otherwise it moves the old file aside, unpacks the blob into
    ''' the update folder, stamps the stored write time, and copies the file into the program
    ''' folder.
    ''' </summary>
    Friend Function eClickFilesDownLoad(ByVal efR As eclickfilesRecord, Optional FileCreate As Boolean = True) As Boolean
        Dim result As Boolean = False
        Dim Buf As Byte()
        Dim sSql As String, Dt As DataTable

        sSql = "SELECT ef_file FROM " & setR.FileTable
        sSql += " WHERE ef_filename = '" & SqlEscape(efR.FileName) & "' "
        sSql += " AND ef_path = '" & SqlEscape(efR.Path) & "' "
        sSql += " AND ef_version = '" & SqlEscape(efR.Version) & "' "

        ' Reads the local table, so Get_FileList must have copied the row first.
        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count > 0 Then
            Try
                Buf = Dt.Rows(0)("ef_file")

                If FileCreate Then
                    Dim FilePath As String = setR.UpdatePath & "\" & efR.FileName
                    GotoDeletedFiles(FilePath)
                    DecompressFile_FromByte(Buf, FilePath)
                    File.SetLastWriteTime(FilePath, efR.LastWriteTime)

                    If Trim(efR.Path) <> "" Then
                        ' Path is appended straight after StartupPath. A stored path such as
                        ' "\sub" therefore places the file in the sub folder, and a blank path
                        ' leaves it only in the update folder.
                        FileSetup(False, Application.StartupPath & efR.Path & "\" & efR.FileName, FilePath)
                    End If

                End If
                ' DecompressFile_FromByte handles its own errors. A failed unpack shows a message
                ' but still reaches this line and reports success.
                result = True
            Catch ex As Exception
                result = False
            End Try
        End If

        Dt.Dispose() : Dt = Nothing
        Return result

    End Function

    ''' <summary>
    ''' Moves the file into DeletedFiles with a millisecond timestamp appended, so "a.dll" becomes
    ''' "a.dll" followed by yyyyMMddHHmmssfff. Returns True when there is no file to move, and False
    ''' only when the move throws.
    ''' </summary>
    Friend Function GotoDeletedFiles(ByVal FilePath As String) As Boolean
        Dim DeletedFile As String

        Try
            If File.Exists(FilePath) Then
                Dim sp As String() = Split(FilePath, "\")
                Dim FN = sp(UBound(sp))

                DeletedFile = setR.DeletePath & "\" & FN & Format(DateTime.Now, "yyyyMMddHHmmssfff")
                IO.File.Move(FilePath, DeletedFile)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Copies the downloaded file over the installed one, with up to eight attempts 100 ms apart.
    ''' From the second attempt on, the installed file is first moved into DeletedFiles. Returns
    ''' True without copying when UpFilePath is missing. With CopyOnlyMainFileExists set, it returns
    ''' False when nothing is installed yet.
    ''' </summary>
    Friend Function FileSetup(ByVal CopyOnlyMainFileExists As Boolean, ByVal MainPath As String, ByVal UpFilePath As String) As Boolean
        Dim iCnt As Integer = -1

        If CopyOnlyMainFileExists Then
            If Not File.Exists(MainPath) Then Return False
        End If

        While True
            iCnt += 1
            Try
                Dim DirPath As String = System.IO.Path.GetDirectoryName(MainPath)
                If Not Directory.Exists(DirPath) Then
                    Directory.CreateDirectory(DirPath)
                End If
                If System.IO.File.Exists(UpFilePath) Then
                    If iCnt > 0 Then
                        '버전이 같아도 다운로드한 파일이 신버전이 아닐수도 있어 무조건 카피한다.
                        GotoDeletedFiles(MainPath)
                    End If
                    System.IO.File.Copy(UpFilePath, MainPath, True)
                End If
            Catch ex As Exception
                ' iCnt runs 0 through 7, so the eighth failure returns False after seven sleeps.
                If iCnt < 7 Then
                    Thread.Sleep(100)
                    Continue While
                End If
                Return False
            End Try
            Exit While
        End While

        Return True

    End Function

    ''' <summary>
    ''' Deletes only the files at the top level of the folder. Files that cannot be deleted, for
    ''' example because they are locked, are skipped silently and stay until a later run.
    ''' </summary>
    Friend Sub Clear_Directory(ByVal DirPath As String)
        If Directory.Exists(DirPath) Then
            Dim di As String() = Directory.GetFiles(DirPath)
            For Each F As String In di
                Try
                    System.IO.File.Delete(F)
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Kills processes named CLICKTALK and returns True whatever happens.
    ''' </summary>
    Friend Function ProgramKill() As Boolean
        Try
            KillProcesses("CLICKTALK")
        Catch ex As Exception
        End Try

        Return True

    End Function

    ''' <summary>
    ''' With Test set, it always reads versionlist_hptest whatever setR holds. The highest version
    ''' is chosen by text order. Returns Nothing when the table is empty, which callers compare with
    ''' "".
    ''' </summary>
    Friend Function GetLatestVersionByServer(Optional Test As Boolean = False) As String
        Dim sSql As String, dt As DataTable

        If Test Then
            sSql = " SELECT vl_version FROM versionlist_hptest ORDER BY vl_version DESC LIMIT 1 "
        Else
            sSql = String.Format(" SELECT vl_version FROM {0} ORDER BY vl_version DESC LIMIT 1", setR.VersionTable)
        End If

        dt = My_SELECT(ServerConnection, sSql, "cpm")

        If dt.Rows.Count <> 0 Then
            Return dt.Rows(0)("vl_version")
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns, in ascending order, the versions above Ver from the server or the local version
    ''' table. With Server set, each version missing locally is copied, blob included, into the
    ''' local table. Those copies carry no vl_etc1 mark, which leaves them eligible for
    ''' GetDic_Conversion. The function has no declared type, so callers get the list through late
    ''' binding.
    ''' </summary>
    Friend Function GetList_Version(ByVal Server As Boolean, ByVal Ver As String)
        Dim List As New List(Of String)
        Dim sSql As String, dt As DataTable
        Dim dbName As String
        Dim Base As MySqlConnection

        If Server Then
            Base = ServerConnection
            dbName = "cpm"
        Else
            Base = MainConnection
            dbName = setR.DbDir
        End If

        sSql = String.Format(" SELECT vl_gubun, vl_version, vl_conversion, vl_convfile, vl_subject, vl_note, vl_etc2 FROM {0} 
             WHERE vl_gubun = '001' AND vl_version > '{1}' ORDER BY vl_version ", setR.VersionTable, SqlEscape(Ver))

        dt = My_SELECT(Base, sSql, dbName)

        If dt.Rows.Count > 0 Then
            For Each R As DataRow In dt.Rows
                Dim vl_gubun As String = R("vl_gubun")
                Dim vl_version As String = R("vl_version")
                Dim vl_conversion As String = Trim(R("vl_conversion") & "")
                Dim vl_subject As String = Trim(R("vl_subject") & "")
                Dim vl_note As String = Trim(R("vl_note") & "")
                Dim vl_convfile() As Byte = Nothing
                If Not R.IsNull("vl_convfile") Then
                    vl_convfile = R("vl_convfile")
                End If
                Dim alreadyConv As Boolean = False
                Dim vlExists As Boolean = Verlist_Check(vl_gubun, vl_version, alreadyConv)
                ' Only server reads copy rows, and only rows not yet present locally, so an
                ' earlier local conversion mark is never overwritten.
                If Server AndAlso Not vlExists Then
                    sSql = String.Format("
                    REPLACE {0} SET
                      vl_gubun = '{1}'
                    , vl_version = '{2}'
                    , vl_conversion = '{3}'
                    , vl_convfile = ?
                    , vl_subject = '{4}'
                    , vl_note = '{5}'",
                              setR.VersionTable, SqlEscape(vl_gubun), SqlEscape(vl_version), SqlEscape(vl_conversion), SqlEscape(vl_subject), SqlEscape(vl_note))

                    byteToBlobField(MainConnection, sSql, vl_convfile, setR.DbDir)
                End If

                List.Add(vl_version)
            Next
        End If

        dt.Dispose() : dt = Nothing

        Return List

    End Function

    ''' <summary>
    ''' Returns True when the local version table has the row. AlreadyConv is reset to False first,
    ''' then set when vl_etc1 is "1", so a caller's old value never carries over.
    ''' </summary>
    Private Function Verlist_Check(ByVal Gubun As String, ByVal Version As String, ByRef AlreadyConv As Boolean) As Boolean
        Dim sSql As String, dt As DataTable
        Dim result As Boolean = False

        AlreadyConv = False

        sSql = " SELECT vl_etc1 FROM " & setR.VersionTable
        sSql += " WHERE vl_gubun = '" & SqlEscape(Gubun) & "' "
        sSql += " AND vl_version = '" & SqlEscape(Version) & "' "

        dt = My_SELECT(MainConnection, sSql, setR.DbDir)

        If dt.Rows.Count > 0 Then
            If Trim(dt.Rows(0)("vl_etc1") & "") = "1" Then
                AlreadyConv = True
            End If

            result = True
        End If

        dt.Dispose() : dt = Nothing

        Return result

    End Function

    ''' <summary>
    ''' Records the applied version in setup row 00/098, the row SettingRead_ServerSetup reads, or
    ''' in INI key 150, the one read into ClientVersion. Windows file names ignore case, so
    ''' Suclient.ini is the same file as SuClient.ini. An empty or Nothing version changes nothing.
    ''' </summary>
    Friend Sub SetupUpdate(ByVal Server As Boolean, ByVal Version As String)
        If Version = "" Then Exit Sub

        If Server Then
            Dim Sql As String
            Sql = " UPDATE setup SET su_value = '" & SqlEscape(Version) & "' "
            Sql += " WHERE su_kwamok = '00' " & " AND su_no = '098'"
            My_EXECUTE(MainConnection, Sql, setR.DbDir)
        Else
            IniFile_Write(Application.StartupPath & "\Suclient.ini", "0002", "150", Version)
        End If

    End Sub

    ''' <summary>
    ''' Works like SetupUpdate but for test updates: setup row 00/135 or INI key 149.
    ''' </summary>
    Friend Sub SetupUpdateHpTest(ByVal Server As Boolean, ByVal Version As String)
        If Version = "" Then Exit Sub
        If Server Then
            Dim Sql As String =
            String.Format(" UPDATE setup SET su_value = '{0}'
               WHERE su_kwamok = '00' AND su_no = '135' ", SqlEscape(Version))
            My_EXECUTE(MainConnection, Sql, setR.DbDir)
        Else
            IniFile_Write(Application.StartupPath & "\Suclient.ini", "0002", "149", Version)
        End If

    End Sub
    ''' <summary>
    ''' Skipped for _test setups. Otherwise it adds one remote proupdate row per version for this
    ''' site code, leaving versions already recorded untouched.
    ''' </summary>
    Friend Sub ServerVersionInsert(ByVal ListVer As List(Of String))
        If setR.Test Then Exit Sub

        Dim sSql As String
        Dim Dt As DataTable
        Dim idx As Integer

        For idx = 0 To ListVer.Count - 1
            sSql = " SELECT 1 FROM proupdate "
            sSql += " WHERE p_yoyangkiho = '" & SqlEscape(setR.YoyangNo) & "' "
            sSql += " AND p_version = '" & SqlEscape(ListVer(idx)) & "' "

            Dt = My_SELECT(ServerConnection, sSql, "cpm")

            If Dt.Rows.Count = 0 Then
                sSql = " REPLACE INTO proupdate("
                sSql += " p_yoyangkiho, p_sangho, p_version"
                sSql += " ) VALUES ( "
                sSql += " '" & SqlEscape(setR.YoyangNo) & "', '" & SqlEscape(setR.Sangho) & "', '" & SqlEscape(ListVer(idx)) & "' ) "

                My_EXECUTE(ServerConnection, sSql, "cpm")
            End If

            Dt.Dispose() : Dt = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Downloads the conversion library, then runs each pending conversion through its
    ''' versionConversion method. Successful versions are marked vl_etc1 = '1' locally, so
    ''' GetDic_Conversion drops them next time. An empty dictionary returns before any download.
    ''' </summary>
    Friend Sub VersionConversion(ByVal DicConv As Dictionary(Of String, String), Optional ByVal Bar3 As DevComponents.DotNetBar.Controls.ProgressBarX = Nothing)
        If DicConv.Count = 0 Then Exit Sub

        Dim DownTries As Integer = 0
        Dim DownFileExName As String = Application.StartupPath & "\pelnodexVersionConversion.dll"
        Dim convSettings As New My.MySettings
        Dim CurrentTime As Date = Now

        ' At most six download attempts, each failure followed by a 200 ms sleep. After the sixth
        ' failure the loop ends anyway, and DllReflection then finds no file.
        While True
            Try
                DownTries += 1
                If File.Exists(DownFileExName) Then
                    GotoDeletedFiles(DownFileExName)
                End If

                My.Computer.Network.DownloadFile("http://updates.example/EMR/eClickUpdate/pelnodexVersionConversion.dll", DownFileExName)
            Catch ex As Exception
                Thread.Sleep(200)
                If DownTries <= 5 Then
                    Continue While
                End If
            End Try
            Exit While
        End While

        Dim totalCount As Integer = 0
        Dim ListCount As Integer = DicConv.Count

        Dim obj As Object = DllReflection("pelnodexVersionConversion.dll", "clsVersionConversion")
        ' When no instance is created, all conversions stay pending and remain in
        ' GetDic_Conversion for a later run.
        If obj Is Nothing Then Exit Sub '-- 받지 못하면 변환은 다음 업데이트로 남긴다.

        For Each k As String In DicConv.Keys
            Dim vl_version As String = k
            Dim vl_conversion As String = DicConv(k)

            Dim bTimeChk As Boolean = True

            If Bar3 IsNot Nothing Then
                totalCount += 1
                Bar3.Value = Int(totalCount / ListCount * 100)
                Bar3.Refresh()
            End If

            ' In "C1" mode a conversion is skipped when the saved ConvDate is today and under 60
            ' minutes old. Otherwise ConvDate is stamped with CurrentTime. CurrentTime is fixed at
            ' entry, so after a failed conversion every later key in the same call sees a 0-minute
            ' age and is skipped.
            If setR.Arg = "C1" Then
                With convSettings
                    If .ConvDate.ToString("yyyyMMdd") = CurrentTime.ToString("yyyyMMdd") Then
                        ' For example, a ConvDate 30 minutes earlier today skips the entry, while
                        ' one 90 minutes earlier lets it run.
                        If (CurrentTime - .ConvDate).TotalMinutes < 60 Then
                            bTimeChk = False
                        End If
                    End If

                    If bTimeChk Then
                        .ConvDate = CurrentTime
                        .Save()
                    End If
                End With
            End If


            If bTimeChk AndAlso obj.versionConversion(vl_conversion, False) Then
                Dim sSql As String

                ' Nothing is Date.MinValue, which never matches today, so a success lifts the
                ' throttle for the next entry and the next run.
                convSettings.ConvDate = Nothing
                convSettings.Save()

                sSql = " UPDATE " & setR.VersionTable & " SET vl_etc1 = '1' WHERE vl_version = '" & SqlEscape(vl_version) & "' "
                My_EXECUTE(MainConnection, sSql, setR.DbDir)
            End If
        Next

        obj = Nothing


    End Sub

    ''' <summary>
    ''' Maps upper-cased computer names to the computer_uname column. When a name repeats, the first
    ''' row wins.
    ''' </summary>
    Private Function GetDictionaryComputer() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)

        Dim sSql As String = "
SELECT computer_name, computer_uname FROM computer "
        Dim Dt As DataTable = My_SELECT(MainConnection, sSql, setR.DbDir)

        If Dt.Rows.Count > 0 Then
            For Each R As DataRow In Dt.Rows
                Dim ComputerNm As String = Trim(R("computer_name") & "")?.ToUpper
                Dim ComputerUnm As String = Trim(R("computer_uname") & "")

                If Not result.ContainsKey(ComputerNm) Then
                    result.Add(ComputerNm, ComputerUnm)
                End If
            Next
        End If

        Dt.Dispose()

        Return result

    End Function

    ''' <summary>
    ''' Skipped for _test setups. Otherwise it records this computer and version once in the remote
    ''' proupdateclient table (pul_ columns, "cpm") and once in the local one (puc_ columns). The
    ''' local pass reuses the same SQL with the prefix swapped; the table name contains no "pul_",
    ''' so only the columns change.
    ''' </summary>
    Friend Sub TableInsert(ByVal Version As String)
        If setR.Test Then Exit Sub

        Dim sSql As String
        Dim Dt As DataTable
        Dim i As Integer
        Dim TargetCon As MySqlConnection
        Dim TargetDBName As String
        Dim DicComputer As Dictionary(Of String, String) = GetDictionaryComputer()

        For i = 0 To 1
            If i = 0 Then
                TargetCon = ServerConnection
                TargetDBName = "cpm"
            Else
                TargetCon = MainConnection
                TargetDBName = setR.DbDir
            End If

            sSql = " SELECT * FROM proupdateclient "
            sSql += " WHERE pul_gubun = '001' "
            sSql += " AND pul_yoyangkiho = '" & SqlEscape(setR.YoyangNo) & "' "
            sSql += " AND pul_computername = '" & SqlEscape(My.Computer.Name) & "' "
            sSql += " AND pul_version = '" & SqlEscape(Version) & "' "

            If i = 1 Then
                sSql = Replace(sSql, "pul_", "puc_")
            End If

            Dt = My_SELECT(TargetCon, sSql, TargetDBName)

            If Dt.Rows.Count = 0 Then
                Dim sUnm As String = ""
                ' The lookup is by upper-cased name to match GetDictionaryComputer. An unknown
                ' computer leaves sUnm as "".
                DicComputer.TryGetValue(My.Computer.Name?.ToUpper, sUnm)

                sSql = " REPLACE INTO proupdateclient( "
                sSql += " pul_gubun, pul_yoyangkiho, pul_computername, pul_version, pul_uname "
                sSql += " ) VALUES ( "
                sSql += " '001', "
                sSql += " '" & SqlEscape(setR.YoyangNo) & "', "
                sSql += " '" & SqlEscape(My.Computer.Name) & "', "
                sSql += " '" & SqlEscape(Version) & "', "
                sSql += " '" & SqlEscape(sUnm) & "') "

                If i = 1 Then
                    sSql = Replace(sSql, "pul_", "puc_")
                End If

                My_EXECUTE(TargetCon, sSql, TargetDBName)
            End If

            Dt.Dispose() : Dt = Nothing

        Next

    End Sub

    ''' <summary>
    ''' Loads the assembly from the startup folder and creates the first exported type whose simple
    ''' name matches Cls_NM, ignoring case, through its parameterless constructor. Returns Nothing
    ''' when the file or the type is absent.
    ''' </summary>
    Friend Function DllReflection(ByVal Dll_NM As String, ByVal Cls_NM As String) As Object
        Dim idx As Integer = 0
        Dim fullPath As String

        fullPath = Application.StartupPath & "\" & Dll_NM

        If Not File.Exists(fullPath) Then Return Nothing

        Dim assm As Assembly = Reflection.Assembly.LoadFile(fullPath)

        ' If not loading successfully, return 
        If assm Is Nothing Then Return Nothing

        'Get Types info 
        Dim assmTypes() As Type = assm.GetExportedTypes
        Dim assmType As Type = Nothing

        For idx = 0 To UBound(assmTypes)
            If String.Compare(assmTypes(idx).Name, Cls_NM, True) = 0 Then
                'Class Catch 
                assmType = assmTypes(idx)
                Exit For
            End If
        Next

        If assmType Is Nothing Then Return Nothing

        Return Activator.CreateInstance(assmType)

    End Function

    ''' <summary>
    ''' The "runas" verb asks Windows for elevation, and it needs UseShellExecute set to True.
    ''' </summary>
    Friend Sub ProcessStart(ByVal FileName As String)

        Dim myProcess As New Process

        myProcess.StartInfo.FileName = FileName
        myProcess.StartInfo.Arguments = Nothing
        myProcess.StartInfo.UseShellExecute = True
        myProcess.StartInfo.Verb = "runas"
        myProcess.Start()

    End Sub

    ''' <summary>
    ''' Keeps finding the window and sending WM_CLOSE until no match remains or five seconds have
    ''' passed. Returns False only on timeout. SendMessage waits for the window to handle each close
    ''' request before the next lookup.
    ''' </summary>
    Friend Function FindWindowClose(Optional ByVal lpClassName As String = "",
                               Optional ByVal lpWindowName As String = "") As Boolean
        Dim mDT1 As New Stopwatch
        Dim ret As Boolean = True
        Const WM_CLOSE As Integer = &H10
        Dim hWnd As IntPtr
        mDT1.Start()
        While True
            hWnd = FindWindow(lpClassName, lpWindowName)

            If hWnd = 0 Then Exit While

            If mDT1.ElapsedMilliseconds >= 5000 Then
                ret = False
                Exit While
            Else
                SendMessage(hWnd, WM_CLOSE, 0, 0)
            End If
        End While

        mDT1.Stop() : mDT1.Reset()
        Return ret

    End Function

    ''' <summary>
    ''' Takes the process name without ".exe". A process that cannot be killed is skipped, and the
    ''' function returns True.
    ''' </summary>
    Friend Function KillProcesses(ByVal ProcessName As String)
        For Each ph In Process.GetProcessesByName(ProcessName)
            Try
                ph.Kill()
            Catch
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns "Y" after opening an ODBC connection to the "cpm" database on port 3306. Otherwise
    ''' it returns a message naming the missing setup row (83, 85 or 86) or the connection failure.
    ''' The user ID is lowercased before use.
    ''' </summary>
    Public Function serverCon(ByRef tsvCon As OdbcConnection, Optional ByRef Yoyangkiho As String = "") As String

        Dim Result As String = ""
        Dim conString As String

        If Trim(setR.ServerIp) = "" Then
            Result = "환경설정(Server Setup 83번)을 확인하세요.!!"
        ElseIf Trim(setR.myUID) = "" Then
            Result = "환경설정(Server Setup 85번)을 확인하세요.!!"
        ElseIf Trim(setR.ServerPassword) = "" Then
            Result = "환경설정(Server Setup 86번)을 확인하세요.!!"
        Else
            If Trim(setR.myUID) = "" Then setR.myUID = "root"

            Try
                conString = "PROVIDER=MSDASQL;DRIVER={MySQL ODBC 3.51 Driver};"
                conString &= "SERVER=" & setR.ServerIp & ";"
                conString &= "PORT=3306;"
                conString &= "UID=" & LCase(setR.myUID) & ";"
                conString &= "PWD=" & setR.ServerPassword & ";"
                conString &= "DATABASE=" & "cpm" & ";"

                tsvCon = New OdbcConnection
                tsvCon.ConnectionString = conString
                tsvCon.Open()
            Catch ex As Exception
                Result = "서버데이터베이스와 연결하지 못했습니다." & vbCrLf & "환경설정(Sever Setup 83~86번)이나 인터넷(네트워크)을 확인하세요.!!"
                Return Result
            End Try
            Result = "Y"
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Fills and returns a new DataTable, disposing of the adapter and command. The connection
    ''' stays open for the caller.
    ''' </summary>
    Public Function ODBC_SELECT(ByVal tCon As OdbcConnection, ByVal SQuery As String, Optional ByVal DBNm As String = "") As DataTable
        Dim Da As New OdbcDataAdapter
        Dim Cmd As New OdbcCommand With {
            .CommandTimeout = 300
        }
        Dim Dt As New DataTable

        Cmd.Connection = tCon
        Cmd.CommandText = SQuery
        Da.SelectCommand = Cmd

        Da.Fill(Dt)

        Da.Dispose()
        Cmd.Dispose() : Cmd = Nothing

        Return Dt
    End Function

    Private Sub Checking_eclickfiles()
        Dim sSql As String, Dt As DataTable

        sSql = " SELECT ef_filename, ef_path, ef_version FROM eclickfiles "

        Dt = My_SELECT(ServerConnection, sSql, "cpm")

        If Dt.Rows.Count = 0 Then

        End If

    End Sub

    ''' <summary>
    ''' Creates the configured file table locally when SHOW TABLES finds no match. Its key on file
    ''' name plus path is what lets Get_FileList's REPLACE overwrite rows, and what LocalListChk
    ''' relies on when pruning.
    ''' </summary>
    Private Sub TableCreate_eclickfiles()
        Dim Dt As DataTable
        Dim sSql As String

        sSql = " SHOW TABLES FROM " & setR.DbDir & " LIKE '" & setR.FileTable & "' "
        Dt = My_SELECT(MainConnection, sSql, setR.DbDir)
        If Dt.Rows.Count = 0 Then
            sSql = "CREATE TABLE IF NOT EXISTS `" & setR.FileTable & "` ("
            sSql = sSql & vbLf & "`ef_filename` varchar(50) NOT NULL,"
            sSql = sSql & vbLf & "`ef_path` varchar(50) NOT NULL,"
            sSql = sSql & vbLf & "`ef_version` varchar(10) NOT NULL,"
            sSql = sSql & vbLf & "`ef_fileversion` varchar(20) NOT NULL,"
            sSql = sSql & vbLf & "`ef_lastwritetime` datetime NOT NULL,"
            sSql = sSql & vbLf & "`ef_file` longblob DEFAULT NULL,"
            sSql = sSql & vbLf & "`ef_byte` int(11) NOT NULL,"
            sSql = sSql & vbLf & "`ef_etc1` VARCHAR(10) NOT NULL,"
            sSql = sSql & vbLf & "`ef_etc2` VARCHAR(10) NOT NULL,"
            sSql = sSql & vbLf & "`ef_etc3` VARCHAR(10) NOT NULL,"
            sSql = sSql & vbLf & "`ef_etc4` VARCHAR(10) NOT NULL,"
            sSql = sSql & vbLf & "`ef_etc5` VARCHAR(10) NOT NULL,"
            sSql = sSql & vbLf & "PRIMARY KEY (`ef_filename`,`ef_path`),"
            sSql = sSql & vbLf & "KEY `efindex1` (`ef_version`)"
            sSql = sSql & vbLf & ") ENGINE=Aria DEFAULT CHARSET=utf8 PAGE_CHECKSUM=1 ROW_FORMAT=PAGE TRANSACTIONAL=0"

            My_EXECUTE(MainConnection, sSql, setR.DbDir)
        End If

        Dt.Dispose()

    End Sub

    ''' <summary>
    ''' Errors are shown in a message box and not rethrown, so eClickFilesDownLoad continues and
    ''' still reports success.
    ''' </summary>
    Public Sub DecompressFile_FromByte(ByVal Buf As Byte(), ByVal destinationFile As String)
        Try
            GZipUtils.DecompressBytesToFile(Buf, destinationFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "An Error occured during compression", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Module
