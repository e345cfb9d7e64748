' The hospital test update and the test tables.
Module HpTestTests
    Public Sub TestHospitalTestUpdate()
        ' cs_testupdate = '1' turns on the hospital test update, whose versions come from
        ' versionlist_hptest, emptied on the next line.
        Vend("UPDATE cs SET cs_testupdate = '1'")
        Vend("DELETE FROM versionlist_hptest")
        Dim dir = NewRun()
        ' With that table empty, the form must show V00010000 instead of the INI's 150 value
        ' V00010001, and that value must be written under key 149.
        Check(App(dir, "", "VV_CLOSE=1").Contains("form V00010000 panel=True"), "empty version table")
        Check(File.ReadAllText(Path.Combine(dir, "SuClient.ini")).Contains("149=V00010000"), "INI 149")
        Vend("INSERT INTO versionlist_hptest (vl_gubun, vl_version) VALUES ('001', 'V00030001')")
        ' This run starts from the 149 value V00020001, so the form shows it, and the update takes
        ' V00030001 into setup 00/135 along with the hptest files.
        dir = NewRun("149=V00020001" & vbCrLf)
        Dim log = App(dir, "", "VV_CLICK=btnVersionUpdate")
        Check(log.Contains("form V00020001 panel=True") AndAlso log.Contains("msg 완료되었습니다."), log)
        Check(Hosp("SELECT su_value FROM setup WHERE su_kwamok = '00' AND su_no = '135'") = "V00030001", "setup 00/135")
        Check(File.Exists(Path.Combine(dir, "hptest.txt")) AndAlso Hosp("SELECT COUNT(*) FROM eclickfiles_hptest") = "2", "files")
    End Sub

    Public Sub TestTestUpdateOnlyForThisClinicInTerm()
        Connect()
        Dim rule = Function(sql As String) As Boolean
                       ' Each call first resets the cs row to the same baseline and then changes
                       ' only the columns in sql, so each case differs from the others by those
                       ' columns alone.
                       Vend("UPDATE cs SET cs_testupdate = '1', cs_lymd = '', cs_jungji = '', cs_etc15 = '', cs_code = '12345678'")
                       Vend("UPDATE cs SET " & sql)
                       Return CPMTestUpChk()
                   End Function
        Dim tomorrow = Now.AddDays(1).ToString("yyyyMMdd"), yesterday = Now.AddDays(-1).ToString("yyyyMMdd")
        Check(rule($"cs_lymd = '{tomorrow}', cs_jungji = '{Now:yyyyMMdd}'"), "in term")
        Check(Not rule($"cs_jungji = '{yesterday}'") AndAlso Not rule($"cs_lymd = '{yesterday}'"), "ended")
        Check(Not rule("cs_etc15 = '1'") AndAlso Not rule("cs_code = '99999999'") AndAlso Not rule("cs_testupdate = '0'"), "left out")
    End Sub

    Public Sub TestTestTablesSkipTheRecords()
        ' 148=Y selects the _test tables, and with them no update record may be written to
        ' proupdate or proupdateclient in either database.
        Dim dir = NewRun("148=Y" & vbCrLf)
        Dim log = App(dir, "", "VV_VERSION=V00000000", "VV_CLICK=btnVersionUpdate")
        Check(log.Contains("msg 완료되었습니다.") AndAlso File.Exists(Path.Combine(dir, "test.txt")), log)
        Check(Hosp("SELECT COUNT(*) FROM eclickfiles_test") = "2" AndAlso Hosp("SELECT COUNT(*) FROM versionlist_test") = "1", "test tables")
        Check(Vend("SELECT COUNT(*) FROM proupdate") = "0" AndAlso Vend("SELECT COUNT(*) FROM proupdateclient") = "0" AndAlso Hosp("SELECT COUNT(*) FROM proupdateclient") = "0", "no records")
    End Sub
End Module
