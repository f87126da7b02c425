Imports System.Resources

Namespace General

    ''' <summary>
    ''' Message catalogue. Texts live in the resource General.AppMessage.resx, keyed by ids such as
    ''' "Message000", "String131" or "Certificate01". They may hold $1..$3 and a literal \n, which
    ''' g_ClsStringHandler.FormatMessage fills in. Lookups follow Thread.CurrentUICulture, so the
    ''' certificate texts come out in Portuguese while LogHeader has set the culture to pt-BR.
    ''' </summary>
    Public Class AppMessage

        Private m_ResourceManager As ResourceManager

        Public Sub New()
            m_ResourceManager = New ResourceManager("DockingPC2.General.AppMessage", GetType(AppMessage).Assembly)
        End Sub

        ''' <summary>
        ''' Returns the text for id in the current UI culture. An empty id gives "", and an id with
        ''' no text gives the id itself, so a missing entry shows up on screen instead of a blank.
        ''' </summary>
        Public Function GetMessage(ByVal id As String) As String
            Dim strText As String = Nothing

            If id Is Nothing OrElse id = "" Then Return ""

            Try
                strText = m_ResourceManager.GetString(id)
            Catch ex As MissingManifestResourceException
                strText = Nothing
            End Try

            If strText Is Nothing Then Return id
            Return strText
        End Function

    End Class

End Namespace
