Imports Microsoft.Win32

Public Class UtilityTests

    <Fact>
    Public Sub ResultIsRightOnlyWhenSomethingWasCheckedAndAllPassed()
        ' A fresh result is not right, because nothing has been checked yet.
        Dim result As New clsResult
        Assert.False(result.IsRight)
        result.AddResult(True)
        ' Numeric results are accepted beside Boolean ones: 1 counts as a pass here and 0 below as
        ' a fail.
        result.AddResult(1)
        Assert.True(result.IsRight)
        ' One failing result turns the whole result wrong, even after two passes.
        result.AddResult(0)
        Assert.False(result.IsRight())
    End Sub

    <Fact>
    Public Sub UserSettingsRoundTripAndMissingKey()
        ' A GUID file name guarantees the file does not exist when the first read runs.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' Reading from a missing file yields an empty string, not an error.
        Assert.Equal("", clsCommon.ReadUserSettingsXml(path, "VBAWarnings"))
        clsCommon.WriteUserSettingsXml(path, "EnableAutoComplete", True)
        clsCommon.WriteUserSettingsXml(path, "VBAWarnings", 3L)
        ' Writing an existing key again replaces its value, so the read below sees "False", not
        ' "True".
        clsCommon.WriteUserSettingsXml(path, "EnableAutoComplete", False)
        Assert.Equal("False", clsCommon.ReadUserSettingsXml(path, "EnableAutoComplete"))
        Assert.Equal("3", clsCommon.ReadUserSettingsXml(path, "VBAWarnings"))
        ' A key never written reads back empty even though the file now exists.
        Assert.Equal("", clsCommon.ReadUserSettingsXml(path, "AutoRecoverTime"))
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub RegistryRoundTripAndMissingValue()
        Dim subKey As String = "Software\MOS365Tests\" & Guid.NewGuid().ToString()
        Assert.Null(clsCommon.GetRegValue(subKey, "VBAWarnings"))
        ' The value is passed as the string "3" with DWord kind and reads back as the number 3.
        clsCommon.SetRegValue(subKey, "VBAWarnings", "3", RegistryValueKind.DWord)
        Assert.Equal(3, CInt(clsCommon.GetRegValue(subKey, "VBAWarnings")))
        Assert.Null(clsCommon.GetRegValue(subKey, "AccessVBOM"))
        Registry.CurrentUser.DeleteSubKeyTree(subKey)
    End Sub

    <Fact>
    Public Sub LoadXmlOfMissingFile()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' With the create flag False, a missing file gives Nothing; with True, an empty document
        ' without a root node is returned.
        Assert.Null(clsXml.LoadXml(path, False))
        Dim created = clsXml.LoadXml(path, True)
        Assert.NotNull(created)
        Assert.Null(clsXml.GetRootNode(created))
    End Sub

End Class
