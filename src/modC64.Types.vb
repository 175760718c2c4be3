Partial Public Module modC64

    ''' <summary>
    ''' The value is the icon index of the type; imgMain holds it at value - 1. Stored in the
    ''' database as iFileType/iArchivType. The names are the extensions, but Z7 (".7z").
    ''' </summary>
    Public Enum FileType
        NONE = 0
        Unknown = 0
        D64 = 1
        D71
        T64
        PRG
        P00
        TAP
        G64
        CRT
        TXT
        PDF
        D81
        ZIP
        RAR
        Z7
        JPG
        PNG
        NFO
        DIZ
        VSF
        BMP
        GIF
        MP3
        C64
        TIFF
        VFL
        MP4
        AVI
        LNX
        Z64
        GZ
        NIB
        LHA
        SFX
        ARC
        SDA
        ISO
        SID
    End Enum

    Public Enum FileCategory
        C64
        Text
        PDF
        Archiv
        Grafic
        Media
    End Enum

End Module
