Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Text
Imports MySql.Data.MySqlClient


''' <summary>
''' Close both database connections the update routines query before the form is disposed, whichever
''' path led to the close.
''' </summary>
Public Class frmMainUpdate

    Private Sub frmMainUpdate_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ConClose(MainConnection)
        ConClose(ServerConnection)

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Pointer offset inside the grabbed control, captured on left-button press and reused by every
    ''' later move event of the drag.
    ''' </summary>
    Private mousePoint As Point
    Private Sub DragMove_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            mousePoint = New Point(e.X, e.Y)
        End If
    End Sub
    ''' <summary>
    ''' Moves the window by how far the pointer has drifted from the captured offset. Because e.X
    ''' and e.Y are relative to a control that moves with the form, the offset holds for the whole
    ''' drag. Example: press at (10,5), next event at (14,3) gives Left +4 and Top -2.
    ''' </summary>
    Private Sub DragMove_MouseMove(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Me.Left += e.X - mousePoint.X
            Me.Top += e.Y - mousePoint.Y
        End If
    End Sub
    ''' <summary>
    ''' Hooks both drag handlers to a control so the form can be dragged by it. The constructor uses
    ''' this for the label, the top panel and the picture.
    ''' </summary>
    Private Sub DragEvent(ByVal Ctrl As Control)
        AddHandler Ctrl.MouseDown, AddressOf DragMove_MouseDown
        AddHandler Ctrl.MouseMove, AddressOf DragMove_MouseMove
    End Sub

    Public Sub New()

        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()

        ' InitializeComponent() 호출 뒤에 초기화 코드를 추가하세요.
        Select Case setR.Arg
            ' Only these exact, case-sensitive argument values drop always-on-top and show the
            ' exit button and option panel. Every other value leaves the designer settings as they
            ' are.
            Case "A", "R", "HpTest"
                TopMost = False
                btnExit.Visible = True
                pnlOption.Visible = True
        End Select

        DragEvent(Label1)
        DragEvent(pnlTop)
        DragEvent(pic)
    End Sub

    ''' <summary>
    ''' The argument is upper-cased, so these matches ignore case, and a Nothing argument falls to
    ''' Case Else through the ?. operator. C2 and the tablet modes still ask for confirmation (NoMsg
    ''' False), while C3 kills the related programs without asking.
    ''' </summary>
    Private Sub frmMainUpdate_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Select Case setR.Arg?.ToUpper
            Case "C2"
                UpdateBeforeChk("Direct", False)
            Case "TABLETPC"
                UpdateBeforeChk("Direct", False)
            Case "TABLETPC_WPF"
                UpdateBeforeChk("Direct", False)
            Case "ALL"
                UpdateBeforeChk("Reinstall", False)
            ' Brings local files up to date against the local file table, then launches the main
            ' executable and closes without running the version update flow.
            Case "HOSPFILE"
                FileCheck()
                ProcessStart(Application.StartupPath + "\pelnodexMain.exe")
                Me.Close()
            Case "HPTEST"
                txtVersion.Text = setR.ClientVersion
            Case "C3"
                UpdateBeforeChk("Direct", True)
            Case Else
                txtVersion.Text = setR.ClientVersion
        End Select
    End Sub
    ''' <summary>
    ''' Disables or enables the exit button and option panel as one unit, so nothing can be started
    ''' or closed while an update runs; ProgramUpdateGOGO disables them first and re-enables them
    ''' before relaunching.
    ''' </summary>
    Private Sub ControlsEnabled(ByVal bool As Boolean)
        btnExit.Enabled = bool
        pnlOption.Enabled = bool
    End Sub
    ''' <summary>
    ''' Reads an XML manifest over HTTP, compares each listed file with the local copy, downloads
    ''' changed files into the update folder, then calls FileCopy to move them into place. Version
    ''' receives the manifest's table name, and DownLoaded turns True after any successful download.
    ''' </summary>
    Private Sub HTTP_FILE_DOWNLOAD(ByRef Version As String, ByRef DownLoaded As Boolean)

        Dim xmlText As String = ""
        Dim retry As Integer = 0

        ' Code page 949 decodes the manifest text. The loop makes at most six attempts with a 200
        ' ms pause after each failure; after the sixth it shows a message and leaves with Version
        ' and DownLoaded unchanged.
        Using wc As New WebClient With {
            .Encoding = Encoding.GetEncoding(949)
        }
            Do
                Try
                    retry += 1
                    xmlText = wc.DownloadString("http://update.example/EMR/eClickUpdate/update.xml")
                    Exit Do
                Catch ex As Exception
                    Thread.Sleep(200)
                    If retry > 5 Then
                        MsgBox("업데이트 정보를 읽는데 실패하였습니다.")
                        Exit Sub
                    End If
                End Try
            Loop
        End Using

        '-- 데이터테이블의 ReadXMl 은 Schema 가 첨부되어 break하여 작은화면에서 읽어들임.
        Dim dt As New DataTable
        Using sr As New StringReader(xmlText)
            ' ReadXml names the DataTable after the row elements, and that name becomes the
            ' version reported back through Version.
            dt.ReadXml(sr)
            sr.Close()
        End Using
        If dt.Rows.Count > 0 Then
            lblDown.Text = "프로그램 다운로드"
            lblDown.Refresh()
            Application.DoEvents()

            Version = dt.TableName

            Dim i = 0
            Dim cnt = dt.Rows.Count
            For Each dtR As DataRow In dt.Rows()
                '-- 서버 파일넘버..
                Dim sF As New eclickfilesRecord
                sF.Path = dtR("Path")
                sF.FileVersion = Trim(dtR("FileVersion") & "")
                sF.fByte = Val(dtR("Bytes") & "")
                sF.LastWriteTime = dtR("LastWriteTime")

                ' The retry counter is reset so each file gets its own six attempts.
                retry = 0
                Dim localfile As String = Application.StartupPath & "\" & Replace(sF.Path, "/", "\")
                Dim sFile As String = setR.UpdatePath & "\" & Replace(sF.Path, "/", "\")
                Dim dw As Boolean = False
                ' Both targets must resolve inside their base folders. A manifest path such as
                ' "../x" fails IsUnderFolder, so dw stays False and that file is skipped.
                If Not IsUnderFolder(Application.StartupPath, localfile) OrElse Not IsUnderFolder(setR.UpdatePath, sFile) Then
                    dw = False
                ElseIf File.Exists(localfile) Then
                    Dim localLastWriteTime As String = Format(File.GetLastWriteTime(localfile), "yyyy-MM-dd HH:mm:ss")
                    Dim localBytes() As Byte = File.ReadAllBytes(localfile)

                    ' Any difference in write time (to the second, because both sides are
                    ' formatted strings), byte length or file version string marks the file for
                    ' download.
                    If localLastWriteTime <> Format(sF.LastWriteTime, "yyyy-MM-dd HH:mm:ss") OrElse localBytes.Length <> sF.fByte OrElse FileVersionInfo.GetVersionInfo(localfile).FileVersion <> sF.FileVersion Then
                        dw = True
                    End If
                Else
                    dw = True
                End If

                If dw Then
                    Do
                        Try
                            retry += 1

                            ' An older copy already in the update folder is moved aside through
                            ' GotoDeletedFiles before the new download lands there.
                            If File.Exists(sFile) Then
                                GotoDeletedFiles(sFile)
                            End If

                            My.Computer.Network.DownloadFile("http://update.example/EMR/eClickUpdate/" & sF.Path, sFile)
                            ' Stamps the new file with the manifest's write time so the timestamp
                            ' check on a later run matches and the file is not fetched again.
                            File.SetLastWriteTime(sFile, sF.LastWriteTime) '-- 최종수정시간 변경.
                            DownLoaded = True
                            Exit Do

                        Catch ex As Exception
                            ' After six failed attempts the file is abandoned silently and the
                            ' loop moves to the next row.
                            If retry > 5 Then Exit Do
                        End Try
                    Loop
                End If

                i += 1
                ' Percentage of manifest rows handled so far; for example, 3 of 8 rows gives
                ' Int(37.5) = 37.
                Bar1.Value = Int(i / cnt * 100)
                Bar1.Refresh()

            Next
            ' Runs only when the manifest had rows. It moves every file in the update folder, not
            ' only those fetched in this pass.
            Call FileCopy()
        End If
    End Sub

    ''' <summary>
    ''' Resolves ".." segments with GetFullPath and normalises the root to end in exactly one
    ''' backslash, so "C:\App" does not match "C:\AppOther\x". A path that makes GetFullPath throw
    ''' counts as outside.
    ''' </summary>
    Private Shared Function IsUnderFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            Dim root As String = Path.GetFullPath(baseDir & "\").TrimEnd("\"c) & "\"
            Return Path.GetFullPath(target).StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each local table row with a version above V00000000, looks for a server row with the
    ''' same file name, path and version, and collects in rList the rows the server lacks. The
    ''' version test is a plain string comparison, which orders these fixed-width values correctly,
    ''' for example 'V00010001' &gt; 'V00000000'.
    ''' </summary>
    Private Sub LocalFileChk()
        Dim rList As New List(Of eclickfilesRecord)
        Dim dt As DataTable
        Dim sql As String = String.Format(" SELECT * FROM {0} 
             WHERE ef_version > 'V00000000' ", setR.FileTable)
        dt = My_SELECT(MainConnection, sql, setR.DbDir)

        If dt.Rows.Count <> 0 Then
            For Each dr As DataRow In dt.Rows
                Dim eRec As New eclickfilesRecord
                eRec.FileName = dr("ef_filename")
                eRec.Path = Trim(dr("ef_path"))
                eRec.Version = dr("ef_version")
                eRec.FileVersion = dr("ef_fileversion")
                eRec.LastWriteTime = dr("ef_lastwritetime")
                eRec.fByte = dr("ef_byte")
                eRec.Etc1 = dr("ef_etc1")
                eRec.Etc2 = dr("ef_etc2")
                eRec.Etc3 = dr("ef_etc3")
                eRec.Etc4 = dr("ef_etc4")
                eRec.Etc5 = dr("ef_etc5")

                Dim s_sql As String = String.Format(" SELECT * FROM {0}
               WHERE ef_version > 'V00000000' 
               AND ef_filename = '{1}'
               AND ef_path = '{2}'
               AND ef_version = '{3}' ", setR.FileTable, MySqlHelper.EscapeString(eRec.FileName), MySqlHelper.EscapeString(eRec.Path), MySqlHelper.EscapeString(eRec.Version))

                If My_SELECT(ServerConnection, s_sql, "cpm").Rows.Count = 0 Then
                    rList.Add(eRec)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Main update sequence: empty the update folder, download server files until the server's
    ''' latest version stops changing, check local files, record the version, then relaunch. When
    ''' Server is True it also posts the version list and shows a completion message.
    ''' </summary>
    Private Sub ProgramUpdateGOGO(Optional ByVal Server As Boolean = False, Optional ByVal tVersion As String = "")
        Bar1.Value = 0
        Bar2.Value = 0
        Bar3.Value = 0
        ControlsEnabled(False)

        '*********************************************************************************************
        '**
        '**  파일 다운로딩
        '**
        '*********************************************************************************************
        Call Clear_Directory(setR.UpdatePath)

        Dim DWLoaded As Boolean = False '-- 해당 변수는.. 다운로드된후 필략숨김으로 전체가 다운로드 됬을시.. 최종체크
        Dim allDown As Boolean = False

        ' "V00010001" marks a first or full install, and allDown then asks Get_FileList for the
        ' whole file set.
        If tVersion = "V00010001" Then '-- 매개변수가 최초 프로그램 설치시!!
            allDown = True
        End If

#Region "--CPM테스트서버--"

        ' Once the test-server check succeeds, TestUpdate stays True for the rest of the run.
        If CPMTestUpChk() = True Then setR.TestUpdate = True

        Dim nowServerVersion As String = GetLatestVersionByServer(setR.TestUpdate)

        lblDown.Text = "병원서버 파일체크"
        lblDown.Refresh()
        Application.DoEvents()

        Dim vList As List(Of String)

        ' The latest version is read before and after each pass. If it changed while files were
        ' downloading, another pass picks up the newer files; the loop ends when two reads agree.
        Do
            vList = New List(Of String)
            Dim sList As List(Of eclickfilesRecord) = Get_FileList(vList, Bar1, allDown)

            Dim cnt = sList.Count
            If cnt > 0 Then
                lblDown.Text = "프로그램 다운로드"
                lblDown.Refresh()
                Application.DoEvents()

                For i As Integer = 0 To sList.Count - 1
                    ' A file that exists but differs in size or write time is downloaded once
                    ' more, and the second pass exits whatever the result. A file missing after
                    ' download ends the loop at once.
                    Dim retried As Boolean = False '-- download실패시 1회 더 시도.
                    Do
                        Dim sF As eclickfilesRecord = sList(i)
                        Dim File As String = setR.UpdatePath & "\" & sF.FileName
                        eClickFilesDownLoad(sF, True)

                        If Not retried AndAlso IO.File.Exists(File) Then
                            If Not (IO.File.ReadAllBytes(File).Length <> sF.fByte Or
                            Format(System.IO.File.GetLastWriteTime(File), "yyyy-MM-dd HH:mm:ss") <> Format(sF.LastWriteTime, "yyyy-MM-dd HH:mm:ss")) Then
                                Exit Do
                            End If
                            retried = True
                        Else
                            Exit Do
                        End If
                    Loop
                    Bar1.Value = Int((i + 1) / cnt * 100)
                    Bar1.Refresh()
                Next

                ' Files move into the startup folder only after every file in this pass has been
                ' fetched.
                FileCopy()
                DWLoaded = True
            End If

            Bar1.Value = 100
            Bar1.Refresh()

            Dim v = GetLatestVersionByServer(setR.TestUpdate)

            If nowServerVersion <> v Then
                ''-- 파일체크
                nowServerVersion = v
            Else
                Exit Do
            End If
        Loop
        ' Final check of every installed file against the local table, downloading any that still
        ' differ.
        FileCheck()
#End Region

        ' Computed before SetupUpdate and TableInsert run, and used only when Server is True.
        Dim vList1 As List(Of String) = GetList_Version(Server, tVersion)


        ' Setup and the table insert use the version the download loop settled on, not the one
        ' read at the start.
        SetupUpdate(False, nowServerVersion)
        TableInsert(nowServerVersion)
        Bar3.Value = 100

        ControlsEnabled(True)

        If Server Then '-- 서버 업데이트 버전 insert
            ServerVersionInsert(vList1)

            If DWLoaded = False Then
                MsgBox("최신버전입니다.")
            Else
                MsgBox("완료되었습니다.")
            End If

            Dim exFile As String
            Dim exArg As String = Nothing

            ' The tablet argument is passed to the main executable unchanged; the other cases
            ' start it with no argument.
            Select Case setR.Arg?.ToUpper
                Case "TABLETPC_WPF"
                    exFile = "pelnodexTabletPc.exe"
                Case "TABLETPC"
                    exFile = "pelnodexMain.exe"
                    exArg = setR.Arg
                Case Else
                    exFile = "pelnodexMain.exe"
            End Select

            ExeStart(exFile, exArg)

            Me.Close()
            Return
        End If


        Dim exeName As String
        Dim Arg As String = Nothing
        Select Case setR.Arg?.ToUpper
            Case "TABLETPC_WPF"
                exeName = "pelnodexTabletPc.exe"
            Case "TABLETPC"
                exeName = "pelnodexMain.exe"
                Arg = setR.Arg
            Case Else
                exeName = "pelnodexMain.exe"
        End Select
        ExeStart(exeName, Arg)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts the executable from the startup folder; a Nothing argument starts it with no
    ''' arguments.
    ''' </summary>
    Private Sub ExeStart(ByVal exeName As String, ByVal arg As String)

        Process.Start(
            IO.Path.Combine(Application.StartupPath, exeName),
            arg)
    End Sub

    ''' <summary>
    ''' Kills the related programs, moves every file from the update folder into the startup folder
    ''' through FileSetup, updates Bar2, then empties the delete folder.
    ''' </summary>
    Private Function FileCopy() As Boolean
        Dim File As String
        Dim FileCopied As Boolean = True

        '-- 다운로딩 끝... 다운로드 폴더에 있는 파일을 이관
        '-- 업데이트 디렉토리 폴더에 있는 파일을 가져온다...
        Dim Files() As String = Directory.GetFiles(setR.UpdatePath)
        Dim FileCnt = Files.Length

        '-- 해당 파일명과 동일한 프로그램을 죽인당.....
        ProgramKill()

        For i As Integer = 0 To FileCnt - 1
            File = Files(i)
            ' The last backslash-separated piece is the bare file name.
            Dim Sp() As String = Split(File, "\")

            Dim sName As String = Sp(UBound(Sp))
            Dim toFile As String = Application.StartupPath & "\" & sName
            Dim FileName = Path.GetFileNameWithoutExtension(toFile)
            Dim Extension = Path.GetExtension(toFile)

            ' Extensions other than .exe run once with Ri = 0. For .exe files Ri runs 0 to 10, and
            ' each Ri > 0 passes FileSetup a suffixed name with the retry flag set; for example,
            ' app.exe, app_1.exe, …, app_10.exe.
            For Ri As Integer = 0 To If(Extension?.ToLower = ".exe", 10, 0) ' 재시도 .
                toFile = String.Format("{0}\{1}{2}{3}", Application.StartupPath, FileName, If(Ri = 0, "", "_" & Ri), Extension)

                If FileSetup(Ri > 0, toFile, File) Then
                    FileCopied = True
                End If
            Next

            ' Progress over the files in the update folder; for example, 2 of 5 gives 40.
            Bar2.Value = Int((i + 1) / FileCnt * 100)
            Bar2.Refresh()
        Next

        '삭제할 폴더 정보  -> 폴더자체까지 삭제
        Call Clear_Directory(setR.DeletePath)

        Return FileCopied

    End Function


    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub btnALLUpdate_Click(sender As Object, e As EventArgs) Handles btnALLUpdate.Click
        UpdateBeforeChk("Reinstall")
    End Sub

    Private Sub btnVersionUpdate_Click(sender As Object, e As EventArgs) Handles btnVersionUpdate.Click
        UpdateBeforeChk("Update")
    End Sub

    Private Sub btnConv_Click(sender As Object, e As EventArgs) Handles btnConv.Click
        Dim exfile As String = Application.StartupPath & "\pelnodexDataConversion.exe"
        If IO.File.Exists(exfile) Then
            Process.Start(exfile)
        Else
            MsgBox("변환프로그램 파일이 존재하지 않습니다.")
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Alt+Shift together unlock the version box, so a user can type the version that the
    ''' version-update button passes on.
    ''' </summary>
    Private Sub frmMainUpdate_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Alt = True AndAlso e.Control = True AndAlso e.Shift = True Then
            txtVersion.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the local table has no rows above V00000000, 2 when every file matches, and 1
    ''' when at least one file was downloaded, in which case FileCopy runs. Files are compared by
    ''' write time to the second and by byte length; a missing file counts as not installed.
    ''' </summary>
    Private Function FileCheck() As Integer
        lblDown.Text = "최신파일 체크"
        lblDown.Refresh()
        Application.DoEvents()

        Dim rtVal = 0
        Dim sql As String = " SELECT ef_filename, ef_path, ef_version, ef_fileversion, ef_lastwritetime, ef_byte FROM " & setR.FileTable
        sql &= " WHERE ef_version > 'V00000000' "
        Dim dt As DataTable = My_SELECT(MainConnection, sql, setR.DbDir)
        Dim eList As List(Of eclickfilesRecord)

        If dt.Rows.Count > 0 Then
            eList = New List(Of eclickfilesRecord)

            For Each dr As DataRow In dt.Rows
                Dim sF As New eclickfilesRecord
                sF.FileName = dr("ef_filename")
                sF.Path = Trim(dr("ef_path"))
                sF.Version = dr("ef_version")
                sF.FileVersion = dr("ef_fileversion")
                sF.LastWriteTime = dr("ef_lastwritetime")
                sF.fByte = dr("ef_byte")

                eList.Add(sF)
            Next
            dt.Dispose()
            dt = Nothing

        Else
            dt.Dispose()
            dt = Nothing
            Return rtVal
        End If

        Dim cnt = eList.Count
        If eList.Count > 0 Then
            rtVal = 2
            For i As Integer = 0 To cnt - 1
                Dim eF As eclickfilesRecord = eList(i)
                ' ef_path is appended straight to the startup path, so a separator appears there
                ' only if ef_path begins with one; for example, "\bin" and "a.dll" give
                ' StartupPath\bin\a.dll.
                Dim lFile As String = Application.StartupPath & eF.Path & "\" & eF.FileName
                Dim dow As Boolean = False

                ' Uses the drive letter of the startup path; the folder is removed recursively if
                ' it exists, and this is checked on every iteration.
                Dim pathM As String = String.Format("{0}:\eClick\bin\mainicon", Strings.Left(Application.StartupPath, 1))
                If Directory.Exists(pathM) = True Then
                    Directory.Delete(pathM, True)
                End If

                Dim file1 As FileInfo = New FileInfo(lFile)

                If file1.Exists Then

                    If String.Format("{0:yyyyMMddHHmmss}", file1.LastWriteTime) <> String.Format("{0:yyyyMMddHHmmss}", eF.LastWriteTime) OrElse file1.Length <> eF.fByte Then
                        dow = True
                    End If
                Else
                    dow = True   '-- 미설치
                End If

                If dow = True Then
                    rtVal = 1
                    eClickFilesDownLoad(eF, True)
                End If

                Bar1.Value = Int((i + 1) / cnt * 100)
                Bar1.Refresh()

            Next

            If rtVal = 1 Then
                FileCopy()
            End If
        End If

        Return rtVal

    End Function
    ''' <summary>
    ''' A result of 0 (no table rows) shows no message.
    ''' </summary>
    Private Sub btnFileCheck_Click(sender As Object, e As EventArgs) Handles btnFileCheck.Click
        Dim rt = FileCheck()
        Select Case rt
            Case 1
                MsgBox("다운로드 성공하였습니다.")
            Case 2
                MsgBox("모든파일이 최신버전입니다.")
        End Select
    End Sub


    ''' <summary>
    ''' Any failure to start the installer is ignored without a message.
    ''' </summary>
    Private Sub btnPelnodexInstall_Click(sender As Object, e As EventArgs) Handles btnPelnodexInstall.Click
        Try
            Process.Start(Application.StartupPath & "\pelnodexInstall.exe")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds this updater's folder from its process id and kills each listed process running from
    ''' the same folder, compared case-insensitively, so copies installed elsewhere keep running. It
    ''' then starts the update. NoMsg skips the confirmation, and answering No closes the form.
    ''' </summary>
    Private Sub UpdateBeforeChk(ByVal Gubun As String, Optional ByVal NoMsg As Boolean = False)

        Dim p As Process = Process.GetCurrentProcess()
        Dim dSearch As New clsDirectorySearch()
        Dim DirectoryPath As String = dSearch.SearchDir(p.Id)

        If NoMsg Then
            Dim Process_List As String()
            Process_List = New String() {"pelnodexMain", "pelnodexClickDemon", "pelnodexChat", "pelnodexInfo", "chsMain", "ClickCare",
                                         "pelnodexBackUp", "pelnodexBokgu", "pelnodexCallManagement", "pelnodexInfoDirectStart",
                                         "pelnodexSetup", "infoStart", "CLICKTALK", "pelnodexMediHome"}
            Try
                Dim intCount As Integer = 0
                Do While intCount < Process_List.Length
                    Dim ps As Process() = Process.GetProcessesByName(Process_List(intCount))
                    If ps.Length > 0 Then
                        For Each p1 As Process In ps
                            If String.Equals(dSearch.SearchDir(p1.Id), DirectoryPath, StringComparison.OrdinalIgnoreCase) Then
                                Try
                                    p1.Kill()
                                    ' Waiting for exit lets the process release its files before
                                    ' they are overwritten; a failure on one process is ignored
                                    ' and the others are still handled.
                                    p1.WaitForExit()
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    End If
                    intCount += 1
                Loop
            Catch ex As Exception
            End Try

            StartUpdateProgram(Gubun)

            Exit Sub
        End If

        If MsgBox("eClick과 관련된 모든 프로그램이 종료됩니다. 업데이트하시겠습니까?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            Dim Process_List As String()
            Process_List = New String() {"pelnodexMain", "pelnodexClickDemon", "pelnodexChat", "pelnodexInfo", "chsMain", "ClickCare",
                                         "pelnodexBackUp", "pelnodexBokgu", "pelnodexCallManagement", "pelnodexInfoDirectStart",
                                         "pelnodexSetup", "infoStart", "CLICKTALK", "pelnodexMediHome"}
            Try
                Dim intCount As Integer = 0
                Do While intCount < Process_List.Length
                    Dim ps As Process() = Process.GetProcessesByName(Process_List(intCount))
                    If ps.Length > 0 Then
                        For Each p1 As Process In ps
                            If String.Equals(dSearch.SearchDir(p1.Id), DirectoryPath, StringComparison.OrdinalIgnoreCase) Then
                                Try
                                    p1.Kill()
                                    p1.WaitForExit()
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    End If
                    intCount += 1
                Loop
            Catch ex As Exception
            End Try

            StartUpdateProgram(Gubun)
        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Update uses the typed version, Reinstall uses the full-install marker, and Direct uses the
    ''' client version with Server False, so no version list is posted and no message is shown. Any
    ''' other value does nothing.
    ''' </summary>
    Private Sub StartUpdateProgram(ByVal Gubun As String)
        Select Case Gubun
            Case "Update"
                ProgramUpdateGOGO(True, Trim(txtVersion.Text))
            Case "Reinstall"
                ProgramUpdateGOGO(True, "V00010001")
            Case "Direct"  '-- 최초설치시
                ProgramUpdateGOGO(False, setR.ClientVersion)
            Case Else
                Exit Sub
        End Select
    End Sub

End Class
