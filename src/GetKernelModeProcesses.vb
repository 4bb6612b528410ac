' Declares three functions exported by the native GetKernelModeProcesses.dll so managed code can
' call them through the Declare (P/Invoke) mechanism. The Unicode modifier marshals every string
' argument as UTF-16.
Imports System.Text
Public Class GetKernelModeProcesses
    Friend Overloads Declare Unicode Function GetKernelModeProcesses Lib "GetKernelModeProcesses.dll" () As Boolean
    Friend Overloads Declare Unicode Function GetNumDrives Lib "GetKernelModeProcesses.dll" () As Integer
    ''' <summary>
    ''' The three StringBuilder arguments are output buffers for the native side to fill, so the
    ''' caller must give each one enough capacity beforehand. driverIndex is passed ByRef and so is
    ''' also written back to the caller.
    ''' </summary>
    Friend Overloads Declare Unicode Function GetDriverInfo Lib "GetKernelModeProcesses.dll" (ByVal index As Integer, ByRef driverIndex As IntPtr, ByVal driverId As StringBuilder, ByVal baseName As StringBuilder, ByVal fileName As StringBuilder) As Boolean
End Class
