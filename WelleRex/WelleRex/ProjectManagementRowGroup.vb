' Describes a row group with display settings, ownership and timestamps, most of them with
' defaults set at construction. Color turns ColorId into a fixed color: codes C1 to C14 match
' case-insensitively, and anything else yields the default, empty Color. ChangeDate and
' CreationDate both take the local time at which the instance is created.
Imports System.Drawing

Namespace WelleRex
Public Class ProjectManagementRowGroup

#Region "Properties"
    Public Property ScopeId As Integer = 0
    Public Property Name As String
    Public Property Title As String
    Public Property IsBuiltin As Boolean = False
    Public Property Index As Integer = -1
    Public Property ColorId As String
    ''' <summary>
    ''' color from color id
    ''' </summary>
    Public ReadOnly Property Color As Color
        Get
            Dim retVal As Color
            ' UCase lets "c3" match "C3". UCase of Nothing gives "", so a missing ColorId falls
            ' through every case.
            Select Case UCase(ColorId)
                Case "C1"
                    ' Convert.ToInt32 with base 16 reads eight hex digits as a 32-bit pattern.
                    ' When the top byte is FF the result is negative, and FromArgb takes those
                    ' bits with the top byte as alpha.
                    retVal = Color.FromArgb(Convert.ToInt32("FFFF0000", 16))
                Case "C2"
                    retVal = Color.FromArgb(Convert.ToInt32("FF800080", 16))
                Case "C3"
                    retVal = Color.FromArgb(Convert.ToInt32("FF008000", 16))
                Case "C4"
                    retVal = Color.FromArgb(Convert.ToInt32("FF0000FF", 16))
                Case "C5"
                    retVal = Color.FromArgb(Convert.ToInt32("FFFFFF00", 16))
                Case "C6"
                    retVal = Color.FromArgb(Convert.ToInt32("FFE73545", 16))
                Case "C7"
                    retVal = Color.FromArgb(Convert.ToInt32("FFC322F2", 16))
                Case "C8"
                    retVal = Color.FromArgb(Convert.ToInt32("FF429F42", 16))
                Case "C9"
                    retVal = Color.FromArgb(Convert.ToInt32("FFDCD136", 16))
                Case "C10"
                    retVal = Color.FromArgb(Convert.ToInt32("FF93373F", 16))
                Case "C11"
                    retVal = Color.FromArgb(Convert.ToInt32("FF56429F", 16))
                Case "C12"
                    retVal = Color.FromArgb(Convert.ToInt32("FFF39200", 16))
                Case "C13"
                    retVal = Color.FromArgb(Convert.ToInt32("FF5CC3F2", 16))
                Case "C14"
                    retVal = Color.FromArgb(Convert.ToInt32("FFE39AE2", 16))
            End Select
            Return retVal
        End Get
    End Property
    Public Property IsCollapsed As Boolean = False
    Public Property IsVisible As Boolean = True
    Public Property ChangedBy As String
    Public Property ChangeDate As Date = Date.Now
    Public Property CreationDate As Date = Date.Now
    Public Property RowCount As Integer = 0
    Public Property MainUserImage As Bitmap = Nothing
    Public Property ShowImageBorder As Boolean = False
#End Region

End Class
End Namespace
