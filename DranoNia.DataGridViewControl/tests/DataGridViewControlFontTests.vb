''' <summary>
''' Checks that DataGridViewControlFont writes each change into the wrapped cell style's Font, and
''' that every setter keeps the attributes set before it.
''' </summary>
Public Class DataGridViewControlFontTests

    <Fact>
    Public Sub SettersReplaceTheStylesFont()
        Dim style As New DataGridViewCellStyle()
        style.Font = New Font(FontFamily.GenericSansSerif, 8.25F)
        Dim font As New DataGridViewControlFont(style)

        ' Bold is set and then cleared around the Size and Italic changes. Because each setter
        ' builds from the current font, the result is 12 pt and italic, with Bold False.
        font.Bold = True
        font.Size = 12
        font.Italic = True
        font.Bold = False

        Assert.Equal(12.0F, style.Font.Size)
        Assert.True(style.Font.Italic)
        Assert.False(style.Font.Bold)
    End Sub

    <Fact>
    Public Sub CopyTakesNameSizeAndStyleOfAnotherFont()
        Dim source As New DataGridViewCellStyle()
        source.Font = New Font(FontFamily.GenericMonospace, 14, FontStyle.Bold Or FontStyle.Strikeout)
        Dim target As New DataGridViewCellStyle()
        target.Font = New Font(FontFamily.GenericSansSerif, 8.25F, FontStyle.Italic)

        ' Copy sets each attribute on the target in turn, so the target's Italic is cleared by the
        ' source's Italic of False. That leaves exactly Bold Or Strikeout.
        Call New DataGridViewControlFont(target).Copy(New DataGridViewControlFont(source))

        Assert.Equal(source.Font.Name, target.Font.Name)
        Assert.Equal(14.0F, target.Font.Size)
        Assert.Equal(FontStyle.Bold Or FontStyle.Strikeout, target.Font.Style)
    End Sub

End Class
