Imports System.IO

''' <summary>
''' What the whole program shares: the window message that brings a running copy forward, the
''' settings store and the licence client.
''' </summary>
Module globals

    Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer

    ' Every copy registers the same name, so every copy gets the same message number.
    Public ReadOnly MessageId As Integer = RegisterWindowMessage("AntiHacker.ShowRunningCopy")

    Public myAppSettings As New AppSettings(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Anti Hacker", "settings.txt"))

    Public myAPI As New LicenseAPI()

End Module
