' Holds an order's invoice address, serialized to XML under the root element OrderData.
Namespace WelleRex
<Xml.Serialization.XmlRoot("OrderData")>
<Serializable>
Public Class COAOrderData
    Private _InvoiceAddress As String
    Property InvoiceAddress As String
        Get
            Return _InvoiceAddress
        End Get
        Set(value As String)
            _InvoiceAddress = value
        End Set
    End Property
End Class
End Namespace
