' The update: the buttons and the starts that update, and the rules of
' Get_FileList and FileCopy that they rest on.
Module UpdateTests
    Public Sub TestUpdateButtonBringsNewFilesThenHospitalFiles()
        Dim dir = NewRun()
        ' An old numbered copy of the main program, which the update must overwrite with the new
        ' file too, as checked below.
        File.WriteAllText(Path.Combine(dir, "pelnodexMain_1.exe"), "old copy")
        ' Starting from V00020001, the update must end with V00021500 and V00021600 in the
        ' hospital's versionlist and the vendor's proupdate.
        Dim log = App(dir, "", "VV_VERSION=V00020001", "VV_CLICK=btnVersionUpdate")
        Check(log.Contains("msg eClick과 관련된 모든 프로그램이 종료됩니다. 업데이트하시겠습니까?") AndAlso log.Contains("msg 완료되었습니다.") AndAlso log.EndsWith("end" & vbLf), log)
        Check(Started(dir) = "pelnodexMain.exe " & vbLf, "started")
        Check(File.ReadAllBytes(Path.Combine(dir, "pelnodexMain.exe")).SequenceEqual(Stub()), "main program")
        Check(File.ReadAllBytes(Path.Combine(dir, "pelnodexMain_1.exe")).SequenceEqual(Stub()), "numbered copy")
        Check(File.ReadAllText(Path.Combine(dir, "Report", "Report.txt")) = File.ReadAllText(Path.Combine(Repo, "stubs", "cpm", "files", "Report.txt")), "sub-folder")
        Check(File.GetLastWriteTime(Path.Combine(dir, "notice.txt")) = #2026-08-01 09:30:00#, "write time")
        Check(File.ReadAllText(Path.Combine(dir, "SuClient.ini")).Contains("150=V00021600"), "INI 150")
        Check(Hosp("SELECT GROUP_CONCAT(vl_version ORDER BY vl_version) FROM versionlist") = "V00021500,V00021600", "versions")
        Check(Hosp($"SELECT puc_uname FROM proupdateclient WHERE puc_computername = '{Environment.MachineName}' AND puc_version = 'V00021600'") = "접수1", "hospital proupdateclient")
        Check(Vend($"SELECT pul_uname FROM proupdateclient WHERE pul_computername = '{Environment.MachineName}' AND pul_yoyangkiho = '12345678'") = "접수1", "vendor proupdateclient")
        Check(Vend("SELECT GROUP_CONCAT(p_version ORDER BY p_version) FROM proupdate WHERE p_sangho = '예시의원'") = "V00021500,V00021600", "proupdate")

        ' A fresh folder already at V00021600 gets the up-to-date message, yet its missing files
        ' must still arrive from the hospital DB that the first run filled.
        Dim dir2 = NewRun()
        log = App(dir2, "", "VV_VERSION=V00021600", "VV_CLICK=btnVersionUpdate")
        Check(log.Contains("msg 최신버전입니다."), log)
        Check(File.Exists(Path.Combine(dir2, "notice.txt")) AndAlso File.Exists(Path.Combine(dir2, "Report", "Report.txt")), "from the hospital DB")

        Dim dir3 = NewRun() ' a version published while the update runs is taken too
        ' The Driver runs this SQL on the vendor DB when lblDown reaches the text it waits for.
        ' The second INSERT copies notice.txt's row as late.txt under V00021700, filling all
        ' twelve columns.
        log = App(dir3, "", "VV_VERSION=V00021600", "VV_CLICK=btnVersionUpdate", "VV_MEANWHILE=INSERT INTO versionlist (vl_gubun, vl_version) VALUES ('001', 'V00021700'); " &
                  "INSERT INTO eclickfiles SELECT 'late.txt', '', 'V00021700', ef_fileversion, ef_lastwritetime, ef_file, ef_byte, '', '', '', '', '' FROM eclickfiles WHERE ef_filename = 'notice.txt'")
        Check(log.Contains("msg 완료되었습니다.") AndAlso File.Exists(Path.Combine(dir3, "late.txt")), log)
        ' Key 150 must reach the late version as well, not just its file.
        Check(File.ReadAllText(Path.Combine(dir3, "SuClient.ini")).Contains("150=V00021700"), "INI 150 of the late version")
    End Sub

    Public Sub TestReinstallButtonTakesEveryFileAgain()
        Connect()
        Get_FileList()
        ' Emptying ef_file keeps the rows but drops their contents. The reinstall button must fill
        ' all six again and write the files to the folder.
        Hosp("UPDATE eclickfiles SET ef_file = NULL")
        Dim dir = NewRun()
        Dim log = App(dir, "", "VV_CLICK=btnALLUpdate")
        Check(log.Contains("msg 완료되었습니다."), log)
        Check(Hosp("SELECT COUNT(*) FROM eclickfiles WHERE ef_file IS NOT NULL") = "6", "hospital files")
        Check(File.ReadAllBytes(Path.Combine(dir, "pelnodexInstall.exe")).SequenceEqual(Stub()), "file")
    End Sub

    Public Sub TestAnswerNoChangesNothing()
        Dim dir = NewRun()
        ' Answering No must end the run with nothing changed: no program file, the INI byte for
        ' byte as NewRun wrote it, and no rows in the hospital's eclickfiles.
        Dim log = App(dir, "", "VV_CLICK=btnVersionUpdate", "VV_ANSWER=No")
        Check(log.EndsWith("업데이트하시겠습니까?" & vbLf & "end" & vbLf), log)
        Check(Not File.Exists(Path.Combine(dir, "pelnodexMain.exe")) AndAlso File.ReadAllText(Path.Combine(dir, "SuClient.ini")) = Ini, "folder")
        Check(Hosp("SELECT COUNT(*) FROM eclickfiles") = "0", "hospital DB")
    End Sub

    Public Sub TestC2AndTabletWpfAskThenUpdateAndStart()
        Dim dir = NewRun()
        ' C2 asks before updating but shows no completion message. TABLETPC_WPF starts the tablet
        ' program instead, and TABLETPC passes its own name on to the main program.
        Dim log = App(dir, "C2")
        Check(log.Contains("업데이트하시겠습니까?") AndAlso Not log.Contains("완료") AndAlso File.Exists(Path.Combine(dir, "notice.txt")), log)
        Check(Started(dir) = "pelnodexMain.exe " & vbLf, "main program")
        dir = NewRun()
        log = App(dir, "TABLETPC_WPF")
        Check(log.Contains("업데이트하시겠습니까?"), log)
        Check(Started(dir) = "pelnodexTabletPc.exe " & vbLf, "tablet program")
        dir = NewRun()
        App(dir, "TABLETPC")
        Check(Started(dir) = "pelnodexMain.exe TABLETPC" & vbLf, "main program with its tablet argument")
    End Sub

    Public Sub TestAllAsksThenReinstalls()
        Dim dir = NewRun()
        Dim log = App(dir, "ALL")
        Check(log.Contains("업데이트하시겠습니까?") AndAlso log.Contains("msg 완료되었습니다."), log)
        ' From the INI's V00010001, ALL must record three versions in the vendor's proupdate.
        Check(Vend("SELECT COUNT(*) FROM proupdate") = "3" AndAlso Started(dir) <> "", "from V00010001")
    End Sub

    Public Sub TestC3UpdatesWithoutQuestionClosingSameFolderPrograms()
        Dim dir = NewRun(), other = NewRun()
        ' A copy of /bin/sleep named pelnodexMain runs for 300 s in this folder and in another. C3
        ' must end only the one in its own folder, and the two copies have different executable
        ' paths under /proc.
        Dim running = {dir, other}.Select(Function(d)
                                              File.Copy("/bin/sleep", Path.Combine(d, "pelnodexMain"))
                                              Return Process.Start(Path.Combine(d, "pelnodexMain"), "300")
                                          End Function).ToArray()
        Dim log = App(dir, "C3")
        Check(Not log.Contains("msg") AndAlso File.Exists(Path.Combine(dir, "Report", "Report.txt")), log)
        Check(Started(dir) = "pelnodexMain.exe " & vbLf, "main program")
        Check(running(0).HasExited AndAlso Not running(1).HasExited, "closed in its folder only")
        running(1).Kill()
    End Sub

    Public Sub TestServiceCheckRefuses()
        Dim dir = NewRun()
        ' The pelnodexMain.exe from the stubs folder has a ClickAS that always refuses and shows
        ' its message with the clinic number, so the run must end with only that message.
        File.WriteAllBytes(Path.Combine(dir, "pelnodexMain.exe"), Stub())
        Dim log = App(dir, "")
        Check(log = "msg 서비스 확인에 실패하였습니다. (12345678)" & vbLf & "end" & vbLf, log)
    End Sub

    Public Sub TestFileListTakesNewAndChangedFilesAndDropsOlderVersions()
        Connect()
        ' The first call must bring all six files as new and the second none, since the first
        ' stored them in the hospital DB.
        Check(Get_FileList().Count = 6 AndAlso Get_FileList().Count = 0, "new files once")
        Hosp("UPDATE eclickfiles SET ef_byte = 1 WHERE ef_filename = 'notice.txt'")
        ' Adds a V00010000 row of Report.txt under \Old ('\\Old' in MySQL stores one backslash).
        ' The check below expects only the \Report row to be left.
        Hosp("INSERT INTO eclickfiles SELECT ef_filename, '\\Old', 'V00010000', ef_fileversion, ef_lastwritetime, ef_file, ef_byte, '', '', '', '', '' FROM eclickfiles WHERE ef_filename = 'Report.txt'")
        Dim again = Get_FileList()
        Check(again.Count = 1 AndAlso again(0).FileName = "notice.txt", "changed file")
        Check(Hosp("SELECT GROUP_CONCAT(ef_path) FROM eclickfiles WHERE ef_filename = 'Report.txt'") = "\Report", "older version dropped")
        ' AllDown must return all six files again, whatever the hospital DB already holds.
        Check(Get_FileList(AllDown:=True).Count = 6, "all again")
        Dim exe = Path.Combine(Bin, "velleVik.exe")
        ' The target path runs through velleVik.exe as if it were a folder, so the copy can't
        ' succeed and FileSetup must answer False.
        Check(Not FileSetup(False, Path.Combine(exe, "x.exe"), exe), "a copy that keeps failing")
    End Sub
End Module
