' Runs every Sub named Test* of this assembly and prints "N passed, N failed". Started with
' VV_CHILD=1 it is the updater itself instead (see Driver), so that a test can start the program in a
' folder of its own with any argument. Needs the databases and stand-ins that tests/run.sh starts.
Imports System.Reflection

Module Harness
    Public ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Repo As String = Path.GetFullPath(Path.Combine(Bin, "..", "..", "..", ".."))
    Public Const HospDb As String = "server=127.0.0.1;port=3106;uid=csuser;pwd=<HOSPITAL_DB_PASSWORD>;database=cs2002;charset=utf8mb4"
    Public Const VendDb As String = "server=127.0.0.1;port=3108;uid=root;pwd=<VENDOR_DB_PASSWORD>;database=cpm;charset=utf8mb4"
    Public Const Ini As String = "[0002]" & vbCrLf & "02=127.0.0.1" & vbCrLf & "106=3106" & vbCrLf & "04=cs2002" & vbCrLf & "150=V00010001" & vbCrLf

    <STAThread>
    Function Main(args As String()) As Integer
        If Environment.GetEnvironmentVariable("VV_CHILD") = "1" Then Driver.Run() : Return 0
        Dim passed = 0, failed = 0
        For Each t In GetType(Harness).Assembly.GetTypes()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static).Where(Function(x) x.Name.StartsWith("Test"))
                If args.Length > 0 AndAlso Not m.Name.Contains(args(0)) Then Continue For
                Try
                    Sh("bash stubs/db.sh seed stubs/pelnodexMain/bin/Debug && bash stubs/db.sh reset")
                    m.Invoke(Nothing, Nothing)
                    passed += 1 : Console.WriteLine("PASS " & m.Name)
                Catch ex As Exception
                    failed += 1 : Console.WriteLine("FAIL " & m.Name & ": " & If(ex.InnerException, ex).ToString())
                End Try
                ConClose(MainConnection) : ConClose(ServerConnection)
            Next
        Next
        Console.WriteLine($"{passed} passed, {failed} failed")
        Return If(failed = 0 AndAlso passed > 0, 0, 1)
    End Function

    Sub Check(ok As Boolean, what As String)
        If Not ok Then Throw New Exception(what)
    End Sub

    Sub Sh(command As String)
        Dim p = Process.Start(New ProcessStartInfo("bash", "-c """ & command & """") With {.UseShellExecute = False, .WorkingDirectory = Repo})
        p.WaitForExit()
        Check(p.ExitCode = 0, command)
    End Sub

    ''' <summary>A new program folder holding the updater and SuClient.ini, as a first install has it.</summary>
    Function NewRun(Optional iniMore As String = "") As String
        Dim dir = Path.Combine(Path.GetTempPath(), "vvt", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(Bin)
            If Not Path.GetFileName(f).StartsWith("pelnodex") AndAlso Not f.EndsWith(".ini") AndAlso Not f.EndsWith(".log") Then File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(dir, "SuClient.ini"), Ini & iniMore)
        Return dir
    End Function

    ''' <summary>Starts the updater in dir with arg (and VV_ settings for the Driver); returns the Driver's log.</summary>
    Function App(dir As String, arg As String, ParamArray env As String()) As String
        Dim si As New ProcessStartInfo("mono", "velleVik.Tests.exe " & arg) With {.UseShellExecute = False, .WorkingDirectory = dir}
        si.EnvironmentVariables("VV_CHILD") = "1"
        For Each kv In env
            si.EnvironmentVariables(kv.Split("="c)(0)) = kv.Substring(kv.IndexOf("="c) + 1)
        Next
        Dim log = Path.Combine(dir, "driver.log")
        File.Delete(log)
        Dim p = Process.Start(si)
        If Not p.WaitForExit(180000) Then p.Kill() : Throw New Exception("the updater did not end: " & arg)
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    ''' <summary>What the stand-in programs started in dir wrote, once one has (they start on their own).</summary>
    Function Started(dir As String) As String
        Dim log = Path.Combine(dir, "started.log")
        For i = 1 To 100
            If File.Exists(log) Then Threading.Thread.Sleep(300) : Return File.ReadAllText(log)
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    Function Stub() As Byte()
        Return File.ReadAllBytes(Path.Combine(Repo, "stubs", "pelnodexMain", "bin", "Debug", "pelnodexMain.exe"))
    End Function

    Function Hosp(sql As String) As String
        Return MySqlHelper.ExecuteScalar(HospDb, sql) & ""
    End Function

    Function Vend(sql As String) As String
        Return MySqlHelper.ExecuteScalar(VendDb, sql) & ""
    End Function

    ''' <summary>In this process: the connections and settings that Sub Main sets for a plain start.</summary>
    Sub Connect()
        MainConnection = New MySqlConnection(HospDb) : MainConnection.Open()
        ServerConnection = New MySqlConnection(VendDb) : ServerConnection.Open()
        setR = New modUpdate.SetupRecord With {.DbDir = "cs2002", .FileTable = "eclickfiles", .VersionTable = "versionlist",
            .YoyangNo = "12345678", .Arg = "A", .UpdatePath = Bin & "update", .DeletePath = Bin & "DeletedFiles"}
        Directory.CreateDirectory(setR.DeletePath)
    End Sub
End Module
