Imports System.IO
Imports System.Windows.Forms
Imports HW_Assistant
Imports Xunit

Public Class WmiTests

    ''' <summary>
    ''' The environment variable is process-wide, so each call replaces the repository used by every
    ''' later lookup.
    ''' </summary>
    Private Shared Sub UseRepository(ByVal ParamArray lines() As String)
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", file)
    End Sub

    <Fact>
    Public Sub GetCPUIDGivesTheFirstProcessor()
        ' Two processor instances: only the first one's ID is expected.
        UseRepository("[Win32_Processor]", "ProcessorId=FIRST", "[Win32_Processor]", "ProcessorId=SECOND")
        Assert.Equal("FIRST", COUID.GetCPUID())

        ' An instance without ProcessorId, or no Win32_Processor instance at all, gives an empty
        ' string.
        UseRepository("[Win32_Processor]", "Name=VM")
        Assert.Equal("", COUID.GetCPUID())

        UseRepository("[Win32_BaseBoard]", "SerialNumber=1")
        Assert.Equal("", COUID.GetCPUID())
    End Sub

    <Theory, InlineData("ProcessorId=ABC123", "ABC123"), InlineData("Name=VM", "")>
    Public Sub MainShowsAndSavesTheProcessorID(ByVal line As String, ByVal id As String)
        UseRepository("[Win32_Processor]", line)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(folder, "app.cache", "Database"))
        Dim title As String = Nothing
        ' On each tick, the handler records the first open form's title and closes it, so the form
        ' Main shows gets closed; with no form open, a tick does nothing.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   If Application.OpenForms.Count = 0 Then Return
                                   title = Application.OpenForms(0).Text
                                   Application.OpenForms(0).Close()
                               End Sub
        Dim cwd As String = Environment.CurrentDirectory
        ' Main runs with the temp folder as its current directory, and the check below reads
        ' CPUid.db from that folder's app.cache\Database.
        Environment.CurrentDirectory = folder
        timer.Start()
        Try
            COUID.Main()
        Finally
            timer.Stop()
            Environment.CurrentDirectory = cwd
        End Try

        Assert.Equal("CPU ID", title)
        ' The default "none" would show if no value were written; the Name=VM case expects an
        ' empty ID stored instead.
        Assert.Equal(id, COUID.INI_ReadValueFromFile("CPUid", "Value", "none",
                                                     Path.Combine(folder, "app.cache", "Database", "CPUid.db")))
    End Sub

End Class
