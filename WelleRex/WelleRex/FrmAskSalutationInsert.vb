' Shows a dialog where the user picks one of four salutation texts supplied by the caller, each
' captioned with a localized label. The caller must set the four write-only salutation properties
' before the form first loads, because Load builds the radio button captions from them. Afterwards
' the caller reads DialogResult and SelectedSalutation. Insert returns the choice once; Insert
' always also saves it as a numbered insert type and clears the never flag; Insert never saves the
' never flag with type 0 and returns Cancel. Every button hides the form instead of closing it, so
' the same instance and its fields can still be read.
Namespace WelleRex
Public Class FrmAskSalutationInsert
    Private m_salutationDefault As String = ""
    Public WriteOnly Property SalutationDefault() As String
        Set(ByVal d As String)
            m_salutationDefault = d
        End Set
    End Property
    Private m_salutationHelloFirstName As String = ""
    Public WriteOnly Property SalutationHelloFirstName() As String
        Set(ByVal d As String)
            m_salutationHelloFirstName = d
        End Set
    End Property
    Private m_salutationHelloLastName As String = ""
    Public WriteOnly Property SalutationHelloLastName() As String
        Set(ByVal d As String)
            m_salutationHelloLastName = d
        End Set
    End Property
    Private m_salutationGoodDay As String = ""
    Public WriteOnly Property SalutationGoodDay() As String
        Set(ByVal d As String)
            m_salutationGoodDay = d
        End Set
    End Property

    ''' <summary>
    ''' Set only by SetSelectedSalutation; after Cancel or Insert never it keeps its earlier value,
    ''' which is empty on a new instance.
    ''' </summary>
    Private m_selectedSalutation As String = ""
    Public ReadOnly Property SelectedSalutation() As String
        Get
            Return m_selectedSalutation
        End Get
    End Property

    Private Sub FrmAskSalutation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DialogResult = Windows.Forms.DialogResult.None

        Me.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.header")
        LbHeader.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.info")
        ' Each caption is the salutation text followed by its localized kind in parentheses, e.g.
        ' text "Good day" and resource "neutral" give "Good day (neutral)".
        RbSalutationDefault.Text = m_salutationDefault & " (" & DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.salutationDefault") & ")"
        RbSalutationHelloFirstName.Text = m_salutationHelloFirstName & " (" & DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.salutationHelloFirstName") & ")"
        RbSalutationHelloLastName.Text = m_salutationHelloLastName & " (" & DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.salutationHelloLastName") & ")"
        RbSalutationGoodDay.Text = m_salutationGoodDay & " (" & DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.massage.form.autoSalutations.salutationGoodDay") & ")"
        BuInserNever.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.action.insertNever")
        BuInsertAllways.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.action.insertAllways")
        BuInsert.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.action.insert")
        BuCancel.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.action.cancel")

        TsslPath.Text = DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath
        ' The date shown is the last write time of the file named after the assembly plus ".dll"
        ' inside AddInData.AppPath.
        TsslVersion.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODORGlobalsHelper.DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

    End Sub

    Private Sub BuInserNever_Click(sender As Object, e As EventArgs) Handles BuInserNever.Click
        DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationNeverInsert = True
        ' Type 0 goes with the never flag; types 1 to 4 are set only by the Insert always button.
        DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationInsertType = 0
        DRARODORGlobalsHelper.DRARODORGlob.CreateConfigFile()
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub BuInsertAllways_Click(sender As Object, e As EventArgs) Handles BuInsertAllways.Click
        DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationNeverInsert = False
        ' The numbers follow the radio button order 1 to 4; if none is checked, the earlier type
        ' stays while the never flag is still cleared and the config is saved.
        If RbSalutationDefault.Checked = True Then
            DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationInsertType = 1
        ElseIf RbSalutationHelloFirstName.Checked = True Then
            DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationInsertType = 2
        ElseIf RbSalutationHelloLastName.Checked = True Then
            DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationInsertType = 3
        ElseIf RbSalutationGoodDay.Checked = True Then
            DRARODORGlobalsHelper.DRARODORGlob.AddInData.AutoSalutationInsertType = 4
        End If
        DRARODORGlobalsHelper.DRARODORGlob.CreateConfigFile()
        ' The choice is returned as well, so the current insert also happens, not just later ones.
        Me.SetSelectedSalutation()
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Returns the choice for this one time only, without changing or saving any setting.
    ''' </summary>
    Private Sub BuInsert_Click(sender As Object, e As EventArgs) Handles BuInsert.Click
        Me.SetSelectedSalutation()
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub BuCancel_Click(sender As Object, e As EventArgs) Handles BuCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Checks the buttons in the same order as the type numbers in BuInsertAllways_Click, so type 2
    ''' matches the hello-first-name text; with no button checked the field stays unchanged.
    ''' </summary>
    Private Sub SetSelectedSalutation()
        If RbSalutationDefault.Checked = True Then
            m_selectedSalutation = m_salutationDefault
        ElseIf RbSalutationHelloFirstName.Checked = True Then
            m_selectedSalutation = m_salutationHelloFirstName
        ElseIf RbSalutationHelloLastName.Checked = True Then
            m_selectedSalutation = m_salutationHelloLastName
        ElseIf RbSalutationGoodDay.Checked = True Then
            m_selectedSalutation = m_salutationGoodDay
        End If
    End Sub
End Class
End Namespace
