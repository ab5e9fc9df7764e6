''' <summary>
''' A composite control that shows a fixed-width caption label to the left of a text box, vertically
''' centred in a table layout, and passes the text and password-masking settings through to the
''' inner text box.
''' </summary>
Public Class DRARODORUcTextBox

#Region "Const"

#End Region ' Const

#Region "Properties"
    Private WithEvents m_tlpMain As DRARODORTableLayoutPanelSub
    Private WithEvents m_lblHeader As DRARODORLabel
    Private WithEvents m_tbData As DRARODORTextBox

    ''' <summary>
    ''' Reads and writes the inner text box, not the control's own Text, so the caption label is
    ''' never affected.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return m_tbData.Text
        End Get
        Set(ByVal value As String)
            m_tbData.Text = value
        End Set
    End Property

    Public Property UseSystemPasswordChar() As Boolean
        Get
            Return m_tbData.UseSystemPasswordChar
        End Get
        Set(value As Boolean)
            m_tbData.UseSystemPasswordChar = value
        End Set
    End Property

#End Region ' Properties

#Region "Construcor"

    ''' <summary>
    ''' The caption text is fixed at construction; no member shown here changes it later.
    ''' </summary>
    Public Sub New(headerText As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        BorderStyle = BorderStyle.None
        Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom Or AnchorStyles.Left
        Padding = New Padding(0)
        Margin = New Padding(0)

        ' Main
        m_tlpMain = New DRARODORTableLayoutPanelSub(2, 3)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        ' The panel takes the control's client size as it stands right after InitializeComponent.
        m_tlpMain.Width = Me.ClientRectangle.Width
        m_tlpMain.Height = Me.ClientRectangle.Height

        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 28))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 50))

        Me.Controls.Add(m_tlpMain)

        ' Header
        m_lblHeader = New DRARODORLabel(headerText, ContentAlignment.MiddleLeft)
        m_tlpMain.Controls.Add(m_lblHeader, 0, 1)

        ' Textbox
        m_tbData = New DRARODORTextBox
        m_tlpMain.Controls.Add(m_tbData, 1, 1)


    End Sub

#End Region ' Constructor

End Class
