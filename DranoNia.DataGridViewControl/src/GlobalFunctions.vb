''' <summary>
''' Helpers shared by the control: twips and pixels, INI files, and the VBA codes of keys, mouse
''' buttons and modifier keys.
''' </summary>
Public Module GlobalFunctions

    Public Const WM_SETREDRAW As Integer = &HB

    <Runtime.InteropServices.DllImport("user32.dll")>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    Private Const TWIPS_PER_INCH As Integer = 1440
    ''' <summary>The width a DataGridViewColumn takes when none is given.</summary>
    Private Const DEFAULT_COLUMN_WIDTH As Integer = 100

    Private Function DpiX(ByVal control As Control) As Single
        Using g As Graphics = control.CreateGraphics()
            Return g.DpiX
        End Using
    End Function

    ''' <summary>At 96 DPI, 25 pixels are 375 twips.</summary>
    Public Function PixelToTwips(ByVal pixels As Integer, ByVal control As Control) As Integer
        Return CInt(pixels * TWIPS_PER_INCH / DpiX(control))
    End Function

    ''' <summary>
    ''' At 96 DPI, 3000 twips are 200 pixels. A negative value (-1: no fixed width) gives the
    ''' default column width, since a column refuses a width below its minimum.
    ''' </summary>
    Public Function TwipsToPixel(ByVal twips As Integer, ByVal control As Control) As Integer
        If twips < 0 Then Return DEFAULT_COLUMN_WIDTH
        Return CInt(twips * DpiX(control) / TWIPS_PER_INCH)
    End Function

    ''' <summary>
    ''' Returns the index of the key's line in the section, or -1. afterSection is the index just
    ''' past the section's last entry, or -1 when the section is missing.
    ''' </summary>
    Private Function FindIniKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef afterSection As Integer) As Integer
        Dim inSection As Boolean = False
        afterSection = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                If inSection Then Exit For
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then afterSection = i + 1
            ElseIf inSection AndAlso line.Length > 0 Then
                afterSection = i + 1
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 AndAlso String.Equals(line.Substring(0, pos).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Writes key=value in the section, replacing the key's value where it stands, or adding the
    ''' key, and the section, where they are missing. The file is created if needed.
    ''' </summary>
    Public Sub SaveSettingIni(ByVal iniFile As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        Dim afterSection As Integer = -1
        If IO.File.Exists(iniFile) Then lines.AddRange(IO.File.ReadAllLines(iniFile))

        Dim keyLine As Integer = FindIniKey(lines, section, key, afterSection)
        If keyLine <> -1 Then
            lines(keyLine) = key & "=" & value
        ElseIf afterSection <> -1 Then
            lines.Insert(afterSection, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        IO.File.WriteAllLines(iniFile, lines)
    End Sub

    ''' <summary>Reads the key's value, or an empty string when the file, section or key is missing.</summary>
    Public Function GetSettingIni(ByVal iniFile As String, ByVal section As String, ByVal key As String) As String
        If Not IO.File.Exists(iniFile) Then Return String.Empty

        Dim lines As New List(Of String)(IO.File.ReadAllLines(iniFile))
        Dim keyLine As Integer = FindIniKey(lines, section, key, -1)
        If keyLine = -1 Then Return String.Empty
        Return lines(keyLine).Substring(lines(keyLine).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>
    ''' The SendKeys text of a VB KeyCode: a letter in lower case (the caller adds +, ^ and %), a
    ''' digit, a space or a named key in braces. Any other code gives an empty string.
    ''' </summary>
    Public Function VisualBasicKeyCodeToString(ByVal keyCode As Integer) As String
        Select Case CType(keyCode, Keys)
            Case Keys.A To Keys.Z
                Return ChrW(keyCode).ToString().ToLower()
            Case Keys.D0 To Keys.D9
                Return ChrW(keyCode).ToString()
            Case Keys.Space
                Return " "
            Case Keys.Enter
                Return "{ENTER}"
            Case Keys.Tab
                Return "{TAB}"
            Case Keys.Escape
                Return "{ESC}"
            Case Keys.Back
                Return "{BACKSPACE}"
            Case Keys.Delete
                Return "{DELETE}"
            Case Keys.Insert
                Return "{INSERT}"
            Case Keys.Home
                Return "{HOME}"
            Case Keys.End
                Return "{END}"
            Case Keys.PageUp
                Return "{PGUP}"
            Case Keys.PageDown
                Return "{PGDN}"
            Case Keys.Left
                Return "{LEFT}"
            Case Keys.Right
                Return "{RIGHT}"
            Case Keys.Up
                Return "{UP}"
            Case Keys.Down
                Return "{DOWN}"
            Case Keys.F1 To Keys.F16
                Return "{F" & (keyCode - Keys.F1 + 1) & "}"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>VBA's button mask: left 1, right 2, middle 4.</summary>
    Public Function MouseButtonsToVBA(ByVal buttons As MouseButtons) As Short
        Dim result As Short = 0
        If (buttons And MouseButtons.Left) <> 0 Then result = result Or 1S
        If (buttons And MouseButtons.Right) <> 0 Then result = result Or 2S
        If (buttons And MouseButtons.Middle) <> 0 Then result = result Or 4S
        Return result
    End Function

    ''' <summary>VBA's shift mask of the modifier keys held now: Shift 1, Ctrl 2, Alt 4.</summary>
    Public Function ShiftButtonsToVBA() As Short
        Dim result As Short = 0
        If (Control.ModifierKeys And Keys.Shift) <> 0 Then result = result Or 1S
        If (Control.ModifierKeys And Keys.Control) <> 0 Then result = result Or 2S
        If (Control.ModifierKeys And Keys.Alt) <> 0 Then result = result Or 4S
        Return result
    End Function

End Module
