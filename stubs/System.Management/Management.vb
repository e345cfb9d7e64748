' Stand-in for WMI (System.Management), whose ManagementObjectSearcher.Get Mono doesn't implement:
' it answers the one query that the updater makes, a process's ExecutablePath by its ProcessId, from
' Linux's /proc. For a program that Mono runs, the path is that of the program, not of mono.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable
        Private ReadOnly query As String

        Public Sub New(queryString As String)
            query = queryString
        End Sub

        ''' <summary>The processes that "SELECT ... FROM Win32_Process WHERE ProcessId = N" asks for.</summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim result As New ManagementObjectCollection
            Dim m As Match = Regex.Match(query, "FROM\s+Win32_Process\s+WHERE\s+ProcessId\s*=\s*(\d+)", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException(query)
            Dim proc As String = "/proc/" & m.Groups(1).Value
            If Directory.Exists(proc) Then result.Add(New ManagementObject(ExecutablePath(proc)))
            Return result
        End Function

        Private Shared Function ExecutablePath(proc As String) As String
            Dim exe As String = ReadLink(proc & "/exe")
            If Not Path.GetFileName(exe).StartsWith("mono") Then Return exe
            For Each arg As String In File.ReadAllText(proc & "/cmdline").Split(ChrW(0))
                If arg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then Return Path.Combine(ReadLink(proc & "/cwd"), arg)
            Next
            Return exe
        End Function

        Private Declare Function readlink Lib "libc" (path As String, buffer As Byte(), size As Integer) As Integer

        Private Shared Function ReadLink(link As String) As String
            Dim buffer(4095) As Byte
            Dim length As Integer = readlink(link, buffer, buffer.Length)
            Return If(length > 0, Encoding.UTF8.GetString(buffer, 0, length), "")
        End Function

        ''' <summary>Holds nothing to release: /proc is read at each Get.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly executablePath As String

        Friend Sub New(path As String)
            executablePath = path
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                If String.Equals(propertyName, "ExecutablePath", StringComparison.OrdinalIgnoreCase) Then Return executablePath
                Throw New NotSupportedException(propertyName)
            End Get
        End Property
    End Class

End Namespace
