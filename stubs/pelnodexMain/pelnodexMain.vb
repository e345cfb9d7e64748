' Stand-in for the vendor's programs that the updater starts (served as pelnodexMain.exe,
' pelnodexTabletPc.exe, pelnodexDataConversion.exe and pelnodexInstall.exe): it writes its own
' name and arguments to started.log beside it. It also holds ClickAS, the service check that the
' updater looks for in pelnodexMain.exe; this stand-in always refuses.
Imports System.IO

Module pelnodexMain
    Sub Main(args As String())
        Dim exe As String = Environment.GetCommandLineArgs()(0)
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(exe)), "started.log"),
                           Path.GetFileName(exe) & " " & String.Join(" ", args) & vbLf)
    End Sub
End Module

Public Class ClickAS
    ''' <summary>The service check: answers 1 when the clinic may run the program. Always refuses.</summary>
    Public Function Check(YoyangKiho As String, maCon As Object, showMessage As Boolean) As Integer
        If showMessage Then MsgBox("서비스 확인에 실패하였습니다. (" & YoyangKiho & ")")
        Return 0
    End Function
End Class
