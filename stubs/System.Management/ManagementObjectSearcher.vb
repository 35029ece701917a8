' Stand-in for the part of System.Management (WMI) that SSDRinfo calls, for running off Windows:
' the Win32_Process query, answered from this machine's /proc.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObjectSearcher

        Private ReadOnly Query As String

        Public Sub New(queryString As String)
            Query = queryString
        End Sub

        ''' <summary>
        ''' One object per running process, with its CommandLine (the arguments joined by single
        ''' spaces, Nothing when it has none) and its ProcessID. A process that ends meanwhile is skipped.
        ''' </summary>
        Public Function [Get]() As List(Of ManagementObject)
            If Not Regex.IsMatch(Query, "\bFROM\s+Win32_Process\s*$", RegexOptions.IgnoreCase) Then
                Throw New NotSupportedException("Only the Win32_Process class can be queried: " & Query)
            End If
            Dim processes As New List(Of ManagementObject)
            For Each folder As String In Directory.GetDirectories("/proc")
                Dim pid As Integer
                If Not Integer.TryParse(Path.GetFileName(folder), pid) Then Continue For
                Dim args() As String
                Try
                    args = File.ReadAllText(Path.Combine(folder, "cmdline")).TrimEnd(ChrW(0)).Split(ChrW(0))
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Continue For
                End Try
                Dim commandLine As String = String.Join(" ", args)
                processes.Add(New ManagementObject(If(commandLine = "", Nothing, commandLine), pid))
            Next
            Return processes
        End Function

    End Class

    Public Class ManagementObject

        Private ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(commandLine As String, processID As Integer)
            Properties("CommandLine") = commandLine
            Properties("ProcessID") = processID
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property

    End Class

End Namespace
