Namespace DRARODOR.Common.Core.Constants
''' <summary>
''' Gemeinsame Konstanten der DRARODOR-Programme, soweit WelleRex sie nutzt.
''' </summary>
Public Class DRARODORCommonCoreConstants
    ''' <summary>
    ''' Ereignis-Id je Programmteil für WriteLog.
    ''' </summary>
    Public Enum LogType
        Outlook = 3
    End Enum
End Class
End Namespace
