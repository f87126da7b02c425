Option Explicit On

''' <summary>
''' Offset added to a station status code that the master reports with priority (the bit above
''' the 8-bit code), for example a gas-empty stop during a bump test.
''' </summary>
Public Module mdlCradleStatus
    Public Const BRAVANIAStatus_Priority_ADD As Integer = &H100
End Module

Partial Public Class CradleGX6000
    Inherits BaseCradle

#Region "Fast download"
    ''' <summary>True while a download started with StartDownloadFast is running.</summary>
    Public ReadOnly Property isStartDownloadFast() As Boolean
        Get
            Return m_StartDownloadFast_f
        End Get
    End Property

    ''' <summary>
    ''' Starts the fast download of the slaves in the mask (Q0,S,mask,mode); mode 1 clears the
    ''' detector logs after they are stored. 0 on ACK, 1 for any other answer, the send code on
    ''' failure, -9 on an exception.
    ''' </summary>
    Friend Function StartDownloadFast(ByVal Slaves As String, ByVal mode As Integer) As Integer
        Try
            m_StartDownloadFast_f = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr("Q0", "S", Slaves & "," & CStr(mode), Chr(4), RetStr)
            If rtn <> 0 Then Return rtn
            If RetStr.Substring(10, 1) = Chr(6) Then
                m_Slaves = Slaves
                m_CancelDownload = False
                m_StartDownloadFast_f = True
                Return 0
            End If
            Return 1
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the log images of the slots that have a file name, as GetDownloadData does, through
    ''' E0. Returns 0, -8 when the download was cancelled, or the first error.
    ''' </summary>
    Friend Function GetDownloadDataFast(ByVal fileNames() As String) As Integer
        Return ReadLogImages("E0", fileNames, DOWNLOAD_BLOCK)
    End Function

    ''' <summary>
    ''' Ends the fast download of the slaves in the mask (Q0,E,mask). 0 on ACK, 1 for any other
    ''' answer. The fast mode is left in every case.
    ''' </summary>
    Friend Function CancelDownloadFast(ByVal Slaves As String) As Integer
        Try
            m_CancelDownload = True
            m_StartDownloadFast_f = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr("Q0", "E", Slaves, Chr(4), RetStr)
            If rtn <> 0 Then Return rtn
            If RetStr.Substring(10, 1) = Chr(6) Then Return 0
            Return 1
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

End Class
