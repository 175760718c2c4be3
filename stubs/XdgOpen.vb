' Stand-in for the desktop's opener xdg-open (file associations, web browser), which stands for the
' Windows shell when a program runs Process.Start(<file or address>). It records what it was asked
' to open (launcher stubs/bin/xdg-open).
Module XdgOpen

    Function Run(args As String()) As Integer
        Record("xdg-open", String.Join(" ", args), args)
        Return 0
    End Function

End Module
