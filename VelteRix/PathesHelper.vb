''' <summary>
''' ServerPath starts as an empty string, not Nothing, until a caller sets it.
''' </summary>
Public Class PathesHelper
  ''' <summary>
  ''' Pathes to get the right file path, if intialized
  ''' </summary>
  Public ServerPath As String = ""

End Class
