' Holds one display name and e-mail address, filled from an Outlook address entry, Exchange user,
' mail item or recipient, and then written out as two XML elements. Each Read method sets
' AddressSearchResult to a negative step code before each stage. If an exception is caught, the
' property keeps the code of the last stage reached. On success it ends at a positive code for the
' source used: 10, 20 or 21, 30, or 40. All Read methods overwrite the same m_Address and m_Name
' fields, so WriteAsElementsToXmlWriter emits whatever the last read left there.
Imports System
Imports System.Xml


Imports Microsoft
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook


Namespace WelleRex
Public Class COAMailAddressData

#Region "Declarations"
    ''' <summary>
    ''' Schema-qualified MAPI property tag passed to PropertyAccessor.GetProperty for address
    ''' entries and recipients; the returned value is taken as a String through TryCast.
    ''' </summary>
    Private PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"

    Private m_Address As String = ""
    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(value As String)
            m_Address = value
        End Set
    End Property

    Private m_Name As String = ""
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until a Read method runs; negative values record the stage reached, positive values
    ''' the source that gave a non-blank address.
    ''' </summary>
    Private m_AddressSearchResult As Long = 0
    Public Property AddressSearchResult() As Long
        Get
            Return m_AddressSearchResult
        End Get
        Set(value As Long)
            m_AddressSearchResult = value
        End Set
    End Property

