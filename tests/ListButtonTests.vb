Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports AntiHacker

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own main window, while the
''' class fixture keeps one web server running for all of them.
''' </summary>
Public Class ListButtonTests
    Inherits UiTest
    Implements IClassFixture(Of WebStandIn)

    Private ReadOnly main As New frmMain()

    Public Sub New(ByVal web As WebStandIn)
        ' Set after the base constructor has cleared the proxy, so this class's web requests reach
        ' the shared server.
        WebRequest.DefaultWebProxy = web.Proxy
        main.Show()
    End Sub

    ''' <summary>
    ''' Runs the port checker with a port that this process listens on, and returns its row.
    ''' </summary>
    Private Function ScanPorts() As ListViewItem
        ' A fixed port lets the row be found by its text; the listener is held only while the scan
        ' runs.
        Dim listener As New TcpListener(IPAddress.Loopback, 47002)
        listener.Start()
        Click(main.phbPorts)
        listener.Stop()
        ' First throws if the scan listed no row for port 47002, which fails the test at this
        ' point.
        Return main.lvMain.Items.Cast(Of ListViewItem).First(Function(item) item.Text = "47002")
    End Function

    <Fact>
    Public Sub CopyItemsCopiesHeaderAndRowsOrSaysThereAreNone()
        ' Clicked before any scan, with an empty list, so the first message must be the one saying
        ' there is nothing to copy.
        Click(main.phbCopy)
        Dim row As ListViewItem = ScanPorts()
        Click(main.phbCopy)
        ' Message boxes are read and closed by the base class's timer, so the test pumps messages
        ' until both have been recorded.
        Pump(Function() messages.Count = 2)
        Assert.Equal("No Items To Copy: There are no items to copy.", messages(0))
        Assert.StartsWith("Items Copied: ", messages(1))
        Dim copied As String = Clipboard.GetText()
        ' The header, like each row, ends with a tab before the line break, so the row check below
        ' adds a tab before vbCrLf.
        Assert.StartsWith("Port" & vbTab & "Port Description" & vbTab & "Program" & vbTab & "Program Publisher" & vbTab & "Risk Level" & vbTab & "Program Location" & vbTab & vbCrLf, copied)
        ' Rows gives each item's cell texts in column order, and row.Index picks the scanned
        ' port's row out of them.
        Assert.Contains(vbCrLf & String.Join(vbTab, Rows(main.lvMain)(row.Index)) & vbTab & vbCrLf, copied)
    End Sub

    <Fact>
    Public Sub SaveItemsWritesHeaderAndRowsToChosenFile()
        ' A new GUID keeps the file name unique, so no earlier file can satisfy the check.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
        Dim row As ListViewItem = ScanPorts()
        ' The save dialog's type cannot be named here, so it is matched by its type name; the
        ' exact ComboBox type check skips subclasses, leaving the editable name box to take the
        ' path before Save is clicked.
        WhenShown(Of Form)(Sub(dialog)
                               Dim controls As List(Of Control) = dialog.Controls.Cast(Of Control).ToList()
                               controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) And c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                               controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                           End Sub, "DialogForm")
        ' The step is queued before the click because the dialog opens while the click's handler
        ' is running.
        Click(main.phbSave)
        Dim saved As String = IO.File.ReadAllText(file)
        IO.File.Delete(file)
        Assert.StartsWith("Port" & vbTab & "Port Description" & vbTab, saved)
        Assert.Contains(vbCrLf & String.Join(vbTab, Rows(main.lvMain)(row.Index)) & vbTab & vbCrLf, saved)
    End Sub

    <Fact>
    Public Sub FileInformationShowsPropertiesOfSelectedFileOrSaysWhy()
        ' Four clicks: an empty list, a list with nothing selected, a selected row whose location
        ' is not found, and a location that exists; only the first three give messages.
        Click(main.phbFileInfo)
        Dim row As ListViewItem = ScanPorts()
        Click(main.phbFileInfo)
        row.Selected = True
        Click(main.phbFileInfo)
        ' A Windows path, which MONO_IOMAP maps to the file <folder>/c:/tool.exe.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(folder, "c:"))
        IO.File.WriteAllText(Path.Combine(folder, "c:", "tool.exe"), "")
        ' Column 5 holds the program location, and this path names the file just created.
        row.SubItems(5).Text = folder & "/c:\tool.exe"
        Click(main.phbFileInfo)
        Directory.Delete(folder, True)
        Pump(Function() messages.Count = 3)
        Assert.Equal({"Please Select An Item: Please select an item to view more information.",
                      "Please Select An Item: Please selectan item to view more information.",
                      "Unable to find more information: Unable to find more information about this item."}, messages)
        ' The properties request is logged to the OPENED_LOG file as one line ending in a line
        ' feed.
        Assert.Equal("properties " & folder & "/c:\tool.exe" & vbLf, Opened())
    End Sub

    <Fact>
    Public Sub SearchOnlineOpensSearchForSelectedPortOrSaysToSelectOne()
        Dim row As ListViewItem = ScanPorts()
        ' The first click has no selection and gives the one expected message; the second searches
        ' for the selected port.
        Click(main.phbSearch)
        row.Selected = True
        Click(main.phbSearch)
        Assert.Equal({"Please Select One Item: Please select one item to search online for more information."}, messages)
        Assert.Equal("http://www.google.com/search?hl=en&q=%22port 47002%22" & vbLf, Opened())
    End Sub

    <Fact>
    Public Sub CloseProgramEndsSelectedProgramAndRemovesItsRowsOrSaysToSelectOne()
        ' A child sleep process outlives the test and gives the scanner a program that can be
        ' closed.
        Dim sleeper As Process = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Click(main.phbPrograms)
        Click(main.phbClose)
        ' Each program row's Tag holds the process ID, which is how the sleep's row is found and
        ' selected.
        main.lvMain.Items.Cast(Of ListViewItem).First(Function(item) CInt(item.Tag) = sleeper.Id).Selected = True
        Click(main.phbClose)
        ' WaitForExit returns False if the process is still running after five seconds, which
        ' fails the test.
        Assert.True(sleeper.WaitForExit(5000))
        Pump(Function() messages.Count = 1)
        Assert.Equal({"Please Select A Program: Please select at least one program to close."}, messages)
        ' Closing also removes every row carrying that process ID from the list.
        Assert.DoesNotContain(main.lvMain.Items.Cast(Of ListViewItem), Function(item) CInt(item.Tag) = sleeper.Id)
    End Sub

End Class
