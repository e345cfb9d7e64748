' Stand-in for the vendor's pelnodexVersionConversion.dll: it writes each conversion that it is
' handed to conversions.log beside it and answers True for a non-empty one.
Imports System.IO

Public Class clsVersionConversion
    Public Function versionConversion(conversion As String, showMessage As Boolean) As Boolean
        Dim folder As String = Path.GetDirectoryName(GetType(clsVersionConversion).Assembly.Location)
        File.AppendAllText(Path.Combine(folder, "conversions.log"), conversion & vbLf)
        Return Not String.IsNullOrEmpty(conversion)
    End Function
End Class
