' Displays a non-modal progress window whose bar and labels are driven either directly by the
' caller or by a 100 ms timer. Init titles and shows the form, and ReInit resets the state for a
' new phase. In dummy mode each tick advances the bar from 0 to 100 and wraps it back to 0 as an
' endless indicator. In step mode each tick copies the values stored by UpdateValues into the bar
' and the formatted labels. The CountValue and SpeedValue setters repaint at once instead, and
' cancelling only raises MustExit, which the running work has to poll.
Namespace WelleRex
Public Class FrmProgress
#Region "private member variables"

    ''' <summary>
    ''' Created in the constructor and disposed when the form closes; its ticks drive both the dummy
    ''' and the step display.
    ''' </summary>
    Private WithEvents m_tmStep As Timer

    Private m_subAction As String
    Private m_valueMax As Integer

    ''' <summary>
    ''' Composite format strings: the count mask receives the count as {0} and the maximum as {1},
    ''' and the speed mask receives the speed as {0}.
    ''' </summary>
    Private m_countShowMask As String
    Private m_speedShowMask As String

    Private m_countValue As Long
    Private m_speedValue As Double

    Private m_showType As ProgressBarShowTypes

    ''' <summary>
    ''' Set only by a confirmed cancel and cleared again by Init.
    ''' </summary>
    Private m_mustExit As Boolean = False
#End Region

#Region "class properties"

    Public WriteOnly Property CountValue As Integer
        Set(value As Integer)
            ' Repaints immediately instead of waiting for a tick, with the bar clamped by
            ' UpdateValue.
            m_countValue = value
            UpdateValue()
        End Set
    End Property


    Public WriteOnly Property SpeedValue As Double
        Set(value As Double)
            m_speedValue = value
            UpdateSpeed()
        End Set
    End Property

    Public ReadOnly Property MustExit As Boolean
        Get
            Return m_mustExit
        End Get
    End Property

#End Region

#Region "constructor"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_tmStep = New Timer
        m_tmStep.Enabled = False

    End Sub

#End Region

#Region "class events"

    Private Sub FrmProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        TsslPath.Text = DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath
        ' Combines the assembly version with the last write time of the add-in DLL found in
        ' AppPath.
        TsslVersion.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODORGlobalsHelper.DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

    End Sub

    Private Sub FrmProgress_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The timer is stopped before it is disposed, so no further tick touches controls of the
        ' closed form.
        m_tmStep.Enabled = False
        m_tmStep.Dispose()
    End Sub

    Private Sub m_tmStep_Tick(sender As Object, e As EventArgs) Handles m_tmStep.Tick
        m_lblSubHeader.Text = m_subAction

        If m_showType = ProgressBarShowTypes.pbstDummy Then
            m_pbMain.Minimum = 0
            m_pbMain.Maximum = 100

            ' Example: at 100 the count wraps to 0, so one full cycle takes 101 ticks, about ten
            ' seconds at 100 ms.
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
            ' A maximum of zero or less falls back to 100, so the bar keeps a usable range.
            If m_valueMax > 0 Then
                m_pbMain.Maximum = m_valueMax
            Else
                m_pbMain.Maximum = 100
            End If
            UpdateValue()
            UpdateSpeed()
        End If
    End Sub

#End Region

#Region "class functions"

    Public Sub Init(mainAction As String, subAction As String, valueMax As Integer, countMask As String, speedMask As String, showType As ProgressBarShowTypes)
        Me.Text = mainAction

        ' The first phase always starts from a count of 0.
        ReInit(subAction, valueMax, 0, countMask, speedMask, showType)
        Me.Show()
        UpdateAll()

        ' Clearing the flag here means a cancel from an earlier run does not stop the new one.
        m_mustExit = False
    End Sub

    Public Sub ReInit(subAction As String, valueMax As Integer, countValue As Integer, countMask As String, speedMask As String, showType As ProgressBarShowTypes)
        m_lblSubHeader.Text = subAction
        m_lblCount.Text = ""
        m_lblSpeed.Text = ""

        m_subAction = subAction
        m_valueMax = valueMax
        m_countShowMask = countMask
        m_speedShowMask = speedMask

        m_countValue = countValue
        m_speedValue = 0

        m_showType = showType

        ' Other show types leave the timer in its current state, so the display then changes only
        ' through the property setters.
        Select Case m_showType
            Case ProgressBarShowTypes.pbstDummy
                ' Dummy mode discards the passed count and starts its cycle at 0.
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
        ' The bar is filled before the form closes, so its final state reads as complete.
        m_pbMain.Value = m_pbMain.Maximum
        Me.Close()
    End Sub

    Public Sub UpdateValues(countValue As Integer, valueMax As Integer, speedValue As Double)
        ' Only stores the values; nothing is repainted until the next step tick.
        m_countValue = countValue
        m_valueMax = valueMax
        m_speedValue = speedValue
    End Sub

#End Region

#Region "private functions"

    Private Sub UpdateValue()
        ' Example: with a maximum of 50 and a count of 70 the bar shows 50, while the count label
        ' still prints 70.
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

        UpdateAll()
    End Sub

    Private Sub UpdateSpeed()
        m_lblSpeed.Text = String.Format(m_speedShowMask, m_speedValue)

        UpdateAll()
    End Sub

    Private Sub UpdateAll()
        ' Control.Update paints pending invalid regions synchronously, so progress stays visible
        ' while the caller keeps the UI thread busy.
        Me.Update()

        m_lblSubHeader.Refresh()
        m_pbMain.Update()
        m_lblCount.Update()
        m_lblSpeed.Update()
    End Sub

#End Region

    Private Sub BuCancel_Click(sender As Object, e As EventArgs) Handles BuCancel.Click
        ' Answering Yes only sets the flag; the form stays open until StopAction closes it.
        If MsgBox("Import abbrechen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            m_mustExit = True
        End If
    End Sub
End Class
End Namespace
