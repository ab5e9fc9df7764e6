' Reads plain-text order mails line by line and turns them into COAOrderItemData entries, plus the
' orderer's e-mail and an invoice-checking address block. All pattern work goes through the shared
' regexes on COAOrderItemData, read by their named groups "artcode" and "quantity".
' ExtractOrderItems treats each line on its own but carries a pending quantity from a line that
' starts with a small number to the codes that follow it. ExtractOrderItemsWelriRen ignores text
' until a table header appears, then builds one item per line that begins with an article code.
' The two address methods each start collecting only after their marker line.
Imports System.Text.RegularExpressions
Imports DevExpress.Utils

Namespace WelleRex
''' <summary>
''' Splits order mail text into lines and picks out article numbers, quantities and, for the
''' WelriRen layout, the orderer's e-mail and the invoice-checking address. Every method first turns
''' CRLF and lone CR into LF, so the line tests work whatever line ending the mail uses.
''' </summary>
Public Class COAOrderDataExtractor

    Public Function ExtractOrderItems(content As String) As List(Of COAOrderItemData)

        Dim result As New List(Of COAOrderItemData)
        content = Replace(content, vbCrLf, vbLf)
        content = Replace(content, vbCr, vbLf)
        Dim lines As String() = content.Split(vbLf)
        Dim orderItemData As COAOrderItemData
        ' Both locals live across loop iterations, so a quantity set on one line can still apply
        ' to article codes found on later lines.
        Dim currentQuantity As Double
        Dim hasPrefix As Boolean
        For Each line As String In lines
            Dim quantityMatches As MatchCollection = COAOrderItemData.QuantityRegex.Matches(line)
            If quantityMatches.Count > 0 Then
                Try
                    Dim groups As GroupCollection = quantityMatches(0).Groups
                    ' A quantity counts as pending only when the line begins with it and it lies
                    ' in 0 to 9. For example, "2 Stück" sets 2, while a leading "12" leaves the
                    ' earlier value unchanged.
                    If line.StartsWith(groups("quantity").Value) Then
                        Dim leadingQuantity As Double = Val(groups("quantity").Value)
                        If leadingQuantity >= 0 And leadingQuantity <= 9 Then
                            currentQuantity = leadingQuantity
                        End If 'data inconsistency handling
                    End If
                Catch ex As Exception
                    currentQuantity = 0
                End Try

            End If
            ' The prefixed pattern takes priority, and the plain pattern is tried only when it
            ' finds nothing; hasPrefix records which one matched, for the quantity rule below.
            Dim matches As MatchCollection = COAOrderItemData.PrefixedArticleCodeRegex.Matches(line)
            If matches.Count = 0 Then
                matches = COAOrderItemData.ArticleCodeRegex.Matches(line)
                hasPrefix = False
            Else
                hasPrefix = True
            End If
            For Each match As Match In matches
                Dim groups As GroupCollection = match.Groups
                orderItemData = New COAOrderItemData
                orderItemData.ArticleNumber = groups("artcode").Value

                If quantityMatches.Count > 0 Then
                    Try
                        Dim quantityGroups As GroupCollection = quantityMatches(0).Groups
                        ' A quantity whose numeric value equals the article number's is taken as
                        ' the code itself rather than an amount. For example, a line holding only
                        ' "4711" leaves Quantity at 0.
                        If Val(quantityGroups("quantity").Value) <> Val(orderItemData.ArticleNumber) Then
                            orderItemData.Quantity = Val(quantityGroups("quantity").Value)
                            ' The line supplied its own quantity, so the carried one is dropped
                            ' and cannot reach later lines.
                            currentQuantity = 0
                        End If 'data inconsistency handling
                    Catch ex As Exception
                        orderItemData.Quantity = 0
                    End Try


                End If
                ' Matches with an empty code group are discarded.
                If Not String.IsNullOrEmpty(orderItemData.ArticleNumber) Then
                    ' With no quantity on its own line, the item falls back to the carried one. A
                    ' prefixed code uses it up, but unprefixed codes leave it in place. For
                    ' example, after a line "3", the unprefixed codes on the next two lines both
                    ' get 3.
                    If orderItemData.Quantity = 0 AndAlso currentQuantity > 0 Then
                        orderItemData.Quantity = currentQuantity
                        If hasPrefix Then
                            currentQuantity = 0
                        End If
                    End If
                    result.Add(orderItemData)
                End If
            Next
        Next

        Return result
    End Function

    Public Function ExtractOrderItemsWelriRen(content As String) As List(Of COAOrderItemData)

        Dim result As New List(Of COAOrderItemData)
        content = Replace(content, vbCrLf, vbLf)
        content = Replace(content, vbCr, vbLf)
        Dim lines As String() = content.Split(vbLf)

        Dim orderItemData As COAOrderItemData
        Dim currentArtCode As String
        Dim inOrderList As Boolean
        Dim quantityMatches As MatchCollection

        ' Writes the whole normalized mail to the log under code 40001 before parsing.
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAOrderDataExtractor.ExtractOrderItemsWelriRen Inhalt:", 40001)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog(content, 40001)


        For Each line As String In lines
            ' inOrderList is never cleared, so once any of these header lines is seen, every
            ' following line is inspected.
            If line.StartsWithInvariantCultureIgnoreCase("Zu liefernde Artikel") _
                                                Or line.StartsWithInvariantCultureIgnoreCase("Menge") _
                            Or line.StartsWithInvariantCultureIgnoreCase("Artikelpreis") _
                            Or line.StartsWithInvariantCultureIgnoreCase("Gesamtsumme") Then
                inOrderList = True
            End If
            ' Lines that contain "<http" after their first character are skipped.
            If inOrderList AndAlso Not line.IndexOfInvariantCultureIgnoreCase("<http") > 0 Then ' die Zeilen im ersten Block enthalten URLs
                Dim matches As MatchCollection = COAOrderItemData.PrefixedArticleCodeRegex.Matches(line)
                If matches.Count = 0 Then
                    matches = COAOrderItemData.ArticleCodeRegex.Matches(line)
                End If
                If matches.Count > 0 Then

                    Try
                        Dim groups As GroupCollection = matches(0).Groups
                        ' Only a line that begins with its article code starts a new item. The
                        ' item still open is stored first, because each item is added only when
                        ' the next one begins.
                        If line.StartsWith(groups("artcode").Value) Then
                            If Not String.IsNullOrEmpty(currentArtCode) And orderItemData IsNot Nothing Then
                                result.Add(orderItemData)
                            End If
                            currentArtCode = groups("artcode").Value
                            orderItemData = New COAOrderItemData
                            ' The stored number has everything up to the first underscore removed,
                            ' while currentArtCode keeps the raw code.
                            orderItemData.ArticleNumber = ProcessArticleCodeWelriRen(currentArtCode)
                        End If 'data inconsistency handling

                    Catch ex As Exception
                        ' Clearing the code stops later quantities from being applied. It also
                        ' keeps the open item from being stored when the next code line arrives.
                        currentArtCode = ""
                    End Try

                End If
                quantityMatches = COAOrderItemData.QuantityRegex.Matches(line)
                ' Any list line may set the open item's quantity, not only the code line, so a
                ' later matching line overwrites an earlier value.
                If Not String.IsNullOrEmpty(currentArtCode) And quantityMatches.Count > 0 Then
                    Try
                        Dim quantityGroups As GroupCollection = quantityMatches(0).Groups
                        If Val(quantityGroups("quantity").Value) <> Val(orderItemData.ArticleNumber) Then
                            orderItemData.Quantity = Val(quantityGroups("quantity").Value)
                        End If 'data inconsistency handling
                    Catch ex As Exception
                        orderItemData.Quantity = 0
                    End Try


                End If
            End If
        Next
        ' letzte Position eintragen
        If Not String.IsNullOrEmpty(currentArtCode) And orderItemData IsNot Nothing Then
            result.Add(orderItemData)
        End If
        Return result
    End Function

    Private Function ProcessArticleCodeWelriRen(artCode As String) As String

        If String.IsNullOrEmpty(artCode) Then Return artCode
        ' Everything up to and including the first underscore is cut off. For example, "AB_123"
        ' gives "123", while "AB_" and "123" come back unchanged.
        Dim pos = artCode.IndexOf("_") ' Prefix entfernen
        If pos = -1 Or pos = artCode.Length - 1 Then Return artCode
        Return artCode.Substring(pos + 1)

    End Function

    Friend Function ExtractEmailAddressWelriRen(content As String) As String

        Dim searchFollows As Boolean
        Dim result As String = ""

        content = Replace(content, vbCrLf, vbLf)
        content = Replace(content, vbCr, vbLf)
        Dim lines As String() = content.Split(vbLf)

        For Each line As String In lines
            ' Only lines after the "Besteller" marker are searched, and the marker line itself is
            ' never scanned.
            If line.StartsWithInvariantCultureIgnoreCase("Besteller") Then
                searchFollows = True
            ElseIf searchFollows Then
                Dim matches As MatchCollection = COAOrderItemData.EmailRegex.Matches(line)
                If matches.Count > 0 Then
                    Try
                        ' The first address found ends the search. If none is found, an empty
                        ' string is returned.
                        result = matches(0).Value
                    Catch ex As Exception
                        Continue For
                    End Try
                    Exit For
                End If
            End If
        Next

        Return result

    End Function

    Friend Function ExtractInvoiceAddressWelriRen(content As String) As String

        Dim searchFollows As Boolean
        Dim counter As Integer
        Dim result As New Text.StringBuilder
        Dim resultString As String

        content = Replace(content, vbCrLf, vbLf)
        content = Replace(content, vbCr, vbLf)
        Dim lines As String() = content.Split(vbLf)


        For Each line As String In lines
            ' Non-blank trimmed lines are collected after the marker until either section heading
            ' below is reached. AppendLine ends each one with Environment.NewLine.
            If line.StartsWithInvariantCultureIgnoreCase("Rechnungsprüfungsadresse") Then
                searchFollows = True
            ElseIf searchFollows Then
                If line.StartsWithInvariantCultureIgnoreCase("Rechnungskostenstelle") _
                        Or (line.StartsWithInvariantCultureIgnoreCase("Zu liefernde Artikel")) Then
                    Exit For
                End If
                If Not String.IsNullOrWhiteSpace(line) Then
                    result.AppendLine(line.Trim)
                    counter = counter + 1
                End If


            End If

        Next
        resultString = result.ToString
        ' Exactly three collected lines means an address without phone or fax lines.
        If counter = 3 Then
            ' eine 3-zeilige Adresse ohne Telefon- oder Faxnummern
            ' einen Zeilenumbruch nach dem Abschnitt GLN einfügen
            Dim glnPosition As Integer = resultString.IndexOfInvariantCultureIgnoreCase("GLN")
            If glnPosition > -1 Then
                ' Every collected line ends in a newline, so searching from the "GLN" hit finds
                ' the end of the line that holds it. Inserting a second newline there puts a blank
                ' line after it. For example, "Firma / GLN 1 / Straße" becomes "Firma / GLN 1 /
                ' (blank) / Straße".
                Dim zeilenumbruchPosition = resultString.IndexOfInvariantCultureIgnoreCase(System.Environment.NewLine, glnPosition)
                If zeilenumbruchPosition > -1 Then
                    resultString = resultString.Insert(zeilenumbruchPosition, System.Environment.NewLine)
                End If
            End If
        End If

        Return resultString

    End Function

End Class
End Namespace
