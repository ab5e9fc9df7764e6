' Holds one column header paired with one cell value as plain strings, both empty until set, with
' no logic on either.
Namespace TorveTra
Public Class NewsletterCustomerData

    Private m_ColumnHeader As String = ""
    Private m_ColumnValue As String = ""

    Property ColumnHeader() As String
        Get
            Return m_ColumnHeader
        End Get
        Set(ByVal newColumnHeader As String)
            m_ColumnHeader = newColumnHeader
        End Set
    End Property

    Property ColumnValue() As String
        Get
            Return m_ColumnValue
        End Get
        Set(ByVal newColumnValue As String)
            m_ColumnValue = newColumnValue
        End Set
    End Property

End Class
End Namespace
