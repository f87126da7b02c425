Imports System.ComponentModel
Imports DockingPC2.General

''' <summary>
''' Program configuration. The settings are edited on a copy (Setting.Clone) in a property grid;
''' OK copies the shown values back into g_Setting and saves them with WriteSetting. The user
''' rights and the administrator password are shown only to the administrator.
''' </summary>
Public Class frmConfig
    ' Properties of the "Right" region of Setting (category String506).
    Private Shared ReadOnly RIGHT_PROPERTIES() As String = {"CanDeviceSensorChoice", "CanDeviceParameterSetting", _
        "CanDeviceSensorSetting", "CanCalibration", "CanBumpTest", "VisiblePowerEvent", "VisibleSettingChangeEvent"}

    Private m_IsAdmin As Boolean
    Private m_Setting As Setting

    ''' <summary>
    ''' Gives the properties of one Setting except the hidden ones. It is added to the copy shown
    ''' to a user, so the grid leaves out the rights.
    ''' </summary>
    Private Class SettingViewProvider
        Inherits TypeDescriptionProvider
        Private m_Hide() As String

        Sub New(ByVal parent As TypeDescriptionProvider, ByVal hide() As String)
            MyBase.New(parent)
            m_Hide = hide
        End Sub

        Public Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
            Return New SettingView(MyBase.GetTypeDescriptor(objectType, instance), m_Hide)
        End Function
    End Class

    Private Class SettingView
        Inherits CustomTypeDescriptor
        Private m_Hide() As String

        Sub New(ByVal parent As ICustomTypeDescriptor, ByVal hide() As String)
            MyBase.New(parent)
            m_Hide = hide
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return Filter(MyBase.GetProperties())
        End Function

        Public Overrides Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection
            Return Filter(MyBase.GetProperties(attributes))
        End Function

        Private Function Filter(ByVal props As PropertyDescriptorCollection) As PropertyDescriptorCollection
            Dim list As New List(Of PropertyDescriptor)
            For Each pd As PropertyDescriptor In props
                If Array.IndexOf(m_Hide, pd.Name) < 0 Then list.Add(pd)
            Next
            Return New PropertyDescriptorCollection(list.ToArray())
        End Function
    End Class

    Public Sub New(ByVal isAdmin As Boolean)
        InitializeComponent()
        m_IsAdmin = isAdmin
    End Sub

    Private Sub frmConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Font = g_Setting.Font
            m_Setting = g_Setting.Clone()

            If m_IsAdmin Then
                pgdSetting.SelectedObject = m_Setting
                txtPassword.Text = "" & g_Setting.Password
                txtPasswordConfirm.Text = txtPassword.Text
            Else
                TypeDescriptor.AddProvider(New SettingViewProvider(TypeDescriptor.GetProvider(m_Setting), RIGHT_PROPERTIES), m_Setting)
                pgdSetting.SelectedObject = m_Setting
                lblPassword.Visible = False
                txtPassword.Visible = False
                lblPasswordConfirm.Visible = False
                txtPasswordConfirm.Visible = False
                pgdSetting.Height = btnOK.Top - pgdSetting.Top - 10
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If m_IsAdmin AndAlso txtPassword.Text <> txtPasswordConfirm.Text Then
                MessageBox.Show("The password and its confirmation differ.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtPasswordConfirm.Focus()
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            ' Only the values shown in the grid are copied back, so what Clone leaves out
            ' (address groups, adsorbed gases, notices) stays as it is in g_Setting.
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(m_Setting, New Attribute() {BrowsableAttribute.Yes})
            For Each pd As PropertyDescriptor In props
                If pd.IsReadOnly Then Continue For
                If Not m_IsAdmin AndAlso Array.IndexOf(RIGHT_PROPERTIES, pd.Name) >= 0 Then Continue For
                pd.SetValue(g_Setting, pd.GetValue(m_Setting))
            Next
            If m_IsAdmin Then g_Setting.Password = txtPassword.Text

            If g_Setting.WriteSetting() <> 0 Then
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
