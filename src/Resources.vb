''' <summary>
''' Reads the project's resources (My Project\Resources.resx) by name.
''' </summary>
Public Class Resources

    Public Shared Function GetString(ByVal name As String) As String
        Return My.Resources.ResourceManager.GetString(name)
    End Function

    Public Shared Function GetImage(ByVal name As String) As Image
        Return CType(My.Resources.ResourceManager.GetObject(name), Image)
    End Function

End Class
