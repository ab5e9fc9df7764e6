' Extends ProjectManagementRowGroup with a Users sequence of ProjectManagementGroupUser values,
' which is Nothing until assigned.
Namespace WelleRex
Public Class ProjectManagementRowGroupModel
    Inherits WelleRex.ProjectManagementRowGroup

#Region "Properties"

    Public Property Users() As IEnumerable(Of ProjectManagementGroupUser)
#End Region

#Region "Constructors"

#End Region

End Class
End Namespace
