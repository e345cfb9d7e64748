Imports System.Management

Public Class clsDirectorySearch
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the executable's folder, or an empty string if no process matches, no path is
    ''' readable, or the query fails.
    ''' </summary>
    Function SearchDir(processID As Long) As String
        Dim executableDirectory As String = ""

        ' Using WMI to query the process details
        Dim query As String = $"SELECT ExecutablePath FROM Win32_Process WHERE ProcessId = {processID} "
        Using searcher As New ManagementObjectSearcher(query)

            Try
                ' Loop through the query results (if any)
                Using results As ManagementObjectCollection = searcher.Get()
                    For Each managementObject As ManagementObject In results
                        ' Retrieve the executable path directly
                        Dim executablePath As String = managementObject("ExecutablePath")?.ToString()
                        If Not String.IsNullOrEmpty(executablePath) Then
                            ' Extract and return the directory (without the .exe file name)
                            executableDirectory = System.IO.Path.GetDirectoryName(executablePath)

                            Exit For ' Exit the loop once a valid path is found
                        End If
                    Next
                End Using
            Catch ex As Exception
                ' Handle the exception (you can log or display an error message if needed)
            End Try
        End Using
        ' Errors are swallowed, so callers must treat an empty string as not found.
        Return executableDirectory
    End Function
End Class
