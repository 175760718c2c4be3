' Stand-in for Tools\Sidplay3\Sidplay3.exe, started by C64Archiv as
' "-console [-hide] ""<sid>"" -o<tune>" (play), "-console [-hide] ""<sid>"" -p" (pause) and "... -s" (stop).
' No sound: each call answers on its standard output what C64Archiv reads and ends. Play gives
' @InitTune<n> and @Start, with the tune from -o when the SID header counts it, else the header's start
' tune; -p gives @Pause, -s gives @Stop. A file that is no PSID/RSID is an error (exit code 1). Each call
' is recorded in the stand-ins' log.
Imports System.IO

Module Sidplay3

    Function Run(args As String()) As Integer
        Dim SidPath As String = "", Tune As Integer = 0
        Record("Sidplay3", "", args)
        For Each Arg As String In args
            Select Case True
                Case Arg = "-s"
                    Console.WriteLine("@Stop")
                    Return 0
                Case Arg = "-p"
                    Console.WriteLine("@Pause")
                    Return 0
                Case Arg.StartsWith("-o")
                    Integer.TryParse(Arg.Substring(2), Tune)
                Case Not Arg.StartsWith("-")
                    SidPath = LinuxPath(Arg)
            End Select
        Next

        ' Header: "PSID" or "RSID", number of tunes at 14, start tune at 16 (big-endian words).
        Dim Header(17) As Byte
        If File.Exists(SidPath) Then
            Using SidFile As FileStream = File.OpenRead(SidPath)
                SidFile.Read(Header, 0, Header.Length)
            End Using
        End If
        Dim Magic As String = Text.Encoding.ASCII.GetString(Header, 0, 4)
        If Magic <> "PSID" AndAlso Magic <> "RSID" Then
            Console.Error.WriteLine("Sidplay3: no SID file: " & SidPath)
            Return 1
        End If
        If Tune < 1 OrElse Tune > Header(14) * 256 + Header(15) Then Tune = Math.Max(1, Header(16) * 256 + Header(17))
        Console.WriteLine("@InitTune" & Tune)
        Console.WriteLine("@Start")
        Return 0
    End Function

End Module
