' A progress panel that stacks a header, a sub-header, a progress bar and a footer holding count
' and speed labels inside a table layout. Callers start it with Init or ReInit and pick a show
' type; for the dummy and step types a 100 ms timer calls RefreshData, which copies the stored
' fields into the controls. Values arrive in two ways: the CountValue and SpeedValue setters
' redraw at once, while UpdateValues and SetSubAction only store the values until the next
' RefreshData. StopAction halts the timer and fills the bar, and disposing the control stops and
' releases the timer.
Imports DRARODOR.UI.WindowsFormsElements.Enums

Public Class DRARODORUcProgress

#Region "Const"

#End Region ' Const

#Region "Properties"
    Private WithEvents m_tlpMain As DRARODORTableLayoutPanelMain
    Private WithEvents m_tlpProgressFooter As DRARODORTableLayoutPanelSub

    Private WithEvents m_lblHeader As DRARODORLabel
    Private WithEvents m_lblSubHeader As DRARODORLabel
    Private WithEvents m_pbMain As DRARODORProgressBar

    Private WithEvents m_lblCount As DRARODORLabel
    Private WithEvents m_lblSpeed As DRARODORLabel

    Private WithEvents m_tmStep As Timer


    Private m_subAction As String
    Private m_valueMax As Integer
    Private m_countShowMask As String
    Private m_speedShowMask As String
    ''' <summary>
    ''' Held as Long, but it only ever reaches the bar through CInt, and the public setters and
    ''' methods pass in Integer values.
    ''' </summary>
    Private m_countValue As Long
    Private m_speedValue As Double
    Private m_showType As DRARODORProgressBarShowTypes

    ''' <summary>
    ''' Stores the count and redraws straight away through UpdateValue, which clamps the value into
    ''' the bar's current Minimum..Maximum range and formats the count label.
    ''' </summary>
    Public WriteOnly Property CountValue() As Integer
        Set(value As Integer)
            m_countValue = value
            UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Stores the speed and reformats the speed label straight away through UpdateSpeed.
    ''' </summary>
    Public WriteOnly Property SpeedValue() As Double
        Set(value As Double)
            m_speedValue = value
            UpdateSpeed()
        End Set
    End Property
#End Region ' Properties

#Region "Construcor"


    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        BorderStyle = BorderStyle.None
        Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom Or AnchorStyles.Left
        Padding = New Padding(0)
        Margin = New Padding(0)

        ' Main
        m_tlpMain = New DRARODORTableLayoutPanelMain(Me.ClientRectangle.Width, Me.ClientRectangle.Height, 3, 6)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0

        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0))

        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 50)) ' 0
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))  ' 1
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 22)) ' 2
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 22)) ' 3
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 22)) ' 4
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 50)) ' 5

        Me.Controls.Add(m_tlpMain)

        ' ProgressFooter
        m_tlpProgressFooter = New DRARODORTableLayoutPanelSub(2, 1)

        m_tlpProgressFooter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpProgressFooter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpProgressFooter.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        m_tlpMain.Controls.Add(m_tlpProgressFooter, 1, 4)

        ' Header
        m_lblHeader = New DRARODORLabel("Action", ContentAlignment.MiddleLeft)
        m_tlpMain.Controls.Add(m_lblHeader, 1, 1)

        ' SubHeader
        m_lblSubHeader = New DRARODORLabel("SubAction", ContentAlignment.MiddleLeft)
        m_tlpMain.Controls.Add(m_lblSubHeader, 1, 2)

        ' Progressbar
        m_pbMain = New DRARODORProgressBar
        m_tlpMain.Controls.Add(m_pbMain, 1, 3)


        ' Count (m_tlpProgressFooter)
        m_lblCount = New DRARODORLabel("Count", ContentAlignment.MiddleLeft)
        m_tlpProgressFooter.Controls.Add(m_lblCount, 0, 0)

        ' Speed (m_tlpProgressFooter)
        m_lblSpeed = New DRARODORLabel("Speed", ContentAlignment.MiddleLeft)
        m_lblSpeed.TextAlign = ContentAlignment.MiddleRight
        m_tlpProgressFooter.Controls.Add(m_lblSpeed, 1, 0)

        ' The timer is created disabled. Only ReInit turns it on, and only for the dummy and step
        ' types.
        m_tmStep = New Timer
        m_tmStep.Enabled = False

    End Sub

#End Region ' Constructor

#Region "Methods"
    ''' <summary>
    ''' Empty Load handler.
    ''' </summary>
    Private Sub ArticleEditUcProgress_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Stops the timer before disposing it, so no further Tick reaches RefreshData on a disposed
    ''' control.
    ''' </summary>
    Private Sub DRARODORUcProgress_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        m_tmStep.Enabled = False
        m_tmStep.Dispose()
    End Sub

    Private Sub m_tmStep_Tick(sender As Object, e As EventArgs) Handles m_tmStep.Tick
        RefreshData()
    End Sub

    ''' <summary>
    ''' Sets only the main header text, then hands off to ReInit with count 0 and speed 0.
    ''' </summary>
    Public Sub Init(mainAction As String, subAction As String, valueMax As Integer, countMask As String, speedMask As String, showType As DRARODORProgressBarShowTypes)
        m_lblHeader.Text = mainAction
        ReInit(subAction, valueMax, 0, countMask, speedMask, showType, 0.0)
    End Sub

    Public Sub ReInit(subAction As String, valueMax As Integer, countValue As Integer, countMask As String, speedMask As String, showType As DRARODORProgressBarShowTypes, Optional speedValue As Double = 0.0)
        ' Init the progress bar
        m_subAction = subAction
        m_valueMax = valueMax
        m_countShowMask = countMask
        m_speedShowMask = speedMask
        m_countValue = countValue
        m_speedValue = speedValue
        m_showType = showType

        ' A showType value outside the four enum members matches no case here. The fields are
        ' still stored, and the timer stays in whatever state it had.
        Select Case showType
            Case DRARODORProgressBarShowTypes.pbstHidden
                m_lblHeader.Visible = False
                m_lblSubHeader.Visible = False
                m_pbMain.Visible = False
                m_lblCount.Visible = False
                m_lblSpeed.Visible = False
                m_tmStep.Enabled = False
            ' Not-running resets the bar to 0 and stops the timer. It does not change visibility,
            ' so controls hidden by an earlier pbstHidden call only reappear when RefreshData is
            ' called.
            Case DRARODORProgressBarShowTypes.pbstNotRunning
                m_countValue = 0
                m_tmStep.Enabled = False
                m_pbMain.Value = CInt(m_countValue)
            Case DRARODORProgressBarShowTypes.pbstDummy, DRARODORProgressBarShowTypes.pbstStep
                ' Dummy restarts its animation from 0. Step keeps the countValue that was passed
                ' in.
                If showType = DRARODORProgressBarShowTypes.pbstDummy Then
                    m_countValue = 0
                End If
                m_tmStep.Interval = 100
                m_tmStep.Enabled = True
        End Select

    End Sub

    Public Sub StopAction()
        m_tmStep.Enabled = False
        ' Only the bar is filled. The count and speed labels keep their last text.
        m_pbMain.Value = m_pbMain.Maximum
    End Sub

    Public Sub RefreshData()
        m_lblSubHeader.Text = m_subAction
        ' In dummy mode the bar runs on a fixed 0..100 range, and each tick adds 1 until it
        ' reaches 100, then wraps to 0. At 100 ms per tick, one full sweep therefore takes 101
        ' ticks, or about 10.1 seconds.
        If m_showType = DRARODORProgressBarShowTypes.pbstDummy Then
            m_pbMain.Minimum = 0
            m_pbMain.Maximum = 100

            If m_countValue < m_pbMain.Maximum Then
                m_countValue += 1
            Else
                m_countValue = m_pbMain.Minimum
            End If
            m_pbMain.Value = CInt(m_countValue)

            m_lblCount.Text = ""
            m_lblSpeed.Text = ""

        Else
            m_pbMain.Minimum = 0
            ' A valueMax of zero or below falls back to a range of 100, so the bar never gets an
            ' empty or inverted range.
            If m_valueMax > 0 Then
                m_pbMain.Maximum = m_valueMax
            Else
                m_pbMain.Maximum = 100
            End If

            UpdateValue()
            UpdateSpeed()

            ' The count mask receives the count as {0} and the maximum as {1}. The speed mask
            ' receives the speed as {0}.
            m_lblCount.Text = String.Format(m_countShowMask, m_countValue, m_valueMax)
            m_lblSpeed.Text = String.Format(m_speedShowMask, m_speedValue)
        End If

        Select Case m_showType
            Case DRARODORProgressBarShowTypes.pbstHidden
                m_lblHeader.Visible = False
                m_lblSubHeader.Visible = False
                m_pbMain.Visible = False
                m_lblCount.Visible = False
                m_lblSpeed.Visible = False

            Case DRARODORProgressBarShowTypes.pbstNotRunning,
                     DRARODORProgressBarShowTypes.pbstDummy,
                     DRARODORProgressBarShowTypes.pbstStep

                m_lblHeader.Visible = True
                m_lblSubHeader.Visible = True
                m_pbMain.Visible = True
                m_lblCount.Visible = True
                m_lblSpeed.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' Nothing is redrawn here. While the timer is off, as it is in the not-running and hidden
    ''' types, these values appear only when a caller invokes RefreshData.
    ''' </summary>
    Public Sub UpdateValues(countValue As Integer, valueMax As Integer, speedValue As Double)
        ' In order to prevent too early (actually not needed) reads with the 
        '    Count and Speed - Methods
        m_countValue = countValue
        m_valueMax = valueMax
        m_speedValue = speedValue
    End Sub

    Private Sub UpdateValue()
        ' Example with Minimum 0 and Maximum 50: a count of 70 shows as 50 and a count of -3 shows
        ' as 0, while the count label still prints the raw 70 or -3.
        If m_countValue >= m_pbMain.Minimum And m_countValue <= m_pbMain.Maximum Then
            m_pbMain.Value = CInt(m_countValue)
        Else
            If m_countValue < m_pbMain.Minimum Then
                m_pbMain.Value = m_pbMain.Minimum
            ElseIf m_countValue > m_pbMain.Maximum Then
                m_pbMain.Value = m_pbMain.Maximum
            Else
                m_pbMain.Value = m_pbMain.Minimum
            End If
        End If

        m_lblCount.Text = String.Format(m_countShowMask, m_countValue, m_valueMax)
        ' DoEvents processes pending window messages, so the bar and label repaint even when the
        ' caller runs a long loop on the UI thread.
        Application.DoEvents()
    End Sub

    Private Sub UpdateSpeed()
        m_lblSpeed.Text = String.Format(m_speedShowMask, m_speedValue)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The new text is shown only by the next RefreshData, either through a timer tick or a direct
    ''' call.
    ''' </summary>
    Public Sub SetSubAction(valueToSet As String)
        m_subAction = valueToSet
    End Sub

#End Region ' Methods

End Class
