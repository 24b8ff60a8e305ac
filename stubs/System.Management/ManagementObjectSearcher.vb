' Stand-in, off Windows, for WMI as System.Management reaches it: only the members that
' USBDeviceInfo calls. Whatever the query, it lists the USB devices of a sysfs folder
' (TPVPC_USB_DEVICES, default /sys/bus/usb/devices) with the properties of a Win32_PnPEntity:
' DeviceID and PNPDeviceID "USB\VID_xxxx&PID_xxxx\<device>", and Name "<product> (<tty>)".
Imports System.Collections
Imports System.IO

Public Class ManagementBaseObject
    Private ReadOnly _properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal dir As String)
        Dim product As String = Leer(dir, "product", "USB device")
        Dim tty = Directory.GetDirectories(dir, Path.GetFileName(dir) & ":*").
            SelectMany(Function(i) Directory.GetDirectories(i, "tty*")).
            SelectMany(Function(t) If(Path.GetFileName(t) = "tty", Directory.GetDirectories(t), {t})).
            Select(Function(t) Path.GetFileName(t)).FirstOrDefault()
        Dim id As String = String.Format("USB\VID_{0}&PID_{1}\{2}", Leer(dir, "idVendor", "").ToUpperInvariant(), Leer(dir, "idProduct", "").ToUpperInvariant(), Path.GetFileName(dir))
        _properties("DeviceID") = id
        _properties("PNPDeviceID") = id
        _properties("Description") = product
        _properties("Name") = If(tty Is Nothing, product, product & " (" & tty & ")")
        _properties("Caption") = _properties("Name")
    End Sub

    Private Shared Function Leer(ByVal dir As String, ByVal name As String, ByVal def As String) As String
        Dim f As String = Path.Combine(dir, name)
        Return If(File.Exists(f), File.ReadAllText(f).Trim(), def)
    End Function

    ''' <summary>
    ''' An unknown name throws KeyNotFoundException here, whereas System.Management throws
    ''' ManagementException.
    ''' </summary>
    Public Function GetPropertyValue(ByVal propertyName As String) As Object
        Return _properties(propertyName)
    End Function
End Class

Public Class ManagementObjectCollection
    Implements IEnumerable, IDisposable
    Private ReadOnly _items As List(Of ManagementBaseObject)

    Friend Sub New(ByVal items As List(Of ManagementBaseObject))
        _items = items
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function

    ''' <summary>
    ''' Does nothing here, whereas the real collection releases its WMI objects.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class ManagementObjectSearcher
    Implements IDisposable

    Public Sub New(ByVal queryString As String)
    End Sub

    Public Function [Get]() As ManagementObjectCollection
        Dim root As String = Environment.GetEnvironmentVariable("TPVPC_USB_DEVICES")
        If String.IsNullOrEmpty(root) Then root = "/sys/bus/usb/devices"
        Dim devices As New List(Of ManagementBaseObject)
        For Each dir As String In Directory.GetDirectories(root).OrderBy(Function(d) d)
            If File.Exists(Path.Combine(dir, "idVendor")) Then devices.Add(New ManagementBaseObject(dir))
        Next
        Return New ManagementObjectCollection(devices)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
