' The C1 start and the rules of its version conversions.
Module C1Tests
    Public Sub TestC1BringsHospitalUpToDateOnce()
        Dim dir = NewRun()
        Directory.CreateDirectory(Path.Combine(dir, "DeletedFiles"))
        File.WriteAllText(Path.Combine(dir, "DeletedFiles", "old.dll"), "old")
        Check(App(dir, "C1") = "end" & vbLf, "no window, no message")
        Check(Hosp("SELECT COUNT(*) FROM eclickfiles") = "6" AndAlso Hosp("SELECT COUNT(*) FROM versionlist") = "3", "files and versions")
        Check(Hosp("SELECT GROUP_CONCAT(vl_version) FROM versionlist WHERE vl_etc1 = '1'") = "V00021500", "converted")
        ' conversions.log gets one line for each conversion handed to the library in the run
        ' folder, so a single "conversion 2.15" line means V00021500 was converted exactly once.
        Check(File.ReadAllText(Path.Combine(dir, "conversions.log")) = "conversion 2.15" & vbLf, "conversion")
        Check(Hosp("SELECT su_value FROM setup WHERE su_kwamok = '00' AND su_no = '098'") = "V00021600", "setup 00/098")
        Check(Vend("SELECT COUNT(*) FROM proupdate WHERE p_yoyangkiho = '12345678'") = "3", "proupdate")
        Check(Directory.GetFiles(Path.Combine(dir, "DeletedFiles")).Length = 0 AndAlso Not File.Exists(Path.Combine(dir, "notice.txt")), "folder")
        ' The second C1 run must leave that log at one line, because V00021500 is already marked
        ' vl_etc1 = '1'.
        Check(App(dir, "C1") = "end" & vbLf AndAlso File.ReadAllText(Path.Combine(dir, "conversions.log")) = "conversion 2.15" & vbLf, "again")
        Hosp("UPDATE versionlist SET vl_etc1 = ''") ' the library can't be downloaded: the conversion waits, the rest is done
        Check(App(dir, "C1", "http_proxy=http://127.0.0.1:1") = "end" & vbLf, "no library")
        Check(Hosp("SELECT COUNT(*) FROM versionlist WHERE vl_etc1 = '1'") = "0" AndAlso Directory.GetFiles(Path.Combine(dir, "DeletedFiles")).Length = 0, "no library: done")
    End Sub

    Public Sub TestConversionsHandedOn()
        Connect()
        ' Every other row differs from b in one column besides the version, except a: c is marked
        ' done, the fourth has an empty conversion, d is four months old and e has gubun 002. a
        ' differs from b only by its lower version, yet it must be left out too.
        Hosp("INSERT INTO versionlist (vl_gubun, vl_version, vl_conversion, vl_etc1, vl_date) VALUES " &
             "('001', 'V00021420', 'a', '', NOW()), ('001', 'V00021500', 'b', '', NOW()), ('001', 'V00021501', 'c', '1', NOW()), " &
             "('001', 'V00021502', '', '', NOW()), ('001', 'V00021503', 'd', '', NOW() - INTERVAL 4 MONTH), ('002', 'V00021504', 'e', '', NOW())")
        Dim d = GetDic_Conversion()
        ' On failure, the message names the keys that came back.
        Check(d.Count = 1 AndAlso d("V00021500") = "b", String.Join(",", d.Keys))
    End Sub

    Public Sub TestConversionWaitsAnHourAfterAnUnfinishedOne()
        Connect()
        setR.Arg = "C1"
        Hosp("INSERT INTO versionlist (vl_gubun, vl_version, vl_conversion) VALUES ('001', 'V00021500', 'b')")
        Dim conv As New Dictionary(Of String, String) From {{"V00021500", "b"}}
        ' A ConvDate one minute old must hold the conversion back, and one two hours old must let
        ' it run, so the wait is pinned only between those two ages.
        Dim s As New Global.velleVik.My.MySettings With {.ConvDate = Now.AddMinutes(-1)}
        s.Save()
        VersionConversion(conv)
        Check(Hosp("SELECT vl_etc1 FROM versionlist") = "", "within the hour")
        s.ConvDate = Now.AddHours(-2)
        s.Save()
        VersionConversion(conv)
        Check(Hosp("SELECT vl_etc1 FROM versionlist") = "1", "after the hour")
        ' Comparing with Nothing checks that a conversion that runs also resets the saved
        ' ConvDate.
        Check(New Global.velleVik.My.MySettings().ConvDate = Nothing, "cleared after a conversion")
    End Sub
End Module
