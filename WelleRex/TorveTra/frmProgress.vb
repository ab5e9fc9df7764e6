' A progress window: the caller opens it with Init, feeds it through CountValue, SpeedValue or
' UpdateValues, switches phases with ReInit and closes it with StopAction. A WinForms timer
' redraws the bar and labels from the stored fields every 100 ms, or in dummy mode cycles the bar
' through 0 to 100 as a busy indicator. The cancel button only raises MustExit, which the caller
' must poll. Each update forces a synchronous repaint, so the window refreshes without waiting for
' the message loop.
Namespace TorveTra
Public Class FrmProgress

    ''' <summary>
    ''' Created disabled in the constructor. Only ReInit turns it on, for dummy or step mode.
    ''' </summary>
    Private WithEvents m_tmStep As System.Windows.Forms.Timer

    Private m_subAction As String
    Private m_valueMax As Integer
    Private m_countShowMask As String
    Private m_speedShowMask As String
    Private m_countValue As Long
    Private m_speedValue As Double
    Private m_showType As ProgressBarShowTypes

    ''' <summary>
    ''' Init resets this to False after showing the form. Only the cancel button sets it.
    ''' </summary>
    Private m_mustExit As Boolean = False

    ''' <summary>
    ''' Stores the value and redraws at once. UpdateValue clamps the bar, but the label shows the
    ''' raw number.
    ''' </summary>
    Public WriteOnly Property CountValue() As Integer
        Set(ByVal value As Integer)
            Me.m_countValue = value
            UpdateValue()
        End Set
    End Property

    Public WriteOnly Property SpeedValue() As Double
        Set(ByVal value As Double)
            Me.m_speedValue = value
            UpdateSpeed()
        End Set
    End Property

    Public ReadOnly Property MustExit() As Boolean
        Get
            Return Me.m_mustExit
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.m_tmStep = New System.Windows.Forms.Timer()
        Me.m_tmStep.Enabled = False
    End Sub

    Private Sub FrmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TsslPath.Text = DRARODORGlobalsHelper.DRARODOR.LocalPath
        ' Shows the assembly version together with the last-write time of the assembly's DLL in
        ' AppPath.
        Me.TsslVersion.Text = DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString() & " (" & System.IO.File.GetLastWriteTime(DRARODORGlobalsHelper.DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString() & ")"

    End Sub

    Private Sub m_tmStep_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_tmStep.Tick
        Me.m_lblSubHeader.Text = Me.m_subAction

        If Me.m_showType = ProgressBarShowTypes.pbstDummy Then
            'Dummy-Modus

            Me.m_pbMain.Minimum = 0
            Me.m_pbMain.Maximum = 100

            ' With the count at 99, it rises to 100. On the next tick 100 is not below 100, so it
            ' wraps to 0. One full sweep takes 101 ticks, about 10 seconds.
            If Me.m_countValue < Me.m_pbMain.Maximum Then
                'Erhoehen
                Me.m_countValue += 1
            Else
                'Bei Erreichen oder Ueberschreiten des letzen Wertes, alles wieder neu
                Me.m_countValue = Me.m_pbMain.Minimum
            End If

            'Value uebertragen
            Me.m_pbMain.Value = CInt(Me.m_countValue)

            Me.m_lblCount.Text = ""
            Me.m_lblSpeed.Text = ""
        Else
            Me.m_pbMain.Minimum = 0
            ' A zero or negative maximum falls back to 100, so the bar range stays valid.
            If Me.m_valueMax > 0 Then
                Me.m_pbMain.Maximum = Me.m_valueMax
            Else
                Me.m_pbMain.Maximum = 100
            End If

            Me.UpdateValue()
            Me.UpdateSpeed()
        End If
    End Sub

    Public Sub Init(ByVal mainAction As String, ByVal subAction As String, ByVal valueMax As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        Me.Text = mainAction
        ' The count starts at 0. MustExit is cleared only after the form is visible.
        Me.ReInit(subAction, valueMax, 0, countMask, speedMask, showType)
        Me.Show()
        Me.UpdateAll()
        Me.m_mustExit = False
    End Sub

    Public Sub ReInit(ByVal subAction As String, ByVal valueMax As Integer, ByVal countValue As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        Me.m_lblSubHeader.Text = subAction
        Me.m_lblCount.Text = ""
        Me.m_lblSpeed.Text = ""

        Me.m_subAction = subAction
        Me.m_valueMax = valueMax
        Me.m_countShowMask = countMask
        Me.m_speedShowMask = speedMask

        Me.m_countValue = countValue
        Me.m_speedValue = 0

        Me.m_showType = showType
        Select Case Me.m_showType
            Case ProgressBarShowTypes.pbstDummy
                Me.m_countValue = 0
                ' Dummy mode ignores the countValue argument and starts the sweep from 0.
                Me.m_tmStep.Interval = 100
                Me.m_tmStep.Enabled = True
            Case ProgressBarShowTypes.pbstStep
                Me.m_tmStep.Interval = 100
                Me.m_tmStep.Enabled = True
        End Select

        Me.UpdateAll()
    End Sub

    Public Sub StopAction()
        Me.m_tmStep.Enabled = False
        Me.m_pbMain.Value = Me.m_pbMain.Maximum
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only stores the values, without redrawing. The display picks them up on the next timer tick,
    ''' so this relies on step mode having the timer running.
    ''' </summary>
    Public Sub UpdateValues(ByVal countValue As Integer, ByVal valueMax As Integer, ByVal speedValue As Double)
        Me.m_countValue = countValue
        Me.m_valueMax = valueMax
        Me.m_speedValue = speedValue
    End Sub

    Private Sub UpdateValue()
        ' The bar value must stay inside Minimum..Maximum. With a maximum of 50 and a count of 70,
        ' the bar shows 50.
        If Me.m_countValue >= m_pbMain.Minimum And Me.m_countValue <= Me.m_pbMain.Maximum Then
            Me.m_pbMain.Value = CInt(Me.m_countValue)
        Else
            If Me.m_countValue < Me.m_pbMain.Minimum Then
                Me.m_pbMain.Value = Me.m_pbMain.Minimum
            ElseIf Me.m_countValue > Me.m_pbMain.Maximum Then
                Me.m_pbMain.Value = Me.m_pbMain.Maximum
            Else
                Me.m_pbMain.Value = Me.m_pbMain.Minimum
            End If
        End If

        ' The mask receives {0} as the count and {1} as the maximum. For example, "{0} / {1}"
        ' gives "70 / 50".
        Me.m_lblCount.Text = String.Format(Me.m_countShowMask, Me.m_countValue, Me.m_valueMax)

        UpdateAll()
    End Sub

    Private Sub UpdateSpeed()
        ' The mask receives {0} as the speed.
        Me.m_lblSpeed.Text = String.Format(Me.m_speedShowMask, Me.m_speedValue)

        UpdateAll()
    End Sub

    ''' <summary>
    ''' Update paints invalidated areas immediately. Refresh also forces the sub-header to repaint
    ''' after its text changes.
    ''' </summary>
    Private Sub UpdateAll()
        Me.Update()
        Me.m_lblSubHeader.Refresh()
        Me.m_pbMain.Update()
        Me.m_lblCount.Update()
        Me.m_lblSpeed.Update()
    End Sub

    Private Sub BuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuCancel.Click
        ' Confirming only sets the flag and the form stays open. The caller must check MustExit
        ' and then call StopAction.
        If MsgBox("Import abbrechen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            Me.m_mustExit = True
        End If
    End Sub

End Class
End Namespace
