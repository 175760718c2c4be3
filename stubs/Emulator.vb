' Stand-in for a C64 emulator (VICE x64.exe, CCS64.exe, hoxs64.exe, ...: any name the other stand-ins
' do not take; the build lays it as stubs/bin/Emulator/x64.exe). It records its command line and the
' first file it was given, also in the forms "<file>:<name>" and "<file>,<index>" of the start profiles.
Imports System.IO

Module Emulator

    Function Run(StubName As String, args As String()) As Integer
        Dim FirstFile As String = ""
        For Each Arg As String In args
            Dim Candidate As String = LinuxPath(Arg)
            For Length As Integer = Candidate.Length To 1 Step -1
                If (Length = Candidate.Length OrElse ":,".Contains(Candidate(Length))) AndAlso File.Exists(Candidate.Substring(0, Length)) Then
                    FirstFile = Candidate.Substring(0, Length)
                    Exit For
                End If
            Next
            If FirstFile <> "" Then Exit For
        Next
        Record(StubName, FirstFile, args)
        Return 0
    End Function

End Module
