''' <summary>
''' Shared fonts and colours for the UI controls. The shared constructor builds two colour gradients
''' that blend toward white and picks the detail header and row colours from near their white end.
''' DataGridViewDetailHeaderBackColor and DataGridViewDetailBackColor return entries from these
''' lists.
''' </summary>
Public Class DefaultSettings

    ''' <summary>
    ''' Every font here uses the caption font's family, with sizes and styles taken from other
    ''' system fonts.
    ''' </summary>
    Public Shared DefaultFont As Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.DefaultFont.Size)
    Public Shared MainHeaderFont As Font = New Font(SystemFonts.CaptionFont.FontFamily, 20, FontStyle.Bold)
    Public Shared FormHeaderFont As Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.DefaultFont.Size + 4, FontStyle.Bold)
    Public Shared MenuFont As Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.MenuFont.Size)
    Public Shared StatusBarFont As Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.DefaultFont.Size)

    ''' <summary>
    ''' RGB packs the colour in the Win32 byte order that ColorTranslator.FromWin32 expects.
    ''' </summary>
    Public Shared DataGridViewHeaderForeColor As Color = ColorTranslator.FromWin32(RGB(0, 0, 0))
    Public Shared DataGridViewHeaderBackColor As Color = ColorTranslator.FromWin32(RGB(255, 255, 255))
    Public Shared DataGridViewDetailHeaderForeColor As Color = ColorTranslator.FromWin32(RGB(0, 0, 0))
    Private Shared m_dgvDetailAlternateHeaderBackColor As Color
    Private Shared m_dgvDetailHeaderBackColor As Color
    Private Shared m_dgvDetailAlternateBackColor As List(Of Color)
    Private Shared m_dgvDetailBackColor As List(Of Color)
    Public Shared DateGridViewHeaderDelimiterBackColor As Color = ColorTranslator.FromWin32(RGB(22, 157, 216))

    Public Shared DataGridViewHeaderFont As Font
    Public Shared DataGridViewDetailHeaderFont As Font

    Shared Sub New()
        m_dgvDetailBackColor = New List(Of Color)
        m_dgvDetailAlternateBackColor = New List(Of Color)

        FillGradient(m_dgvDetailAlternateBackColor, 51, 153, 255)
        ' This replaces the field initializer's value with gradient entry 0, which is RGB(51, 153,
        ' 255).
        DateGridViewHeaderDelimiterBackColor = m_dgvDetailAlternateBackColor(0)
        ' The blue gradient has 205 entries, so index 193 gives RGB(244, 250, 255). The green
        ' channel is 153 + 193 × 0.5 = 249.5, which CInt rounds to 250.
        m_dgvDetailAlternateHeaderBackColor = m_dgvDetailAlternateBackColor(m_dgvDetailAlternateBackColor.Count - 12)

        FillGradient(m_dgvDetailBackColor, 255, 255, 255)
        ' A white-to-white gradient has 21 identical entries, so the plain header colour is white.
        m_dgvDetailHeaderBackColor = m_dgvDetailBackColor(m_dgvDetailBackColor.Count - 12)

        DataGridViewHeaderFont = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.CaptionFont.Size, FontStyle.Bold)
        DataGridViewDetailHeaderFont = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.CaptionFont.Size, FontStyle.Bold)
    End Sub

    Public Shared Function DataGridViewDetailHeaderBackColor(alternate As Boolean) As Color
        Dim func As Color

        If alternate Then
            func = m_dgvDetailAlternateHeaderBackColor
        Else
            func = m_dgvDetailHeaderBackColor
        End If

        Return func
    End Function

    Public Shared Function DataGridViewDetailBackColor(alternate As Boolean, gradientId As Integer) As Color
        Dim func As Color

        If alternate Then
            ' The index is Count - 8 + gradientId, capped at the last entry. For the blue list,
            ' gradientId 0 gives index 197, which is RGB(248, 252, 255), and any gradientId of 7
            ' or more gives pure white. A gradientId below -197 for the blue list, or below -13
            ' for the white list, gives a negative index.
            func = m_dgvDetailAlternateBackColor(Math.Min(m_dgvDetailAlternateBackColor.Count - 1, m_dgvDetailAlternateBackColor.Count - 8 + gradientId))
        Else
            func = m_dgvDetailBackColor(Math.Min(m_dgvDetailBackColor.Count - 1, m_dgvDetailBackColor.Count - 8 + gradientId))
        End If

        Return func
    End Function

    ''' <summary>
    ''' Because colorList is ByRef and is reassigned inside, the caller's field is replaced by a new
    ''' list.
    ''' </summary>
    Private Shared Sub FillGradient(ByRef colorList As List(Of Color), startRed As Integer, startGreen As Integer, startBlue As Integer, _
                                    Optional endRed As Integer = 255, Optional endGreen As Integer = 255, Optional endBlue As Integer = 255)
        Dim gradientSteps As Integer

        ' There are at least 20 steps, or one step per unit of the largest channel difference. For
        ' (51, 153, 255) the red difference of 204 wins, so red rises by 1.0 and green by 0.5 per
        ' step, and the loop adds 205 colours.
        gradientSteps = Math.Max(20, Math.Max(endRed - startRed, Math.Max(endGreen - startGreen, endBlue - startBlue)))
        colorList = New List(Of Color)

        Dim increaseRed, increaseGreen, increaseBlue As Double

        increaseRed = CType(endRed - startRed, Double) / gradientSteps
        increaseGreen = CType(endGreen - startGreen, Double) / gradientSteps
        increaseBlue = CType(endBlue - startBlue, Double) / gradientSteps

        Dim loop1 As Integer
        Dim newRed, newGreen, newBlue As Integer

        For loop1 = 0 To gradientSteps
            ' Each channel is capped at 255. CInt rounds halves to even, for example 249.5 becomes
            ' 250.
            newRed = CInt(Math.Min(255, startRed + loop1 * increaseRed))
            newGreen = CInt(Math.Min(255, startGreen + loop1 * increaseGreen))
            newBlue = CInt(Math.Min(255, startBlue + loop1 * increaseBlue))

            colorList.Add(ColorTranslator.FromWin32(RGB(newRed, newGreen, newBlue)))
        Next
    End Sub

End Class
