''' <summary>
''' About dialog. cmdOK is both its only button and its CancelButton, so OK and Escape both close it
''' with DialogResult.Cancel.
''' </summary>
Public Class frmInfo

    Private Sub frmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = AppName
        lblAbout.Text = TranslateText("Info über C64-Archiv:")
        lblMe.Text = "Copyright (C) 2009 - 2025" & Environment.NewLine & _
                     "by Jonas Weber" & Environment.NewLine & _
                     "Email: info@jweber.example"

        lblCredits.Text = "Thanks to all for the support! Special thanks to:"
        ' ListBox1 is not sorted, so the credits appear in the order they are added here.
        With ListBox1.Items
            .Add("Anton Berger (www.code-host.example/SevenZipExtractor)")
            .Add("Nexor/Style (www.style64.org/dm)")
            .Add("Karl Lindner (karl@mail.example)")
            .Add("Ivan Petrov (www.7-zip.org)")
            .Add("Ole T. Larsen (www.code-host.example/Sidplay3)")
            .Add("Jim Foley (www.jim-foley.example/sc.html)")
            .Add("Pablo from Lemon64 forum")
            .Add("Martin Becker (www.martin-becker.example)")
            .Add("Moritz from MCC (www.mcc64.be)")
            .Add("Frank Heller (www.gamebase64.com)")
            .Add("Paul Reiter (www.c64preservation.com)")
            .Add("Stefan Kramer (www.uni-host.example/~kramer/personal.html)")
            .Add("Tom Grant (www.tgrant.example/index.html)")
            .Add("VICE (www.vice-emu.sourceforge.io)")
            .Add("zOR/nIGHTFALL (www.nightfallcrew.com)")
        End With

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Close()

    End Sub

End Class
