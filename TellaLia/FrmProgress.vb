''' <summary>
''' Shows progress for a caller-driven operation that blocks in the foreground. Init sets the title,
''' configures the state through ReInit and shows the form. The caller then pushes values through
''' CountValue, SpeedValue or UpdateValues, polls MustExit and finally calls StopAction. In dummy
''' and step modes a 100 ms timer copies the stored state onto the controls. UpdateAll repaints the
''' controls straight away, so changes show even while the caller holds the UI thread.
''' </summary>
Public Class FrmProgress
    Inherits System.Windows.Forms.Form


#Region "deklarations"

    ' Steptimer:
    Private WithEvents m_tmStep As Timer

    Private m_subAction As String
    Private m_valueMax As Integer
    ''' <summary>
    ''' Composite format for the count label: {0} is the current count and {1} is the maximum.
    ''' </summary>
    Private m_countShowMask As String
    ''' <summary>
    ''' Composite format for the speed label, where {0} is the speed value.
    ''' </summary>
    Private m_speedShowMask As String
    Private m_countValue As Long
    Private m_speedValue As Double

    ''' <summary>
    ''' Chooses how the timer drives the bar: dummy cycles it, and step mirrors the stored values.
    ''' </summary>
    Private m_showType As ProgressBarShowTypes

    ''' <summary>
    ''' Set only by the cancel button after confirmation and cleared by Init.
    ''' </summary>
    Private m_mustExit As Boolean = False

#End Region


#Region "constructor"

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Create the new timer instance.
        m_tmStep = New Timer
        ' The timer stays off until ReInit selects a mode that needs it.
        m_tmStep.Enabled = False
    End Sub

#End Region


#Region "management"

    Private Sub FrmProgress_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Set the texts:
        TsslPath.Text = DRARODOR.LocalPath
        TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"
    End Sub

    Private Sub m_tmStep_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_tmStep.Tick
        m_lblSubHeader.Text = m_subAction

        ' The dummy mode ignores real progress: the count climbs by 1 per tick and wraps from 100
        ' back to 0, so one full sweep takes about 100 ticks.
        If m_showType = ProgressBarShowTypes.pbstDummy Then
            m_pbMain.Minimum = 0
            m_pbMain.Maximum = 100
            If m_countValue < m_pbMain.Maximum Then
                m_countValue += 1
            Else
                m_countValue = m_pbMain.Minimum
            End If
            m_pbMain.Value = m_countValue
            m_lblCount.Text = ""
            m_lblSpeed.Text = ""
        Else
            m_pbMain.Minimum = 0
            ' A maximum of zero or less falls back to 100, so the bar always has a usable range.
            If m_valueMax > 0 Then
                m_pbMain.Maximum = m_valueMax
            Else
                m_pbMain.Maximum = 100
            End If

            ' The Maximum is set first, so UpdateValue clamps against the current maximum.
            UpdateValue()
            UpdateSpeed()
        End If
    End Sub

#End Region


#Region "properties"

    ' CountValue-Wert festlegen: 
    Public WriteOnly Property CountValue() As Integer
        Set(ByVal value As Integer)
            ' The value is clamped against the bar's current Maximum, which only a timer tick
            ' updates from m_valueMax.
            m_countValue = value
            UpdateValue()
        End Set
    End Property

    ' SpeedValue-Wert festlegen: 
    Public WriteOnly Property SpeedValue() As Double
        Set(ByVal value As Double)
            m_speedValue = value
            UpdateSpeed()
        End Set
    End Property

    ' Returns whether user wants to cancel the import or not.
    Public ReadOnly Property MustExit() As Boolean
        Get
            Return m_mustExit
        End Get
    End Property

#End Region


#Region "progress bar"

    Public Sub Init(ByVal mainAction As String, ByVal subAction As String, ByVal valueMax As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        Me.Text = mainAction

        ReInit(subAction, valueMax, 0, countMask, speedMask, showType)

        Me.Show()

        ' This forces an immediate paint after Show, before the caller resumes its blocking work.
        UpdateAll()

        ' Reset the cancel flag:
        m_mustExit = False
    End Sub

    ''' <summary>
    ''' ReInit can be called mid-run to switch phases. Modes other than dummy and step leave the
    ''' timer as it was, so a running timer keeps ticking.
    ''' </summary>
    Public Sub ReInit(ByVal subAction As String, ByVal valueMax As Integer, ByVal countValue As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        ' Set the texts:
        m_lblSubHeader.Text = subAction
        m_lblCount.Text = ""
        m_lblSpeed.Text = ""

        ' Set the progress values:
        m_subAction = subAction
        m_valueMax = valueMax
        m_countShowMask = countMask
        m_speedShowMask = speedMask
        m_countValue = countValue
        m_speedValue = 0
        m_showType = showType

        ' Set further settings according to the type:
        Select Case m_showType
            Case ProgressBarShowTypes.pbstDummy
                ' The dummy mode starts its cycle at 0 whatever count was passed in.
                m_countValue = 0
                m_tmStep.Interval = 100
                m_tmStep.Enabled = True
            Case ProgressBarShowTypes.pbstStep
                m_tmStep.Interval = 100
                m_tmStep.Enabled = True
        End Select

        UpdateAll()
    End Sub

    Public Sub StopAction()
        m_tmStep.Enabled = False
        ' The bar is filled before the form closes.
        m_pbMain.Value = m_pbMain.Maximum
        Me.Close()
    End Sub

    ''' <summary>
    ''' This only stores the values without repainting; they appear on the next timer tick, which
    ''' happens only in step or dummy mode.
    ''' </summary>
    Public Sub UpdateValues(ByVal countValue As Integer, ByVal valueMax As Integer, ByVal speedValue As Double)
        m_countValue = countValue
        m_valueMax = valueMax
        m_speedValue = speedValue
    End Sub

    Private Sub UpdateValue()
        ' Out-of-range counts are clamped. For example, with a maximum of 50 a count of 70 shows
        ' as 50, while the label still prints 70.
        If m_countValue >= m_pbMain.Minimum And m_countValue <= m_pbMain.Maximum Then
            m_pbMain.Value = m_countValue
        ElseIf m_countValue < m_pbMain.Minimum Then
            m_pbMain.Value = m_pbMain.Minimum
        ElseIf m_countValue > m_pbMain.Maximum Then
            m_pbMain.Value = m_pbMain.Maximum
        Else
            m_pbMain.Value = m_pbMain.Minimum
        End If

        ' With a mask of "{0}/{1}", a count of 7 and a maximum of 50 give "7/50".
        m_lblCount.Text = String.Format(m_countShowMask, m_countValue, m_valueMax)

        UpdateAll()
    End Sub

    Private Sub UpdateSpeed()
        m_lblSpeed.Text = String.Format(m_speedShowMask, m_speedValue)

        UpdateAll()
    End Sub

    Private Sub UpdateAll()
        Me.Update()
        ' Refresh invalidates and repaints the sub-header, whose text changes; the other controls
        ' are only updated.
        m_lblSubHeader.Refresh()
        m_pbMain.Update()
        m_lblCount.Update()
        m_lblSpeed.Update()
    End Sub

#End Region


#Region "cancel"

    Private Sub BuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuCancel.Click
        ' This only raises the flag; the work stops only when the caller checks MustExit.
        If MsgBox("Import abbrechen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            m_mustExit = True
        End If
    End Sub

#End Region

End Class
