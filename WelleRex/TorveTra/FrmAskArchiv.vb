Namespace TorveTra
''' <summary>
''' Result codes in ResultValue: 1 archive, -1 do not archive, -2 never archive again (either button
''' with the box checked), -3 cancel. It stays 0 if the window is closed without a button.
''' </summary>
Public Class FrmAskArchiv
    'rueckgabe des results
    Private m_ResultValue As Long = 0
    'medium point of form
    Private m_CenterX As Long = 0
    Private m_CenterY As Long = 0

    ''' <summary>
    ''' set the center x coordinate of the form
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CenterX() As Long
        Set(ByVal value As Long)
            m_CenterX = value
        End Set
    End Property

    ''' <summary>
    ''' set the center y coordinate of the form
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CenterY() As Long
        Set(ByVal value As Long)
            m_CenterY = value
        End Set
    End Property

    ''' <summary>
    ''' gibt das resultat zurueck
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ResultValue() As Long
        Get
            Return m_ResultValue
        End Get
    End Property

    ''' <summary>
    ''' yes button pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PbYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PbYes.Click
        If ChBNeverArchiv.Checked = True Then
            ' never working with outlook code again
            DRARODOR.ArchivFromOutlook = False
            DRARODOR.CreateConfigFile()
            ' Both buttons give -2 once the box is checked, and the setting is written to the
            ' config file before the dialog hides.
            m_ResultValue = -2
        Else
            m_ResultValue = 1
        End If

        ' dialog window invisible 
        Me.Hide()
    End Sub

    ''' <summary>
    ''' no button pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PbNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PbNo.Click
        If ChBNeverArchiv.Checked = True Then
            ' never working with outlook code again
            DRARODOR.ArchivFromOutlook = False
            DRARODOR.CreateConfigFile()
            m_ResultValue = -2
        Else
            m_ResultValue = -1
        End If

        ' dialog window invisible 
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Load form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmAskArchiv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'The form's title.
        Me.Text = DRARODOR.GetResourceString("ui.msg.header")

        LblAskArchiv.Text = String.Format(DRARODOR.GetResourceString("ui.frmAskArchiv.askReplace"), DRARODOR.ShowName)

        ' Starts unchecked so the never option needs an explicit click.
        ChBNeverArchiv.Checked = False

        ChBNeverArchiv.Text = DRARODOR.GetResourceString("ui.frmAskArchiv.never")
        PbYes.Text = DRARODOR.GetResourceString("ui.frmAskArchiv.yes")
        PbNo.Text = DRARODOR.GetResourceString("ui.frmAskArchiv.no")
        PbCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")

        ' Only when both coordinates are non-zero; otherwise the designer's CenterScreen position
        ' stays.
        If m_CenterX <> 0 And m_CenterY <> 0 Then
            ' Half the size is subtracted so the given point becomes the form's centre, e.g.
            ' centre 800 and width 456 give Left 572.
            Me.Left = m_CenterX - (Me.Width / 2)
            Me.Top = m_CenterY - (Me.Height / 2)

            Dim rectVorgabefenster As Rectangle
            Dim point = New Point(CInt(m_CenterX), CInt(m_CenterY))
            rectVorgabefenster = Screen.GetWorkingArea(point)

            ' If any edge leaves the working area of the screen holding the centre point, the form
            ' is centred on that area instead, e.g. area 0 to 1920 and width 456 give Left 732.
            If Me.Left < rectVorgabefenster.Left Or Me.Left + Me.Width > rectVorgabefenster.Right Or Me.Top < rectVorgabefenster.Top Or Me.Top + Me.Height > rectVorgabefenster.Bottom Then
                Me.Left = rectVorgabefenster.Left + (rectVorgabefenster.Right - rectVorgabefenster.Left) / 2 - (Me.Width / 2)
                Me.Top = rectVorgabefenster.Top + (rectVorgabefenster.Bottom - rectVorgabefenster.Top) / 2 - (Me.Height / 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' cancel button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PbCancel.Click
        m_ResultValue = -3
        Me.Hide()
    End Sub
End Class
End Namespace
