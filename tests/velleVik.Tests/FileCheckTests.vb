' The file check, and the conversion and install buttons.
Module FileCheckTests
    ''' <summary>
    ''' Runs Get_FileList in this process so that the hospital's eclickfiles holds the vendor's
    ''' files before the run, then closes both connections that Connect opened.
    ''' </summary>
    Private Sub HospitalHoldsFiles()
        Connect()
        Get_FileList()
        ConClose(MainConnection) : ConClose(ServerConnection)
    End Sub

    Public Sub TestFileCheckRestoresMissingAndChangedFiles()
        HospitalHoldsFiles()
        Hosp("DELETE FROM eclickfiles WHERE ef_filename = 'pelnodexMain.exe'") ' its service check would end the later starts
        Dim dir = NewRun()
        Dim fc = {"VV_CLICK=btnFileCheck", "VV_CLOSE=1"}
        Check(App(dir, "", fc).Contains("msg 다운로드 성공하였습니다."), "first check")
        Dim f = Function(name As String) Path.Combine(dir, name)
        Directory.Delete(f("update"), True) ' what the first check downloaded would be copied again
        File.Delete(f("notice.txt"))
        ' Appending one byte changes the size, so pelnodexInstall.exe must come back at its
        ' recorded 8192 bytes.
        File.AppendAllText(f("pelnodexInstall.exe"), "x")
        ' Report.txt is set 2 seconds off and pelnodexTabletPc.exe only 500 ms off. The first must
        ' be copied again and the second left alone, since the check treats times within the same
        ' second as equal.
        File.SetLastWriteTime(f("Report/Report.txt"), #2026-08-01 09:30:02#)
        File.SetLastWriteTime(f("pelnodexTabletPc.exe"), #2026-08-01 09:30:00#.AddMilliseconds(500))
        Dim log = App(dir, "", fc)
        Check(log.Contains("msg 다운로드 성공하였습니다."), log)
        Check(File.Exists(f("notice.txt")) AndAlso New FileInfo(f("pelnodexInstall.exe")).Length = 8192, "missing and size")
        Check(File.GetLastWriteTime(f("Report/Report.txt")) = #2026-08-01 09:30:00#, "sub-folder write time")
        Check(File.GetLastWriteTime(f("pelnodexTabletPc.exe")).Millisecond = 500, "same to the second")
        log = App(dir, "", fc)
        ' A third run right after must find every file up to date.
        Check(log.Contains("msg 모든파일이 최신버전입니다."), log)
    End Sub

    ''' <summary>
    ''' With the vendor database stopped, HospFile must still restore the files from the hospital DB
    ''' and start pelnodexMain.exe with no argument. Finally restarts the vendor database so the
    ''' later tests find it.
    ''' </summary>
    Public Sub TestHospFileRestoresWithoutVendorAndStartsMain()
        HospitalHoldsFiles()
        Sh("bash stubs/db.sh stop vendor")
        Try
            Dim dir = NewRun()
            Check(Not App(dir, "HospFile").Contains("msg"), "no message")
            Check(File.Exists(Path.Combine(dir, "notice.txt")) AndAlso File.Exists(Path.Combine(dir, "Report", "Report.txt")), "restored")
            Check(Started(dir) = "pelnodexMain.exe " & vbLf, "main program")
        Finally
            Sh("bash stubs/db.sh start vendor")
        End Try
    End Sub

    Public Sub TestConversionAndInstallButtons()
        Dim dir = NewRun()
        Check(App(dir, "", "VV_CLICK=btnConv", "VV_CLOSE=1").Contains("msg 변환프로그램 파일이 존재하지 않습니다."), "no conversion program")
        Check(Not App(dir, "", "VV_CLICK=btnPelnodexInstall", "VV_CLOSE=1").Contains("msg"), "no install program")
        File.WriteAllBytes(Path.Combine(dir, "pelnodexDataConversion.exe"), Stub())
        File.WriteAllBytes(Path.Combine(dir, "pelnodexInstall.exe"), Stub())
        App(dir, "", "VV_CLICK=btnConv", "VV_CLOSE=1")
        Check(Started(dir) = "pelnodexDataConversion.exe " & vbLf, "conversion program")
        App(dir, "", "VV_CLICK=btnPelnodexInstall", "VV_CLOSE=1")
        ' started.log already holds the conversion line, so Started returns at once. The sleep
        ' gives the install program time to append its own line, which the check then looks for at
        ' the end.
        Threading.Thread.Sleep(3000)
        Check(Started(dir).EndsWith("pelnodexInstall.exe " & vbLf), "install program")
    End Sub
End Module
