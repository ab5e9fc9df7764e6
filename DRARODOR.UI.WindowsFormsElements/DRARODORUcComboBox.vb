''' <summary>
''' Wraps a combo box in a user control with a fixed-width caption on its left, so labelled choices
''' line up the same way across forms. The constructor builds the layout panel and places the
''' caption and the combo box in its middle row. It also fixes the drop-down style once. Text,
''' SelectedIndex and Items forward directly to the inner combo box, and its SelectedIndexChanged is
''' passed on as SelectionChanged.
''' </summary>
Public Class DRARODORUcComboBox
    Private WithEvents m_tlpMain As DRARODOR.UI.WindowsFormsElements.DRARODORTableLayoutPanelSub
    Private WithEvents m_lblHeader As DRARODOR.UI.WindowsFormsElements.DRARODORLabel
    Private WithEvents m_cbData As DRARODOR.UI.WindowsFormsElements.DRARODORComboBox
    Public Overrides Property Text As String
        Get
            Return m_cbData.Text
        End Get
        Set(value As String)
            m_cbData.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Values outside the item range are rejected by the ComboBox itself, and -1 clears the
    ''' selection.
    ''' </summary>
    Public Property SelectedIndex As Integer
        Get
            Return m_cbData.SelectedIndex
        End Get
        Set(value As Integer)
            m_cbData.SelectedIndex = value
        End Set
    End Property

    Public ReadOnly Property Items As ComboBox.ObjectCollection
        Get
            Return m_cbData.Items
        End Get
    End Property

    ''' <summary>
    ''' Raised with the inner combo box as sender rather than this user control, so handlers that
    ''' cast sender get the ComboBox.
    ''' </summary>
    Public Event SelectionChanged(sender As Object, e As EventArgs)

    Public Sub New(headerText As String, dropDownStyle As System.Windows.Forms.ComboBoxStyle)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Me.BorderStyle = Windows.Forms.BorderStyle.None
        Me.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.Margin = New System.Windows.Forms.Padding(0)

        m_tlpMain = New DRARODORTableLayoutPanelSub(2, 3)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        m_tlpMain.Width = Me.ClientRectangle.Width
        m_tlpMain.Height = Me.ClientRectangle.Height
        m_tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Absolute, 160))
        m_tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100))
        ' The two 50 percent rows split the leftover height around the fixed 28 pixel middle row,
        ' which keeps the caption and combo box vertically centred; a 200 pixel tall control gives
        ' rows of 86, 28 and 86.
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 50))
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Absolute, 28))
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 50))
        Me.Controls.Add(m_tlpMain)

        m_lblHeader = New DRARODOR.UI.WindowsFormsElements.DRARODORLabel(headerText, ContentAlignment.MiddleLeft)
        m_tlpMain.Controls.Add(m_lblHeader, 0, 1)

        m_cbData = New DRARODOR.UI.WindowsFormsElements.DRARODORComboBox
        m_cbData.DropDownStyle = dropDownStyle
        m_tlpMain.Controls.Add(m_cbData, 1, 1)

    End Sub

    Private Sub m_cbData_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbData.SelectedIndexChanged
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    Public Sub Clear()
        m_cbData.Items.Clear()
    End Sub

    Public Sub AddItem(item As Object)
        m_cbData.Items.Add(item)
    End Sub

    Public Sub SelectFirst()
        ' Does nothing on an empty list; otherwise moving to index 0 can raise SelectionChanged.
        If m_cbData.Items.Count > 0 Then m_cbData.SelectedIndex = 0
    End Sub

End Class
