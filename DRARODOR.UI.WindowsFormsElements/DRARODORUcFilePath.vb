''' <summary>
''' Lets a user type or browse for a file or folder path beside a caption, with the path kept only
''' in the text box. Typing, setting FilePath or accepting a dialog all change that text, and each
''' change raises FilePathChanged with this control as sender. The ellipsis button picks one of
''' three dialogs by the ask type. The dialogs read their header, filter, extension, default path
''' and overwrite flag from fields set by the constructor, DoSettings or DefaultPath, so new
''' settings apply from the next click on.
''' </summary>
Public Class DRARODORUcFilePath
    Private WithEvents m_tlpMain As DRARODOR.UI.WindowsFormsElements.DRARODORTableLayoutPanelSub
    Private WithEvents m_lblHeader As DRARODOR.UI.WindowsFormsElements.DRARODORLabel
    Private WithEvents m_tbFilePath As DRARODOR.UI.WindowsFormsElements.DRARODORTextBox
    Private WithEvents m_buSearchFile As DRARODOR.UI.WindowsFormsElements.DRARODORButton
    Private m_fileSearchHeader As String
    Private m_filter As String
    ''' <summary>
    ''' Chooses which dialog the button opens; a value other than the three handled cases makes the
    ''' button do nothing.
    ''' </summary>
    Private m_fileAskType As Enums.FileAskType
    Private m_defaultExtension As String
    ''' <summary>
    ''' The open and save dialogs use this as their starting folder only while the text box is blank
    ''' or whitespace.
    ''' </summary>
    Private m_defaultPath As String
    ''' <summary>
    ''' Feeds the save dialog's overwrite prompt; the open dialog demands an existing file
    ''' regardless of it.
    ''' </summary>
    Private m_checkFileExists As Boolean

    Public Event FilePathChanged(sender As Object, filePath As String)

    Public Property FilePath As String
        Get
            Return m_tbFilePath.Text
        End Get
        Set(value As String)
            m_tbFilePath.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read only when a file dialog opens, so a new value changes nothing until the next browse.
    ''' </summary>
    Public WriteOnly Property DefaultPath As String
        Set(value As String)
            m_defaultPath = value
        End Set
    End Property

    Public Sub New(infoText As String, fileSearchHeader As String, filter As String, fileAskType As Enums.FileAskType, defaultExtension As String, Optional defaultPath As String = "", Optional checkFileExists As Boolean = False)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_fileSearchHeader = fileSearchHeader
        m_filter = filter
        m_fileAskType = fileAskType
        m_defaultExtension = defaultExtension
        m_defaultPath = defaultPath
        m_checkFileExists = checkFileExists

        Me.BorderStyle = Windows.Forms.BorderStyle.None
        Me.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.Margin = New System.Windows.Forms.Padding(0)

        m_tlpMain = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        m_tlpMain.Width = Me.ClientRectangle.Width
        m_tlpMain.Height = Me.ClientRectangle.Height
        m_tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Absolute, 160))
        m_tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100))
        ' The browse button gets a fixed 28 pixel column while the path box takes all width left
        ' after the 160 pixel caption column; the 50/28/50 rows keep row 1 vertically centred.
        m_tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Absolute, 28))
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 50))
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Absolute, 28))
        m_tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 50))
        Me.Controls.Add(m_tlpMain)

        m_lblHeader = New DRARODOR.UI.WindowsFormsElements.DRARODORLabel(infoText, ContentAlignment.MiddleLeft)
        m_tlpMain.Controls.Add(m_lblHeader, 0, 1)

        m_tbFilePath = New DRARODOR.UI.WindowsFormsElements.DRARODORTextBox
        m_tbFilePath.ReadOnly = False
        ' With no right margin here and no left margin on the button, the two sit flush; the
        ' button's top margin of 3 against 4 and its height of the box plus 2 make it stand out
        ' one pixel above and below the text box.
        m_tbFilePath.Margin = New Windows.Forms.Padding(4, 4, 0, 4)
        m_tlpMain.Controls.Add(m_tbFilePath, 1, 1)

        m_buSearchFile = New DRARODORButton("…")
        m_buSearchFile.Margin = New Windows.Forms.Padding(0, 3, 4, 0)
        m_buSearchFile.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        m_buSearchFile.Height = m_tbFilePath.Height + 2
        m_tlpMain.Controls.Add(m_buSearchFile, 2, 1)

    End Sub

    ''' <summary>
    ''' Replaces the four dialog settings only; the default path and the overwrite flag keep their
    ''' values.
    ''' </summary>
    Public Sub DoSettings(fileSearchHeader As String, filter As String, fileAskType As Enums.FileAskType, defaultExtension As String)
        m_fileSearchHeader = fileSearchHeader
        m_filter = filter
        m_fileAskType = fileAskType
        m_defaultExtension = defaultExtension
    End Sub

    ''' <summary>
    ''' Fires for every text change, keystrokes included, not only when a dialog result is accepted.
    ''' </summary>
    Private Sub m_tbFilePath_TextChanged(sender As Object, e As EventArgs) Handles m_tbFilePath.TextChanged
        RaiseEvent FilePathChanged(Me, m_tbFilePath.Text)
    End Sub

    Private Sub m_buSearchFile_Click(sender As Object, e As EventArgs) Handles m_buSearchFile.Click
        Select Case m_fileAskType
            Case Enums.FileAskType.fatDirectory
                SearchDirectory()
            Case Enums.FileAskType.fatOpenFile
                SearchFileOpen()
            Case Enums.FileAskType.fatSaveFile
                SearchFileSave()
        End Select
    End Sub

    Private Sub SearchDirectory()
        Dim fSearchDirectory As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        fSearchDirectory.Description = m_fileSearchHeader
        ' The folder picker starts from the current text; the default path plays no part here.
        fSearchDirectory.SelectedPath = m_tbFilePath.Text
        fSearchDirectory.ShowNewFolderButton = True
        If fSearchDirectory.ShowDialog() = Windows.Forms.DialogResult.OK Then
            m_tbFilePath.Text = fSearchDirectory.SelectedPath
        End If
    End Sub

    Private Sub SearchFileOpen()
        Dim fSearchFile As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        ' With AddExtension on, a name typed without an extension gets DefaultExt appended;
        ' CheckFileExists limits the choice to files that already exist.
        fSearchFile.AddExtension = True
        fSearchFile.CheckFileExists = True
        fSearchFile.CheckPathExists = True
        fSearchFile.DefaultExt = m_defaultExtension
        fSearchFile.FileName = ""
        fSearchFile.Filter = m_filter
        If Not String.IsNullOrWhiteSpace(m_tbFilePath.Text) Then
            ' The current text wins over the default path. For example, "C:\data\in.csv" opens in
            ' "C:\data". A bare file name gives an empty directory, and text with invalid path
            ' characters leaves the starting folder unset.
            Try
                fSearchFile.InitialDirectory = IO.Path.GetDirectoryName(m_tbFilePath.Text)
            Catch ex As ArgumentException
            End Try
        ElseIf Not String.IsNullOrWhiteSpace(m_defaultPath) Then
            fSearchFile.InitialDirectory = m_defaultPath
        End If
        fSearchFile.Multiselect = False
        fSearchFile.Title = m_fileSearchHeader
        If fSearchFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            m_tbFilePath.Text = fSearchFile.FileName
        End If
    End Sub

    Private Sub SearchFileSave()
        Dim fSearchFile As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        fSearchFile.AddExtension = True
        ' Neither the file nor its folder is checked for existence, since the path names a file to
        ' be written.
        fSearchFile.CheckFileExists = False
        fSearchFile.CheckPathExists = False
        fSearchFile.DefaultExt = m_defaultExtension
        Try
            ' Pre-fills the name from the current text, so "C:\out\report.xlsx" gives
            ' "report.xlsx" here and "C:\out" as the starting folder below; text with invalid path
            ' characters throws, which is caught and leaves the name empty.
            fSearchFile.FileName = IO.Path.GetFileName(m_tbFilePath.Text)
        Catch ex As ArgumentException
        End Try
        fSearchFile.Filter = m_filter
        If Not String.IsNullOrWhiteSpace(m_tbFilePath.Text) Then
            Try
                fSearchFile.InitialDirectory = IO.Path.GetDirectoryName(m_tbFilePath.Text)
            Catch ex As ArgumentException
            End Try
        ElseIf Not String.IsNullOrWhiteSpace(m_defaultPath) Then
            fSearchFile.InitialDirectory = m_defaultPath
        End If
        fSearchFile.OverwritePrompt = m_checkFileExists
        fSearchFile.Title = m_fileSearchHeader
        fSearchFile.ValidateNames = True
        ' Only OK writes back, and that assignment raises FilePathChanged through the text box
        ' handler.
        If fSearchFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            m_tbFilePath.Text = fSearchFile.FileName
        End If
    End Sub

End Class
