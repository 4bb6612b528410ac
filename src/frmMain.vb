' Declares the main window's controls, its startup and disposal, the texts and numeric settings
' other code reads through public fields, and the native Windows calls used for program icons and
' shell actions. The constructor builds the designer controls first, then turns on flicker-free
' custom painting, records how many images ImageList1 holds, and leaves the form hidden. Dispose
' releases the designer's component container before the base form cleans up. The remaining
' private fields hold state shared by the form's other methods, such as the process array, the
' application state and a VB Collection.
Imports fsButton.fsButton
Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The order matters: ImageList1 exists only after InitializeComponent has run, so reading its
    ''' image count any earlier would throw a NullReferenceException.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(Windows.Forms.ControlStyles.DoubleBuffer, True)
        ' Together with DoubleBuffer and UserPaint, this makes the form draw all of its painting
        ' in WM_PAINT into an off-screen buffer, which avoids flicker. ResizeRedraw makes the
        ' whole client area repaint after every resize rather than only the newly exposed strip.
        Me.SetStyle(Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.ResizeRedraw, True)
        Me.SetStyle(Windows.Forms.ControlStyles.UserPaint, True)
        designerImages = ImageList1.Images.Count


        ' The constructor ends with the form invisible, so showing it is left to the code that
        ' creates it.
        Me.Visible = False

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not on finalization, while
        ' the base class is always called so it can free the window handle.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvMain As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lvTemp As System.Windows.Forms.ListView
    Friend WithEvents btnConnections As fsButton.fsButton
    Friend WithEvents FsButton1 As fsButton.fsButton
    Friend WithEvents FsButton2 As fsButton.fsButton
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents btnKeylogger As fsButton.fsButton
    Friend WithEvents btnPorts As fsButton.fsButton
    Friend WithEvents btnSuspicious As fsButton.fsButton
    Friend WithEvents phbKeylogger As PictureHoverButton
    Friend WithEvents phbConnections As PictureHoverButton
    Friend WithEvents phbPorts As PictureHoverButton
    Friend WithEvents phbPrograms As PictureHoverButton
    Friend WithEvents phbCopy As PictureHoverButton
    Friend WithEvents phbFileInfo As PictureHoverButton
    Friend WithEvents phbClose As PictureHoverButton
    Friend WithEvents phbSearch As PictureHoverButton
    Friend WithEvents mnuOptions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuKill As System.Windows.Forms.MenuItem
    Friend WithEvents phbSave As PictureHoverButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents picBubble As System.Windows.Forms.PictureBox
    Private m_PId_Selected As String
    Friend WithEvents PictureHoverButton1 As PictureHoverButton
    Friend WithEvents picSearch As System.Windows.Forms.PictureBox
    Friend WithEvents tmrSearch As System.Windows.Forms.Timer
    Friend WithEvents lnkAbout As System.Windows.Forms.LinkLabel
    Public SearchLocation As Integer
    Public GoogleFoundThreshhold As Integer = 11000
    Public YahooFoundThreshhold As Integer = 27000
    Public DefaultBubbleText As String = "Click one of the buttons below to begin using Anti Hacker..."
    Public KeyloggerBubbleText As String = "The KeyLogger Scanner conducts a deep system scan for system hook, timer, driver-based keyloggers."
    Public ConnectionsBubbleText As String = "The Connection Monitor finds all remote Internet connections to your computer and where they are located."
    Public PortsBubbleText As String = "The Open Port Checker tests your firewall security by conducting an instant port scan of your system. "
    Public ProgramsBubbleText As String = "Scan for rare kinds of spyware, hacking tools, hidden servers, invisible processes, and other potentially harmful programs."
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents lblBubble As System.Windows.Forms.Label
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Friend WithEvents lblCap As System.Windows.Forms.Label
    Friend WithEvents picClose As System.Windows.Forms.PictureBox
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lnkKey As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdHide As fsButton.fsButton

#End Region

    ''' <summary>
    ''' The form starts in STARTING_UP and keeps that value until some other method assigns a new
    ''' state.
    ''' </summary>
    Private appState As ApplicationState = ApplicationState.STARTING_UP
    Private aniThread As Thread
    Private processes As System.Diagnostics.Process()

    Private i As Integer

    Private myicon As IntPtr
    ' How many images the designer put in ImageList1; the scans add program icons after them.
    Private designerImages As Integer
    Private theicon As System.Drawing.Icon

    ''' <summary>
    ''' This is a Microsoft.VisualBasic.Collection, which is indexed from 1 and can also look items
    ''' up by string key.
    ''' </summary>
    Private m_Col As New Collection

    ''' <summary>
    ''' These are standard Win32 values: 5 is the show command for SHELLEXECUTEINFO.nShow, and 12 is
    ''' the fMask flag that invokes an item's context-menu verb, such as opening its Properties
    ''' dialog.
    ''' </summary>
    Private Const SW_SHOW As Integer = 5
    Private Const SEE_MASK_INVOKEIDLIST As Integer = 12

    ''' <summary>
    ''' This ANSI entry point returns an icon handle for the given index inside an executable. The
    ''' caller owns that handle and must release it with DestroyIcon, declared below, or the GDI
    ''' handle leaks.
    ''' </summary>
    Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hIcon As IntPtr, ByVal lpszExeFileName As String, ByVal nIconIndex As Int32) As IntPtr
    Private Declare Function SetWindowText Lib "user32" Alias "SetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As String) As Long
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' SetLastError keeps the Win32 error code so that Marshal.GetLastWin32Error can read it when
    ''' the call returns zero. CharSet.Auto binds to the Unicode entry point on NT-based Windows.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ShellExecuteEx", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function ShellExecuteEX(ByVal SEI As SHELLEXECUTEINFO) As Integer
    End Function

End Class
