' A dialog that lists email recipients in a grid and lets the user confirm or cancel, and in
' supplier mode choose whether to add a salutation. The caller sets RecipientsShowType and
' EmailRecipients before the form loads. The Load handler then localizes texts, lays out controls
' through DoResize, builds the grid columns for the mode and fills one row per recipient. The show
' type drives captions, columns and layout: customer mode adds a subject column, send-error mode
' hides Cancel, and both customer modes hide the salutation controls. OK and Cancel record a
' result and hide the form instead of closing it, so the caller reads ResultValue and
' AddSalutation from the same instance afterwards.
Imports System.IO

Namespace TorveTra
Public Class FrmEmailRecipients
    ''' <summary>
    ''' Read by the Load handler, DoResize, InitListRecipients and FillListRecipients, so it must be
    ''' assigned before the form is shown.
    ''' </summary>
    Private _ShowType As COARecipientsShowType
    ''' <summary>
    ''' Enumerated as COARecipientData items when the list is filled; Nothing leaves the grid empty.
    ''' </summary>
    Private _EmailRecipients As Collection
    ''' <summary>
    ''' Stays 0 until a button is clicked: 1 after OK, -1 after Cancel.
    ''' </summary>
    Private _ResultValue As Long = 0
    ''' <summary>
    ''' Only OK copies the check box into this field, so after Cancel it keeps its previous value,
    ''' True by default.
    ''' </summary>
    Private _AddSalutation As Boolean = True

    Public WriteOnly Property RecipientsShowType As COARecipientsShowType
        Set(value As COARecipientsShowType)
            _ShowType = value
            ' Customer mode enlarges the form to 1024 by 700 at the moment the mode is set; the
            ' other modes keep the form's existing size.
            If _ShowType = COARecipientsShowType.RST_Customer Then
                Width = 1024
                Height = 700
            End If
        End Set

    End Property
    Public WriteOnly Property EmailRecipients As Collection
        Set(value As Collection)
            ' Only the reference is stored; rows are built from it during load, so later changes
            ' to the collection are not shown.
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
    ''' intialize data
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmEmailRecipients_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If _ShowType = COARecipientsShowType.RST_Customer Then
            ' Both customer modes share the newsletter caption and differ only in the list header;
            ' any other mode gets the generic texts.
            Text = DRARODOR.GetResourceString("ui.frmRecipients.header.newsletter")
            LblHeader.Text = DRARODOR.GetResourceString("ui.frmRecipients.listHeader.newsletter")
        ElseIf _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            Text = DRARODOR.GetResourceString("ui.frmRecipients.header.newsletter")
            LblHeader.Text = DRARODOR.GetResourceString("ui.frmRecipients.listHeader.newsletter.notSent")
        Else
            Text = DRARODOR.GetResourceString("ui.frmRecipients.header")
            LblHeader.Text = DRARODOR.GetResourceString("ui.frmRecipients.listHeader")
        End If
        LblSalutation.Text = DRARODOR.GetResourceString("ui.frmRecipients.infoSalutation")
        ChkAddSalutation.Text = DRARODOR.GetResourceString("ui.action.salutationAdd")
        CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")
        'info for status bar
        TsslPath.Text = DRARODOR.LocalPath
        ' The text is the localized label, the assembly version, and in parentheses the last write
        ' time of the file named after the assembly with a .dll extension in AppPath.
        TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString() & ")"
        'size frm as needed
        DoResize()
        'prepare list
        InitListRecipients()
        ' Columns must exist before FillListRecipients adds rows, because each row's values are
        ' placed into the columns by position.
        FillListRecipients()

    End Sub
    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        _AddSalutation = ChkAddSalutation.Checked
        ' The form is hidden rather than closed, which leaves the instance available for the
        ' caller to read ResultValue and AddSalutation.
        _ResultValue = 1
        Me.Hide()

    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        _ResultValue = -1
        Me.Hide()

    End Sub
    ''' <summary>
    ''' workaround for avoiding flickering with performlayout
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmEmailRecipients_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Runs the same layout as on load, so every size change recomputes positions from the
        ' current client size.
        DoResize()

    End Sub
    ''' <summary>
    ''' do resize
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoResize()
        ' The header spans to 12 pixels from the right client edge, and every other control is
        ' aligned to its right edge. For example, with a client width of 1000 and a header Left of
        ' 12, the width is 976.
        LblHeader.Width = Me.ClientRectangle.Width - 12 - LblHeader.Left
        If _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            ' In send-error mode only OK is offered. It sits in the bottom-right corner, 12 pixels
            ' above the status strip.
            CmdCancel.Visible = False
            CmdOk.Left = LblHeader.Left + LblHeader.Width - CmdOk.Width
            CmdOk.Top = StatusStrip1.Top - 12 - CmdOk.Height
        Else
            CmdCancel.Visible = True
            CmdCancel.Left = LblHeader.Left + LblHeader.Width - CmdCancel.Width
            CmdCancel.Top = StatusStrip1.Top - 12 - CmdCancel.Height
            ' OK sits 8 pixels to the left of Cancel, on the same row.
            CmdOk.Left = CmdCancel.Left - 8 - CmdOk.Width
            CmdOk.Top = CmdCancel.Top
        End If
        If _ShowType = COARecipientsShowType.RST_Customer Or _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            ' Both customer modes hide the salutation controls, so the grid extends down to 8
            ' pixels above the OK button.
            ChkAddSalutation.Visible = False
            LblSalutation.Visible = False
            DgRecipients.Width = LblHeader.Width
            DgRecipients.Height = CmdOk.Top - 8 - DgRecipients.Top
        Else
            ChkAddSalutation.Visible = True
            ChkAddSalutation.Width = LblHeader.Width
            ' In supplier mode, controls stack upward from the buttons with 8-pixel gaps: check
            ' box, then label, then the bottom of the grid. This relies on CmdCancel.Top having
            ' been set earlier in this method.
            ChkAddSalutation.Top = CmdCancel.Top - 8 - ChkAddSalutation.Height
            LblSalutation.Visible = True
            LblSalutation.Width = LblHeader.Width
            LblSalutation.Top = ChkAddSalutation.Top - 8 - LblSalutation.Height
            DgRecipients.Width = LblHeader.Width
            DgRecipients.Height = LblSalutation.Top - 8 - DgRecipients.Top
        End If

    End Sub
    ''' <summary>
    ''' prepare list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitListRecipients()
        ' Rows are cleared before columns so the grid is empty before it is rebuilt for the
        ' current mode.
        DgRecipients.Rows.Clear()
        DgRecipients.Columns.Clear()
        'columns for customer
        If _ShowType = COARecipientsShowType.RST_Customer Then
            ' Customer mode builds four columns: name, salutation and email at a fixed 200 pixels
            ' each, with subject filling the remaining width.
            DgRecipients.Columns.Add("name", DRARODOR.GetResourceString("ui.frmRecipients.customer"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200
            DgRecipients.Columns.Add("salutation", DRARODOR.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200
            DgRecipients.Columns.Add("email", DRARODOR.GetResourceString("ui.frmRecipients.email"))
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True
            DgRecipients.Columns("email").Width = 200
            DgRecipients.Columns.Add("subject", DRARODOR.GetResourceString("ui.frmRecipients.subject"))
            ' Fill lets the last column take whatever width the three fixed columns leave, with a
            ' minimum of 100.
            DgRecipients.Columns("subject").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("subject").MinimumWidth = 100
            DgRecipients.Columns("subject").ReadOnly = True
            DgRecipients.Columns("subject").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("subject").Visible = True
        ElseIf _ShowType = COARecipientsShowType.RST_CustomerSendError Then
            ' Send-error mode has no subject column, so email becomes the column that fills the
            ' remaining width.
            DgRecipients.Columns.Add("name", DRARODOR.GetResourceString("ui.frmRecipients.customer"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200
            DgRecipients.Columns.Add("salutation", DRARODOR.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200
            DgRecipients.Columns.Add("email", DRARODOR.GetResourceString("ui.frmRecipients.email"))
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True
        Else
            'columns for supplier
            DgRecipients.Columns.Add("name", DRARODOR.GetResourceString("ui.frmRecipients.supplier"))
            DgRecipients.Columns("name").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("name").MinimumWidth = 100
            DgRecipients.Columns("name").ReadOnly = True
            DgRecipients.Columns("name").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("name").Visible = True
            DgRecipients.Columns("name").Width = 200
            DgRecipients.Columns.Add("salutation", DRARODOR.GetResourceString("ui.frmRecipients.salutation"))
            DgRecipients.Columns("salutation").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DgRecipients.Columns("salutation").MinimumWidth = 100
            DgRecipients.Columns("salutation").ReadOnly = True
            DgRecipients.Columns("salutation").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("salutation").Visible = True
            DgRecipients.Columns("salutation").Width = 200
            DgRecipients.Columns.Add("email", DRARODOR.GetResourceString("ui.frmRecipients.email"))
            DgRecipients.Columns("email").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DgRecipients.Columns("email").MinimumWidth = 100
            DgRecipients.Columns("email").ReadOnly = True
            DgRecipients.Columns("email").Resizable = DataGridViewTriState.True
            DgRecipients.Columns("email").Visible = True

        End If

    End Sub
    ''' <summary>
    ''' fill list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillListRecipients()
        ' Clears existing rows so refilling the list does not duplicate entries.
        DgRecipients.Rows.Clear()
        If _EmailRecipients IsNot Nothing Then
            ' Each item is cast to COARecipientData, so an item of another type makes the loop
            ' throw.
            For Each coaRD As COARecipientData In _EmailRecipients
                If _ShowType = COARecipientsShowType.RST_Customer Then
                    ' Values fill the columns by position. SupName goes into the name column in
                    ' every mode, and only customer mode supplies a fourth value for subject.
                    DgRecipients.Rows.Add(coaRD.SupName, coaRD.Salutation, coaRD.EmailShow, coaRD.Subject)
                Else
                    ' Three values match the three columns built for the send-error and supplier
                    ' modes.
                    DgRecipients.Rows.Add(coaRD.SupName, coaRD.Salutation, coaRD.EmailShow)
                End If
            Next
        End If 'Not Recipients Is Nothing

    End Sub
End Class
End Namespace
