Imports System.IO
Imports HW_Assistant
Imports Xunit

Public Class IniTests

    <Fact>
    Public Sub WrittenValuesReadBack()
        ' A new random folder means the file does not exist before the first write.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim file As String = Path.Combine(folder, "test.ini")

        Assert.True(COUID.INI_WriteValueToFile("First", "A", "1", file))
        Assert.True(COUID.INI_WriteValueToFile("Second", "B", "2", file))
        ' Writing to an existing key replaces its value, so the read below gives "3".
        Assert.True(COUID.INI_WriteValueToFile("First", "A", "3", file))

        Assert.Equal("3", COUID.INI_ReadValueFromFile("First", "A", "", file))
        Assert.Equal("2", COUID.INI_ReadValueFromFile("Second", "B", "", file))
        ' Key A exists only under First, so looking it up in Second gives the default.
        Assert.Equal("none", COUID.INI_ReadValueFromFile("Second", "A", "none", file))
        ' The "missing" subfolder is never created, so this write fails and returns False.
        Assert.False(COUID.INI_WriteValueToFile("First", "A", "1", Path.Combine(folder, "missing", "test.ini")))
    End Sub

    <Fact>
    Public Sub NamesMatchWithoutCaseOrBlanksAndNewKeysJoinTheirSection()
        Dim file As String = Path.GetTempFileName()
        ' Blanks around the section and key names, and a blank line closing the section, test the
        ' matching and the insert position.
        System.IO.File.WriteAllLines(file, {"[ Sec ]", " Key = value ", "", "[Other]", "x=1"})

        Assert.Equal("value", COUID.INI_ReadValueFromFile("sec", "KEY", "", file))
        Assert.True(COUID.INI_WriteValueToFile("SEC", "New", "n", file))
        Assert.True(COUID.INI_WriteValueToFile("Third", "y", "2", file))
        ' New goes right after Sec's last non-empty line, before the blank one, and the unknown
        ' section Third is appended at the end, while old lines keep their spacing.
        Assert.Equal({"[ Sec ]", " Key = value ", "New=n", "", "[Other]", "x=1", "[Third]", "y=2"},
                     System.IO.File.ReadAllLines(file))
    End Sub

End Class
