Imports System.Xml.Serialization

''' <summary>
''' Ein Erinnerungsdatum. Im XML als Text im Format der aktuellen Kultur, wie die übrigen Daten.
''' </summary>
Public Class EmailReminderDate

#Region "Properties"

    ''' <summary>
    ''' Date.MinValue marks a reminder date that was never set or successfully parsed.
    ''' </summary>
    Private m_reminderDate As Date = Date.MinValue
    <XmlIgnore()> Public Property ReminderDate() As Date
        Get
            Return Me.m_reminderDate
        End Get
        Set(ByVal value As Date)
            Me.m_reminderDate = value
        End Set
    End Property
    <XmlElement("ReminderDate")> Public Property ReminderDateStr() As String
        Get
            ' Written with ToString in the current culture, so the XML text depends on the culture
            ' of the machine that saves it.
            Return Me.m_reminderDate.ToString
        End Get
        Set(ByVal value As String)
            Dim reminderDate As Date
            ' Text that does not parse in the current culture is ignored and the previous value
            ' stays, which for a new instance is Date.MinValue.
            If Date.TryParse(value, reminderDate) Then
                Me.m_reminderDate = reminderDate
            End If
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal reminderDateSet As Date)
        Me.m_reminderDate = reminderDateSet
    End Sub

#End Region

End Class
