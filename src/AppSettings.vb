Imports System.IO

''' <summary>
''' The program's settings store: one "name TAB value" line a setting, saved on every change.
''' </summary>
Public Class AppSettings

    Private ReadOnly fileName As String
    Private ReadOnly values As New Dictionary(Of String, String)

    Public Sub New(ByVal fileName As String)
        Me.fileName = fileName
        If File.Exists(fileName) Then
            For Each line As String In File.ReadAllLines(fileName)
                Dim parts() As String = Split(line, vbTab)
                If UBound(parts) = 1 Then values(parts(0)) = parts(1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns "" for a setting that was never set.
    ''' </summary>
    Public Function getValue(ByVal name As String) As String
        Dim value As String = ""
        If values.TryGetValue(name, value) Then Return value
        Return ""
    End Function

    Public Sub setValue(ByVal name As String, ByVal value As String)
        values(name) = value
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllLines(fileName, values.Select(Function(setting) setting.Key & vbTab & setting.Value))
    End Sub

End Class
