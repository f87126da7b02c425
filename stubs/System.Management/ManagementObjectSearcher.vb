' Stand-in for WMI's ManagementObjectSearcher, ManagementObjectCollection and ManagementObject
' (System.Management), which Mono does not implement. It answers only the query GetCommPort makes,
' SELECT * FROM Win32_USBControllerDevice, with one object a device that the FTDI driver has left
' under HKLM\SYSTEM\CurrentControlSet\Enum\FTDIBUS\<device id>\<instance>. "Dependent" holds the
' device's object path as WMI writes it. A device counts as plugged in while the port its
' Device Parameters\PortName names exists (on Linux a device path, or a link such as COM3 in the
' current folder).
Imports System.Collections
Imports System.Collections.Generic
Imports Microsoft.Win32

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly m_Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal properties As Dictionary(Of String, Object))
            For Each p As KeyValuePair(Of String, Object) In properties
                m_Properties(p.Key) = p.Value
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If m_Properties.ContainsKey(propertyName) Then Return m_Properties(propertyName)
                ' An unknown property name throws ArgumentException in this stub, unlike
                ' System.Management, which throws ManagementException.
                Throw New ArgumentException("Not found: " & propertyName)
            End Get
        End Property
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly m_Items As List(Of ManagementObject)

        Friend Sub New(ByVal items As List(Of ManagementObject))
            m_Items = items
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private Const FtdiKey As String = "SYSTEM\CurrentControlSet\Enum\FTDIBUS"
        Private ReadOnly m_Scope As String
        Private ReadOnly m_Query As String

        Public Sub New(ByVal scope As String, ByVal queryString As String)
            m_Scope = scope
            m_Query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim items As New List(Of ManagementObject)
            ' This stub answers only queries that name Win32_USBControllerDevice and throws
            ' NotSupportedException for any other. It also ignores the select list and any WHERE
            ' clause, unlike WMI, which runs the query it is given.
            If m_Query.IndexOf("Win32_USBControllerDevice", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New NotSupportedException("Only Win32_USBControllerDevice is answered: " & m_Query)
            End If
            Using bus As RegistryKey = Registry.LocalMachine.OpenSubKey(FtdiKey)
                If bus Is Nothing Then Return New ManagementObjectCollection(items)
                For Each deviceId As String In bus.GetSubKeyNames()
                    Using device As RegistryKey = bus.OpenSubKey(deviceId)
                        For Each instance As String In device.GetSubKeyNames()
                            If Not IsPresent(device, instance) Then Continue For
                            Dim properties As New Dictionary(Of String, Object)
                            properties("Antecedent") = "\\" & Environment.MachineName & "\" & m_Scope & ":Win32_USBController.DeviceID=""PCI\\USB"""
                            properties("Dependent") = "\\" & Environment.MachineName & "\" & m_Scope & ":Win32_PnPEntity.DeviceID=""FTDIBUS\" & deviceId & "\" & instance & """"
                            items.Add(New ManagementObject(properties))
                        Next
                    End Using
                Next
            End Using
            Return New ManagementObjectCollection(items)
        End Function

        Private Function IsPresent(ByVal device As RegistryKey, ByVal instance As String) As Boolean
            Using params As RegistryKey = device.OpenSubKey(instance & "\Device Parameters")
                If params Is Nothing Then Return False
                Dim port As String = CStr(params.GetValue("PortName", ""))
                Return port <> "" AndAlso IO.File.Exists(port)
            End Using
        End Function
    End Class

End Namespace
