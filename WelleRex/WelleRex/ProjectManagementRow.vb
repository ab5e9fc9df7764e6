' Holds one project-management row as an integer id plus a string dictionary of its fields. The
' typed properties are views onto that dictionary, so setting Subject writes values("subject") and
' the reverse. String arrays live in the dictionary as text such as ["a","b"], written by
' SetValueStringArray and parsed by GetValueStringArray. values stays Nothing until the first
' setter creates it, and every getter treats that like a missing key.
Imports System.Drawing
Imports Newtonsoft.Json

Namespace WelleRex
Public Class ProjectManagementRow

#Region "Properties"

    Public Property id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property values() As Dictionary(Of String, String)
        Get
            Return _values
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _values = value
        End Set
    End Property
    ''' <summary>
    ''' Ignored by Json.NET because the same text is already serialized inside values under
    ''' "groupId". Subject below is handled the same way.
    ''' </summary>
    <JsonIgnoreAttribute>
    Public Property GroupId() As String
        Get
            Return GetValueString("groupId")
        End Get
        Set(value As String)
            SetValueString("groupId", value)
        End Set
    End Property
    <JsonIgnoreAttribute>
    Public Property Subject() As String
        Get
            Return GetValueString("subject")
        End Get
        Set(value As String)
            SetValueString("subject", value)
        End Set
    End Property

    Public Property User() As String
        Get
            Return GetValueString("user")
        End Get
        Set(value As String)
            SetValueString("user", value)
        End Set
    End Property

    ''' <summary>
    ''' Reads back as Nothing when "sharedWith" was never set. If it was set to Nothing or to an
    ''' empty array, it reads back as an empty array.
    ''' </summary>
    Public Property SharedWith() As String()
        Get
            Return GetValueStringArray("sharedWith")
        End Get
        Set(value As String())
            SetValueStringArray("sharedWith", value)
        End Set
    End Property

    Public Property UserImage() As Bitmap
        Get
            Return _UserImage
        End Get
        Set(value As Bitmap)
            _UserImage = value
        End Set
    End Property


#End Region

#Region "Constructors"
    Public Sub New()
        id = 0
        values = Nothing
        UserImage = Nothing
    End Sub
#End Region

#Region "Members"
    Private _id As Integer
    Private _values As Dictionary(Of String, String)
    Private _UserImage As Bitmap
#End Region

#Region "Methods"

    ''' <summary>
    ''' Prefers the stored subject, even an empty one. With no subject key it falls back to the id,
    ''' so id 42 gives "42".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim retVal As String
        Dim subjectValue As String
        If Not values Is Nothing AndAlso values.TryGetValue("subject", subjectValue) Then
            retVal = subjectValue
        Else
            retVal = id.ToString()
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Returns "" both when the dictionary is missing and when the key is absent, so callers cannot
    ''' tell unset from empty. A key stored as Nothing returns Nothing.
    ''' </summary>
    Private Function GetValueString(key As String) As String
        Dim retVal As String
        If Not values Is Nothing Then
            Dim value As String = ""
            If values.TryGetValue(key, value) Then
                retVal = value
                Return retVal
            End If
        End If
        retVal = ""
        Return retVal
    End Function
    ''' <summary>
    ''' Parses array text by stripping brackets and quotes, e.g. ["a","b"] becomes {"a","b"}.
    ''' Returns Nothing when the key is absent; a stored empty string yields an empty array.
    ''' </summary>
    Private Function GetValueStringArray(key As String) As String()
        Dim retVal As String()
        If Not values Is Nothing Then
            Dim value As String = ""
            If values.TryGetValue(key, value) Then
                If String.IsNullOrEmpty(value) Then
                    retVal = New String() {}
                    Return retVal
                End If
                ' The replacements strip the outer [" and "] and turn each "," separator into a
                ' plain comma, e.g. ["a","b"] → a","b"] → a","b → a,b. Split then cuts at every
                ' comma, so an element that itself contains a comma comes back as two elements.
                value = value.Replace("[""", "")
                value = value.Replace("""]", "")
                value = value.Replace(""",""", ",")
                retVal = value.Split(","c)
                Return retVal
            End If
        End If
        retVal = Nothing
        Return retVal
    End Function
    ''' <summary>
    ''' Creates the dictionary on demand, then overwrites or adds the key, so repeated sets never
    ''' throw for a duplicate key.
    ''' </summary>
    Private Sub SetValueString(key As String, valueSet As String)
        If values Is Nothing Then
            values = New Dictionary(Of String, String)
        End If
        If values.ContainsKey(key) Then
            values(key) = valueSet
        Else
            values.Add(key, valueSet)
        End If
    End Sub
    ''' <summary>
    ''' Quotes each element and joins them with commas without escaping, e.g. {"a","b"} gives
    ''' ["a","b"]. Nothing or an empty array stores "", which the getter reads as an empty array.
    ''' </summary>
    Private Sub SetValueStringArray(key As String, valuesSet As String())
        If values Is Nothing Then
            values = New Dictionary(Of String, String)
        End If
        Dim valueComplete As String = ""
        If Not valuesSet Is Nothing AndAlso valuesSet.Count > 0 Then
            For Each value As String In valuesSet
                If Not String.IsNullOrEmpty(valueComplete) Then
                    valueComplete &= ","
                End If
                valueComplete &= """" & value & """"
            Next
            If Not String.IsNullOrEmpty(valueComplete) Then
                valueComplete = "[" & valueComplete & "]"
            End If
        End If
        If values.ContainsKey(key) Then
            values(key) = valueComplete
        Else
            values.Add(key, valueComplete)
        End If
    End Sub
#End Region

End Class
End Namespace
