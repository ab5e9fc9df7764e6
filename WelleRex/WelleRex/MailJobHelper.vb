' Holds one project-wide COAMailJobHandler reference, which is Nothing until some code assigns it.
Namespace WelleRex
Public Module MailJobHelper
    Public MailJobHandler As COAMailJobHandler
End Module
End Namespace