#End Region
#Region "Methods"
    ''' <summary>
    ''' Ermittelt die E-Mail Adresse aus der AE vom Type UserType und verarbeitet diese für die Weitergabe.
    ''' </summary>
    ''' <param name="ae">Outlook.AddressEntry</param>
    Public Sub ReadFromAddressEntry(ByVal ae As Outlook.AddressEntry)
        Dim ItemRead As Boolean = False

        Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Start", 32101)

        ' Remains -20 if the property accessor call throws at once; the fallback below then moves
        ' it to -26 or later.
        AddressSearchResult = -20

        Try
            ' TryCast gives Nothing for a non-String value, which the blank check treats like a
            ' missing address, so the ae.Address fallback runs.
            Me.m_Address = TryCast(ae.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Adresse: " & m_Address, 32102)

            AddressSearchResult = -21
            Me.m_Name = ae.Name
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Name: " & m_Name, 32103)

            AddressSearchResult = -22

            If Not String.IsNullOrWhiteSpace(Me.m_Address) Then
                ItemRead = True
                AddressSearchResult = 20
            Else
                AddressSearchResult = -23
            End If
        Catch ex As Exception
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Fehler: " & ex.Message, 1001)

        End Try

        ' Runs when the first block threw or produced a blank address; code 21 instead of 20 marks
        ' that the address came from ae.Address rather than the property tag.
        If ItemRead = False Then
            Try
                AddressSearchResult = -26
                Me.m_Address = ae.Address
                Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Adresse: " & m_Address, 32104)

                AddressSearchResult = -27
                Me.m_Name = ae.Name
                Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Name: " & m_Name, 32105)

                AddressSearchResult = -28
                If Not String.IsNullOrWhiteSpace(Me.m_Address) Then
                    ItemRead = True
                    AddressSearchResult = 21
                Else
                    AddressSearchResult = -29
                End If
            Catch ex As Exception
                Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromAddressEntry Fehler: " & ex.Message, 1002)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ermittelt die E-Mail Adresse aus der EU.
    ''' </summary>
    ''' <param name="eu">Outlook.ExchangeUser</param>
    Public Sub ReadFromExchangeUser(ByVal eu As Outlook.ExchangeUser)

        Try
            ' There is no fallback here: a blank PrimarySmtpAddress ends at -10, and an exception
            ' leaves -11, -12 or -13.
            AddressSearchResult = -11

            Me.m_Address = eu.PrimarySmtpAddress
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromExchangeUser Adresse: " & m_Address, 32202)
            AddressSearchResult = -12
            Me.m_Name = eu.Name

            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromExchangeUser Name: " & m_Name, 32203)
            AddressSearchResult = -13
            If Not String.IsNullOrWhiteSpace(Me.m_Address) Then
                AddressSearchResult = 10
            Else
                AddressSearchResult = -10
            End If
        Catch ex As Exception
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromExchangeUser Fehler: " & ex.Message, 32204)
        End Try

    End Sub

    ''' <summary>
    ''' Ermittelt die E-Mail Adresse aus dem MailItem.
    ''' </summary>
    ''' <param name="mi">Outlook.MailItem</param>
    Public Sub ReadFromMailItem(ByVal mi As Outlook.MailItem)

        Try
            AddressSearchResult = -31

            Me.m_Address = mi.SenderEmailAddress
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromMailItem Adresse: " & m_Address, 32302)
            AddressSearchResult = -32
            Me.m_Name = mi.SenderName
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromMailItem Name: " & m_Name, 32303)
            AddressSearchResult = -33
            If Not String.IsNullOrWhiteSpace(Me.m_Address) Then
                AddressSearchResult = 30
            Else
                AddressSearchResult = -30
            End If

        Catch ex As Exception
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromExchangeUser Fehler: " & ex.Message, 32304)
        End Try

    End Sub

    ''' <summary>
    ''' Ermittelt die E-Mail Adresse aus dem Recipient.
    ''' </summary>
    ''' <param name="er">Outlook.Recipient</param>
    Public Sub ReadFromRecipient(ByVal er As Outlook.Recipient)

        Try
            AddressSearchResult = -41
            ' The inner Try lets a property accessor failure continue into the name-based fallback
            ' instead of ending the whole method at -41.
            Try
                Me.m_Address = TryCast(er.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
            Catch ex As Exception
                Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromRecipient Fehler: " & ex.Message, 1004)
            End Try
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromRecipient Adresse: " & m_Address, 32402)
            AddressSearchResult = -41
            If String.IsNullOrWhiteSpace(Me.m_Address) Then
                ' Only runs when the tag gave nothing usable; the address is parsed out of the
                ' recipient's display name, and an empty string comes back if that name holds no
                ' "@".
                Me.m_Address = GetEmailAddressFromName(er.Name)
                Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromRecipient Adresse: " & m_Address, 32404)
                AddressSearchResult = -42
            End If
            ' The name is assigned after the address, so an exception in GetEmailAddressFromName
            ' leaves m_Name from any earlier read.
            Me.m_Name = er.Name
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromRecipient Name: " & m_Name, 32403)
            AddressSearchResult = -43
            If Not String.IsNullOrWhiteSpace(Me.m_Address) Then
                AddressSearchResult = 40
            Else
                AddressSearchResult = -40
            End If
        Catch ex As Exception
            Call DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailAddressData.ReadFromRecipient Fehler: " & ex.Message, 1003)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the text after the last "&lt;" and before the first following "&gt;", or an empty
    ''' string if that text has no "@". Example "Desk &lt;a@b&gt; ": "&lt;" is at 5, so n becomes
    ''' "a@b&gt; "; "&gt;" is at 3, so n becomes "a@b", which is returned. A name containing "@" but
    ''' no brackets comes back whole.
    ''' </summary>
    Private Function GetEmailAddressFromName(ByVal name As String) As String
        Dim m_emailAddress As String = ""
        Dim n As String = name

        If Not String.IsNullOrEmpty(n) AndAlso n.Contains("@") Then
            Dim sP As Integer = n.IndexOf("<")

            ' The length check stops on a trailing "<", so "a@b<" keeps the "<" and is returned as
            ' "a@b<".
            While (sP >= 0) AndAlso (n.Length > sP + 1)
                n = n.Substring(sP + 1)
                sP = n.IndexOf("<")
            End While
            sP = n.IndexOf(">")

            ' Requiring sP > 0 means a leading ">" ends the loop, so ">a@b" is returned unchanged.
            While sP > 0
                n = n.Substring(0, sP)
                sP = n.IndexOf(">")
            End While
            ' Catches names where "@" sits only outside the brackets, e.g. "a@b <x>" reduces to
            ' "x" and yields an empty result.
            If n.Contains("@") Then
                m_emailAddress = n
            End If
        End If

        Return m_emailAddress
    End Function

    ''' <summary>
    ''' Schreibt die Eigenschaften des Objektes als Elemente in den XMLWriter.
    ''' </summary>
    ''' <param name="Xtw">XmlTextWriter</param>
    Public Sub WriteAsElementsToXmlWriter(ByRef Xtw As XmlTextWriter)
        ' Writes the current field values even when no Read method succeeded; since both fields
        ' start as empty strings, the elements are still emitted, just empty.
        Xtw.WriteElementString("name", Me.m_Name)
        Xtw.WriteElementString("address", Me.m_Address)
    End Sub

#End Region

End Class
End Namespace
