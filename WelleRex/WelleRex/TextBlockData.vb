' Gathers the details of one letter text block through write-only properties and exposes only
' derived values. DocFilePath joins the path and the file name. Name builds a zero-padded position
' plus the customer name. DataComplete reports whether all seven fields hold non-blank text.
Namespace WelleRex
Public Class TextBlockData
    Private m_letterNo As String = ""
    Private m_letterTextBlockPosition As String = ""
    Private m_nameOfLetter As String = ""
    Private m_letterName As String = ""
    Private m_letterPath As String = ""
    Private m_letterNameDoc As String = ""
    Private m_customerName1 As String = ""

    ''' <summary>
    ''' LetterNo, NameOfLetter and LetterName are only read by DataComplete.
    ''' </summary>
    Public WriteOnly Property LetterNo() As String
        Set(value As String)
            m_letterNo = value
        End Set
    End Property

    Public WriteOnly Property LetterTextBlockPosition() As String
        Set(value As String)
            m_letterTextBlockPosition = value
        End Set
    End Property

    Public WriteOnly Property NameOfLetter() As String
        Set(value As String)
            m_nameOfLetter = value
        End Set
    End Property

    Public WriteOnly Property LetterName() As String
        Set(value As String)
            m_letterName = value
        End Set
    End Property

    Public WriteOnly Property LetterPath() As String
        Set(value As String)
            m_letterPath = value
        End Set
    End Property

    Public WriteOnly Property LetterNameDoc() As String
        Set(value As String)
            m_letterNameDoc = value
        End Set
    End Property

    Public WriteOnly Property CustomerName1() As String
        Set(value As String)
            m_customerName1 = value
        End Set
    End Property

    ''' <summary>
    ''' Plain concatenation with no separator added, so LetterPath must end with one, e.g.
    ''' "C:\Letters\" and "a.doc" give "C:\Letters\a.doc".
    ''' </summary>
    Public ReadOnly Property DocFilePath() As String
        Get
            Return m_letterPath & m_letterNameDoc
        End Get
    End Property

    ''' <summary>
    ''' Left-pads the position with zeros to at least three characters, e.g. "7" and "Name1" give
    ''' "007_Name1", while "1234" stays unchanged.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Dim retVal As String = m_letterTextBlockPosition
            Do While Len(retVal) < 3
                retVal = "0" & retVal
            Loop
            retVal = retVal & "_" & m_customerName1
            Return retVal
        End Get
    End Property

    Public Function DataComplete() As Boolean
        Dim retVal As Boolean
        retVal = False
        ' Whitespace-only text counts as missing. And evaluates every check rather than stopping
        ' at the first failure.
        If Not String.IsNullOrWhiteSpace(Me.m_letterNo) And Not String.IsNullOrWhiteSpace(Me.m_letterTextBlockPosition) And Not String.IsNullOrWhiteSpace(Me.m_nameOfLetter) And Not String.IsNullOrWhiteSpace(Me.m_letterName) And Not String.IsNullOrWhiteSpace(Me.m_letterPath) And Not String.IsNullOrWhiteSpace(Me.m_letterNameDoc) And Not String.IsNullOrWhiteSpace(Me.m_customerName1) Then
            retVal = True
        End If
        Return retVal
    End Function

End Class
End Namespace
