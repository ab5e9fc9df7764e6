' Shows a list of email recipients in a grid and reports whether the user confirmed it. The caller
' sets RecipientsShowType and EmailRecipients before the form loads. Load then sets the localized
' texts, lays out the controls with DoResize, builds the grid columns for the show type and fills
' one row per recipient. OK and Cancel record a result and hide the form instead of closing it, so
' the caller can still read ResultValue and AddSalutation afterwards.
Imports DRARODORGlobalsHelper
Imports DRARODORGlobalsHelper.DRARODORGlob

Namespace WelleRex
Public Class FrmEmailRecipients
    ''' <summary>
    ''' Any value other than RST_Customer and RST_CustomerSendError gets the supplier texts, the
    ''' salutation controls and the three supplier columns in Load, DoResize and InitListRecipients.
    ''' </summary>
    Private _ShowType As COARecipientsShowType
    Private _EmailRecipients As Collection
    ''' <summary>
    ''' 1 after OK and -1 after Cancel. It stays 0 if the form is closed any other way, so callers
    ''' should test for 1 rather than for "not -1".
    ''' </summary>
    Private _ResultValue As Long = 0
    ''' <summary>
    ''' Only CmdOk_Click overwrites this, so after Cancel it still holds its earlier value, which is
    ''' True on a new instance.
    ''' </summary>
    Private _AddSalutation As Boolean = True

    ''' <summary>
    ''' Set this before the form is shown, because Load reads it. RST_Customer also enlarges the
    ''' form to 1024 by 700 to make room for the fourth, subject column.
    ''' </summary>
    Public WriteOnly Property RecipientsShowType As COARecipientsShowType
        Set(value As COARecipientsShowType)
            _ShowType = value
            If _ShowType = COARecipientsShowType.RST_Customer Then
                Me.Width = 1024
                Me.Height = 700
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only FillListRecipients reads this. Items must be COARecipientData, because the loop
    ''' variable has that type. Nothing is allowed and gives an empty grid.
    ''' </summary>
    Public WriteOnly Property EmailRecipients As Collection
        Set(value As Collection)
            _EmailRecipients = value
        End Set
    End Property

    Public ReadOnly Property ResultValue As Long
        Get
            Return _ResultValue
        End Get
    End Property

    Public ReadOnly Property AddSalutation As Boolean
        Get
            Return _AddSalutation
        End Get
    End Property

    ''' <summary>
    ''' Texts are set first, then DoResize places the controls. InitListRecipients must run before
    ''' FillListRecipients, because rows are added by position into the columns it creates.
    ''' </summary>
    Private Sub FrmEmailRecipients_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _ShowType = COARecipientsShowType.RST_Customer Then
            Me.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.header.newsletter")
            LblHeader.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.listHeader.newsletter")
        ElseIf _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            Me.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.header.newsletter")
            LblHeader.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.listHeader.newsletter.notSent")
        Else
            Me.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.header")
            LblHeader.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.listHeader")
        End If
        LblSalutation.Text = DRARODORGlob.GetResourceString("ui.frmRecipients.infoSalutation")

        ChkAddSalutation.Text = DRARODORGlob.GetResourceString("ui.action.salutationAdd")
        CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")

        TsslPath.Text = DRARODORGlob.DrarodorApp.DrarodorLocalPath
        ' Builds "<version label>: <assembly version> (<last write time of the add-in DLL in
        ' AppPath>)". The DLL path is the application path plus "\" plus the assembly name plus
        ' ".dll".
        TsslVersion.Text = DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

        DoResize()
        InitListRecipients()
        FillListRecipients()
    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        ' The checkbox is read only on OK, so toggling it and then cancelling does not change
        ' AddSalutation.
        _AddSalutation = ChkAddSalutation.Checked
        _ResultValue = 1
        ' Hiding rather than closing keeps the instance and its result properties available to the
        ' caller.
        Me.Hide()
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        _ResultValue = -1
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Runs the same layout on every size change, including the size set by RecipientsShowType.
    ''' </summary>
    Private Sub FrmEmailRecipients_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DoResize()
    End Sub

    ''' <summary>
    ''' Every position is derived from LblHeader.Left, a 12 px right margin, the top of the status
    ''' strip and 8 px gaps, working upward from the buttons. Example: with a client width of 1000
    ''' and LblHeader.Left of 12, the header is 976 wide and the rightmost button's right edge is at
    ''' 988.
    ''' </summary>
    Private Sub DoResize()
        LblHeader.Width = Me.ClientRectangle.Width - 12 - LblHeader.Left

        ' The send-error view has only OK, placed at the bottom right where Cancel would otherwise
        ' be.
        If _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            CmdCancel.Visible = False
            CmdOk.Left = LblHeader.Left + LblHeader.Width - CmdOk.Width
            CmdOk.Top = StatusStrip1.Top - 12 - CmdOk.Height
        Else
            CmdCancel.Visible = True
            CmdCancel.Left = LblHeader.Left + LblHeader.Width - CmdCancel.Width
            CmdCancel.Top = StatusStrip1.Top - 12 - CmdCancel.Height
            ' OK sits 8 px to the left of Cancel, on the same row.
            CmdOk.Left = CmdCancel.Left - 8 - CmdOk.Width
            CmdOk.Top = CmdCancel.Top
        End If

        ' Both customer views hide the salutation label and checkbox, and the grid stretches down
        ' to 8 px above OK.
        If _ShowType = COARecipientsShowType.RST_Customer Or _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            ChkAddSalutation.Visible = False
            LblSalutation.Visible = False

            DgRecipients.Width = LblHeader.Width
            DgRecipients.Height = CmdOk.Top - 8 - DgRecipients.Top
        Else
            ChkAddSalutation.Visible = True
            ChkAddSalutation.Width = LblHeader.Width
            ' The stack is built bottom-up: checkbox 8 px above Cancel, label 8 px above the
            ' checkbox, grid ending 8 px above the label. Cancel is the anchor here because it is
            ' visible in this branch.
            ChkAddSalutation.Top = CmdCancel.Top - 8 - ChkAddSalutation.Height

            LblSalutation.Visible = True
            LblSalutation.Width = LblHeader.Width
            LblSalutation.Top = ChkAddSalutation.Top - 8 - LblSalutation.Height

            DgRecipients.Width = LblHeader.Width
            DgRecipients.Height = LblSalutation.Top - 8 - DgRecipients.Top
        End If
    End Sub

    ''' <summary>
    ''' Clears existing rows and columns so the grid is rebuilt from scratch. The column names are
    ''' the keys used by the Columns(...) lookups that follow, and the order of the Add calls must
    ''' match the order of values in FillListRecipients. Fixed columns start at 200 px with a 100 px
    ''' minimum, and the last column fills the remaining width.
    ''' </summary>
    Private Sub InitListRecipients()
        DgRecipients.Rows.Clear()
        DgRecipients.Columns.Clear()

        If _ShowType = COARecipientsShowType.RST_Customer Then
            DgRecipients.Columns.Add("name", DRARODORGlob.GetResourceString("ui.frmRecipients.customer"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200

            DgRecipients.Columns.Add("salutation", DRARODORGlob.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200

            DgRecipients.Columns.Add("email", DRARODORGlob.GetResourceString("ui.frmRecipients.email"))
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True
            DgRecipients.Columns("email").Width = 200

            DgRecipients.Columns.Add("subject", DRARODORGlob.GetResourceString("ui.frmRecipients.subject"))
            ' In the customer view the subject column takes the spare width, so email stays at a
            ' fixed 200 px.
            DgRecipients.Columns("subject").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("subject").MinimumWidth = 100
            DgRecipients.Columns("subject").ReadOnly = True
            DgRecipients.Columns("subject").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("subject").Visible = True
        ElseIf _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            DgRecipients.Columns.Add("name", DRARODORGlob.GetResourceString("ui.frmRecipients.customer"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200

            DgRecipients.Columns.Add("salutation", DRARODORGlob.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200

            DgRecipients.Columns.Add("email", DRARODORGlob.GetResourceString("ui.frmRecipients.email"))
            ' With no subject column, email is the last column and fills the rest of the width.
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True
        Else
            ' The supplier view differs from the send-error view only in the header text of the
            ' name column.
            DgRecipients.Columns.Add("name", DRARODORGlob.GetResourceString("ui.frmRecipients.supplier"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200

            DgRecipients.Columns.Add("salutation", DRARODORGlob.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200

            DgRecipients.Columns.Add("email", DRARODORGlob.GetResourceString("ui.frmRecipients.email"))
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Rows are added positionally. The customer view passes four values, including Subject, and
    ''' every other view passes three, matching the columns InitListRecipients created. SupName
    ''' fills the name column in every view.
    ''' </summary>
    Private Sub FillListRecipients()
        Dim emailRecipient As COARecipientData

        DgRecipients.Rows.Clear()
        ' A missing collection leaves the grid empty instead of failing.
        If _EmailRecipients IsNot Nothing Then
            For Each emailRecipient In _EmailRecipients
                If _ShowType = COARecipientsShowType.RST_Customer Then
                    DgRecipients.Rows.Add(emailRecipient.SupName, emailRecipient.Salutation, emailRecipient.EmailShow, emailRecipient.Subject)
                Else
                    DgRecipients.Rows.Add(emailRecipient.SupName, emailRecipient.Salutation, emailRecipient.EmailShow)
                End If
            Next
        End If
    End Sub
End Class
End Namespace
