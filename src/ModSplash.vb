' Shows FrmSplash modally as an about box, or non-modally at startup until SplashClose disposes
' it.
Option Explicit On
Option Infer Off
Module ModSplash
    
    Public Sub SplashAbout()
        With FrmSplash
            .ShowDialog()
            .Dispose()
        End With
    End Sub
    Public Sub SplashShow()

        With FrmSplash
            .PublicStartup = True
            .Show()
            ' Forces an immediate repaint so the splash appears before startup work continues.
            .Refresh()
        End With

    End Sub
   
    Public Sub SplashClose()

    ' CLOSE AND DISPOSE SPLASH FORM
    With FrmSplash
        .Close()
        .Dispose()
    End With

    End Sub
End Module
