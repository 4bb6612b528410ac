Imports System.IO
Imports System.Management
Imports System.Net

''' <summary>
''' The three answers a licence check can get.
''' </summary>
Public Enum KeyCheck
    Accepted
    Refused
    NotReached
End Enum

''' <summary>
''' The program's licence client: the key, this machine's disk serial and whether the program
''' runs in demo mode. Only the vendor's licence server can accept a key.
''' </summary>
Public Class LicenseAPI

    ' The key in use: the stored one, or the one being checked.
    Public ProductKey As String = myAppSettings.getValue("ProductKey")

    ' True until the licence server has accepted the key.
    Public DemoMode As Boolean = True

    ' What failed when the server was not reached.
    Public LastError As String = ""

    ''' <summary>
    ''' The serial number of this machine's first disk, or "" where WMI cannot answer.
    ''' </summary>
    Public ReadOnly Property HDDSerial() As String
        Get
            Try
                For Each media As ManagementObject In New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_PhysicalMedia").Get()
                    Return Trim(CStr(media("SerialNumber")))
                Next
            Catch
            End Try
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Sends the key and HDDSerial to the licence server. The page answers ACCEPTED for a valid
    ''' key; any other page refuses it. Only an accepted key is stored and ends demo mode.
    ''' </summary>
    Public Function Check(ByVal key As String) As KeyCheck
        ProductKey = key
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://www.vendor.example/activate.cgi?serial=" & Uri.EscapeDataString(key) & "&hcode=" & HDDSerial), HttpWebRequest)
            request.Timeout = 8000
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                If Trim(reader.ReadToEnd()) <> "ACCEPTED" Then Return KeyCheck.Refused
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.NameResolutionFailure Then LastError = "DNS Resolve Failed" Else LastError = ex.Message
            Return KeyCheck.NotReached
        End Try
        myAppSettings.setValue("ProductKey", key)
        DemoMode = False
        Return KeyCheck.Accepted
    End Function

End Class
