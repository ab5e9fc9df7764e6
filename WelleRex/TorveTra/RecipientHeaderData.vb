' Pairs a column header with its column index, the index kept as a string rather than a number;
' both start empty.
Namespace TorveTra
Public Class RecipientHeaderData

    Private m_ColumnHeader As String = ""
    Private m_ColumnIndex As String = ""

    Property ColumnHeader() As String
        Get
            Return m_ColumnHeader
        End Get
        Set(ByVal newColumnHeader As String)
            m_ColumnHeader = newColumnHeader
        End Set
    End Property

    Property ColumnIndex() As String
        Get
            Return m_ColumnIndex
        End Get
        Set(ByVal newColumnIndex As String)
            m_ColumnIndex = newColumnIndex
        End Set
    End Property

End Class
End Namespace
