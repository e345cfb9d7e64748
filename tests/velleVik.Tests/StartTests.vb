' The start: Sub Main, the INI and setup reads it rests on.
Imports System.Reflection

Module StartTests
    Public Sub TestStartOpensWindowThatDragsAndCloses()
        Dim dir = NewRun()
        ' VV_DRAG sends a mouse press at (10,10) and a move to (40,40) on Label1, so the window
        ' must move by that 30-pixel step both ways. V00010001 is the INI's 150 value.
        Dim log = App(dir, "", "VV_DRAG=1", "VV_CLOSE=1")
        Check(log.Contains("form V00010001 panel=True close=True"), log)
        Check(log.Contains("moved 30 30"), log)
        Check(log.EndsWith("end" & vbLf), log)
    End Sub

    Public Sub TestWrongHospitalPortEndsWithMessage()
        Dim dir = NewRun()
        ' Only the port differs from the working INI, so the run must show just the connection
        ' message and end without the window.
        File.WriteAllText(Path.Combine(dir, "SuClient.ini"), Ini.Replace("106=3106", "106=3199"))
        Dim log = App(dir, "")
        Check(log = "msg 병원 서버 데이터베이스 연결에 실패하였습니다." & vbLf & "end" & vbLf, log)
    End Sub

    Public Sub TestIniReadsDefaultsAndWrites()
        Dim file = Path.Combine(Bin, "SuClient.ini")
        ' Key 02 is set only under [0001], and 148 has spaces around its key and value. The read
        ' must therefore take Server, Port, DbDir and ClientVersion as defaults for [0002] and
        ' still see 148 as Y.
        IO.File.WriteAllText(file, "[0001]" & vbCrLf & "02=elsewhere" & vbCrLf & "[0002]" & vbCrLf & " 148 = Y " & vbCrLf)
        GetType(modUpdate).GetMethod("SettingRead_SuClient", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Check(setR.DbDir = "cs2002" AndAlso setR.Server = "LOCALHOST" AndAlso setR.Port = "3106" AndAlso setR.ClientVersion = "", "defaults")
        Check(setR.Test AndAlso setR.FileTable = "eclickfiles_test" AndAlso setR.VersionTable = "versionlist_test", "148=Y")
        ' Written under the other spelling of its name, as SetupUpdate does; a new key lands in its own section.
        IniFile_Write(Path.Combine(Bin, "Suclient.ini"), "0002", "150", "V00020001")
        IniFile_Write(file, "0003", "01", "x")
        Check(clientSetupRead("0002", "150") = "V00020001" AndAlso clientSetupRead("0001", "02") = "elsewhere", "written")
        ' A key in a section the file lacks is added, and reading a file that doesn't exist gives
        ' an empty string.
        Check(IniFile_Read(file, "0003", "01") = "x" AndAlso IniFile_Read(file & ".none", "0003", "01") = "", "new section, missing file")
        IO.File.Delete(file)
    End Sub

    Public Sub TestSetupReadsAndFileTableCreated()
        Connect()
        Check(ServerSetupRead("01", "005") = "예시의원" AndAlso ServerSetupRead("01", "999") = "", "setup")
        Hosp("DROP TABLE eclickfiles_hptest")
        setR.FileTable = "eclickfiles_hptest"
        GetType(modUpdate).GetMethod("TableCreate_eclickfiles", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        ' Twelve columns is the number of values that UpdateTests inserts into eclickfiles with
        ' INSERT ... SELECT.
        Check(Hosp("SELECT COUNT(*) FROM information_schema.columns WHERE table_name = 'eclickfiles_hptest'") = "12", "created")
    End Sub
End Module
