' Finds HID devices matching a fixed vendor and product id and wraps each one's information and
' id; FindFirstAsync builds on FindAllAsync. OpenDeviceAsync only tests whether an id can be
' opened read-write and keeps no handle open.
Imports Windows.Devices.Enumeration
Imports Windows.Devices.HumanInterfaceDevice
Imports Windows.Storage
Imports System.Linq

Public Class cls_BlinkStick


    Public Class BlinkStick

        Public Info As DeviceInformation
        Public ID As String


    End Class

    Protected Const VendorId As Integer = &H20A0
    Protected Const ProductId As Integer = &H41E5


    Async Function FindAllAsync() As Task(Of BlinkStick())

        Dim dl As New List(Of BlinkStick)
        ' The selector also filters on HID usage page and usage id, so a device with the right ids
        ' but a different usage is not listed.
        Dim selector = HidDevice.GetDeviceSelector(&HFF00, &H1, VendorId, ProductId)
        Dim devices = Await DeviceInformation.FindAllAsync(selector)
        For Each item In devices
            Dim bs As New BlinkStick
            bs.Info = item
            bs.ID = item.Id
            dl.Add(bs)
        Next

        Return dl.ToArray

    End Function


    Async Function FindFirstAsync() As Task(Of BlinkStick)

        Dim dl As BlinkStick() = Await FindAllAsync()

        ' An empty result gives Nothing rather than an exception, so callers must check for it.
        Return If(dl.Length > 0, dl(0), Nothing)

    End Function

    Private Async Function OpenDeviceAsyncINTERN(DeviceID As String) As Task(Of Boolean)

        Dim device = Await HidDevice.FromIdAsync(DeviceID, FileAccessMode.ReadWrite)
        If device IsNot Nothing Then
            ' The handle is released at once, so True only means the open succeeded.
            device.Dispose()
            Return True
        End If
        Return False
    End Function
    Public Async Function OpenDeviceAsync(DeviceID As String) As Task(Of Boolean)
        Return Await OpenDeviceAsyncINTERN(DeviceID)
    End Function
End Class
