Imports System.Management

''' <summary>
''' A USB device as WMI lists it (Win32_PnPEntity under the USB bus).
''' </summary>
Public Class USBDeviceInfo
    ''' <summary>
    ''' The five values are stored exactly as given. Any of them can be Nothing, because CStr turns
    ''' a missing or null WMI property into Nothing rather than throwing.
    ''' </summary>
    Public Sub New(ByVal deviceID As String, ByVal pnpDeviceID As String, ByVal description As String, ByVal name As String, ByVal caption As String)
        Me.DeviceID = deviceID
        Me.PNPDeviceID = pnpDeviceID
        Me.Description = description
        Me.Name = name
        Me.Caption = caption
    End Sub

    Public ReadOnly Property DeviceID As String
    Public ReadOnly Property PNPDeviceID As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Caption As String

    ''' <summary>
    ''' The USB devices present, or Nothing when they cannot be listed.
    ''' </summary>
    Public Shared Function GetUSBDevices() As List(Of USBDeviceInfo)
        Dim devices As New List(Of USBDeviceInfo)
        Try
            ' The LIKE pattern 'USB%' matches every PnP entity whose PNPDeviceID starts with
            ' "USB". The query does not narrow the results beyond that prefix.
            Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_PnPEntity WHERE PNPDeviceID LIKE 'USB%'")
                ' Using blocks dispose both the searcher and the result collection, which releases
                ' the underlying WMI objects even when an exception interrupts the loop.
                Using collection As ManagementObjectCollection = searcher.Get()
                    For Each device As ManagementBaseObject In collection
                        devices.Add(New USBDeviceInfo(CStr(device.GetPropertyValue("DeviceID")),
                                                      CStr(device.GetPropertyValue("PNPDeviceID")),
                                                      CStr(device.GetPropertyValue("Description")),
                                                      CStr(device.GetPropertyValue("Name")),
                                                      CStr(device.GetPropertyValue("Caption"))))
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, whether in the query or partway through the loop, is traced at error
            ' level. Devices already collected are discarded and Nothing is returned. Callers must
            ' therefore tell Nothing (listing failed) apart from an empty list (no USB devices
            ' found).
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR, "GetUSBDevices " & ex.ToString())
            Return Nothing
        End Try
        Return devices
    End Function
End Class
