' Sustituto de AgoraServer.exe: el programa sólo lee su información de versión (ProductName y ProductVersion, en AgoraServer.vbproj).
Module AgoraServer

    Sub Main()
    End Sub

End Module
