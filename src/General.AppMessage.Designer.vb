Imports System.Globalization
Imports System.Resources

''' <summary>
''' Strongly typed access to the resource General.AppMessage (General.AppMessage.resx), in the
''' shape resgen gives a resource of that name. Only the entries forms bind to directly are here;
''' code reads the rest through g_ClsAppMessage.GetMessage.
''' </summary>
Friend Class General_AppMessage

    Private Shared m_ResourceManager As ResourceManager
    Private Shared m_Culture As CultureInfo

    Private Sub New()
    End Sub

    ''' <summary>The resource manager shared by the properties of this class.</summary>
    Friend Shared ReadOnly Property ResourceManager() As ResourceManager
        Get
            If m_ResourceManager Is Nothing Then
                m_ResourceManager = New ResourceManager("DockingPC2.General.AppMessage", GetType(General_AppMessage).Assembly)
            End If
            Return m_ResourceManager
        End Get
    End Property

    ''' <summary>Culture used for lookups; Nothing means the current UI culture.</summary>
    Friend Shared Property Culture() As CultureInfo
        Get
            Return m_Culture
        End Get
        Set(ByVal value As CultureInfo)
            m_Culture = value
        End Set
    End Property

    ''' <summary>Initial text of the address group box in frmAddressGroup: a sample group.</summary>
    Friend Shared ReadOnly Property Setup16cmb() As String
        Get
            Return ResourceManager.GetString("Setup16cmb", m_Culture)
        End Get
    End Property

End Class
