' Builds the path to the engine executable in the App folder beside the launcher and starts it
' through the shell with App as its working directory. A missing file, or any exception while
' building the path or starting the process, is shown in a native message box instead of ending in
' an unhandled crash.
Imports System.Runtime.InteropServices
''' <summary>
''' Tiny launcher located at the root of the portable archive. It forwards to the real engine
''' inside App\ without requiring additional native dependencies.
''' </summary>
Module Program
    <DllImport("user32.dll", EntryPoint:="MessageBoxW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function MessageBoxW(owner As IntPtr, text As String, caption As String, type As UInteger) As Integer
    End Function

    <STAThread>
    Public Sub Main()
        Try
            ' BaseDirectory normally ends with a separator, so trimming it lets Combine insert
            ' exactly one, for example C:\X\ becomes C:\X\App.
            Dim appDir = IO.Path.Combine(System.AppContext.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar), "App")
            Dim exePath = IO.Path.Combine(appDir, "PaponIP.exe")

            ' Checking first lets the message show the exact expected path rather than a generic
            ' start failure.
            If Not IO.File.Exists(exePath) Then
                ShowError("Le moteur de PaponIP est introuvable." & vbCrLf & vbCrLf &
                          "Fichier attendu :" & vbCrLf & exePath & vbCrLf & vbCrLf &
                          "Réextrayez l'archive complète sans déplacer le dossier App.")
                Exit Sub
            End If

            Dim psi As New ProcessStartInfo With {
                .FileName = exePath,
                .WorkingDirectory = appDir,
                .UseShellExecute = True
            }

            ' The returned process is not waited on, so the launcher exits right after starting
            ' it.
            Process.Start(psi)
        Catch ex As Exception
            ShowError("Impossible de démarrer PaponIP." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub ShowError(msg As String)
        ' With no owner window, the box stands alone, and &H10 gives the error icon with an OK
        ' button.
        MessageBoxW(IntPtr.Zero, msg, "PaponIP — JaltaDor-Dev", &H10)
    End Sub
End Module
