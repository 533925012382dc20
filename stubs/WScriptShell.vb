' Stand-in for the Windows Script Host shell object (ProgId WScript.Shell), which Mono has no COM
' to create: only CreateShortcut, whose Save writes a shortcut file naming the target and folder.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WScriptShell
    Public Function CreateShortcut(path As String) As WScriptShortcut
        Return New WScriptShortcut With {.FullName = path}
    End Function
End Class

Public Class WScriptShortcut
    Public Property FullName As String
    Public Property Description As String
    Public Property Hotkey As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String

    Public Sub Save()
        IO.File.WriteAllText(FullName, String.Format("TargetPath={1}{0}WorkingDirectory={2}{0}Description={3}{0}Hotkey={4}{0}",
                                                     vbCrLf, TargetPath, WorkingDirectory, Description, Hotkey))
    End Sub
End Class
