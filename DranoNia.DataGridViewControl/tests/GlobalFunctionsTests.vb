''' <summary>
''' Checks the twip and pixel conversions, INI saving and reading, the SendKeys text of key codes
''' and the VBA mouse mask. Each INI test works on a temp file with a new GUID name and deletes it
''' in Finally.
''' </summary>
Public Class GlobalFunctionsTests

    <Fact>
    Public Sub TwipsConvertBothWaysAtTheControlsDpi()
        Using control As New Control()
            ' Xvfb's screen has 96 DPI, at which an inch is 96 pixels and 1440 twips.
            Assert.Equal(375, GlobalFunctions.PixelToTwips(25, control))
            ' 3000 * 96 / 1440 = 200 pixels. The line above works the other way: 25 * 1440 / 96 =
            ' 375 twips.
            Assert.Equal(200, GlobalFunctions.TwipsToPixel(3000, control))

            ' -1 (no fixed width) gives a width that a new column takes.
            Dim column As New DataGridViewCustomTextBoxColumn()
            ' For -1, TwipsToPixel returns 100 without reading the DPI, and the column keeps that
            ' width.
            column.Width = GlobalFunctions.TwipsToPixel(-1, control)
            Assert.Equal(100, column.Width)
        End Using
    End Sub

    <Fact>
    Public Sub IniSettingsAreSavedOverwrittenAndReadBack()
        Dim iniFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        Try
            GlobalFunctions.SaveSettingIni(iniFile, "Grid", "Widths", "1500;1;0|")
            ' The Other section is missing, so [Other] and its key are appended at the end of the
            ' file.
            GlobalFunctions.SaveSettingIni(iniFile, "Other", "Widths", "other")
            ' Grid exists without Order, so Order=2 is inserted just past Widths, before [Other].
            GlobalFunctions.SaveSettingIni(iniFile, "Grid", "Order", "2")
            ' The key is found, so its line is replaced where it stands rather than added again.
            GlobalFunctions.SaveSettingIni(iniFile, "Grid", "Widths", "900;0;1|1500;1;0|")

            Assert.Equal("900;0;1|1500;1;0|", GlobalFunctions.GetSettingIni(iniFile, "Grid", "Widths"))
            Assert.Equal("2", GlobalFunctions.GetSettingIni(iniFile, "Grid", "Order"))
            Assert.Equal("other", GlobalFunctions.GetSettingIni(iniFile, "Other", "Widths"))
            ' Each entry is written as key=value with no spaces, in the order the saves above
            ' produce.
            Assert.Equal({"[Grid]", "Widths=900;0;1|1500;1;0|", "Order=2", "[Other]", "Widths=other"}, IO.File.ReadAllLines(iniFile))
        Finally
            IO.File.Delete(iniFile)
        End Try
    End Sub

    <Fact>
    Public Sub MissingIniFileSectionOrKeyReadsEmpty()
        Dim iniFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        ' Nothing is saved yet, so the file is missing and the read gives an empty string.
        Assert.Equal(String.Empty, GlobalFunctions.GetSettingIni(iniFile, "Grid", "Widths"))
        Try
            GlobalFunctions.SaveSettingIni(iniFile, "Grid", "Widths", "1500;1;0|")
            ' With no Other section, FindIniKey finds no line and the read gives an empty string.
            Assert.Equal(String.Empty, GlobalFunctions.GetSettingIni(iniFile, "Other", "Widths"))
            Assert.Equal(String.Empty, GlobalFunctions.GetSettingIni(iniFile, "Grid", "Order"))
        Finally
            IO.File.Delete(iniFile)
        End Try
    End Sub

    <Fact>
    Public Sub KeyCodesGiveSendKeysText()
        Assert.Equal("a", GlobalFunctions.VisualBasicKeyCodeToString(Keys.A))
        Assert.Equal("7", GlobalFunctions.VisualBasicKeyCodeToString(Keys.D7))
        Assert.Equal("{ENTER}", GlobalFunctions.VisualBasicKeyCodeToString(Keys.Enter))
        ' F12 gives 12 from keyCode - F1 + 1.
        Assert.Equal("{F12}", GlobalFunctions.VisualBasicKeyCodeToString(Keys.F12))
        ' ShiftKey matches no case, so it gives an empty string.
        Assert.Equal(String.Empty, GlobalFunctions.VisualBasicKeyCodeToString(Keys.ShiftKey))
    End Sub

    <Fact>
    Public Sub MouseButtonsGiveTheVbaMask()
        ' Left 1 Or Right 2 gives 3.
        Assert.Equal(3S, GlobalFunctions.MouseButtonsToVBA(MouseButtons.Left Or MouseButtons.Right))
        ' Middle alone gives 4.
        Assert.Equal(4S, GlobalFunctions.MouseButtonsToVBA(MouseButtons.Middle))
    End Sub

End Class
