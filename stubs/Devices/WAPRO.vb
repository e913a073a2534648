' Stand-in for the WAPRO device support that CVolumeInfo.GetDeviceID asks first (a device
' family with its own device-id call; its library is not part of this code). This machine is no
' WAPRO device, so IsWAPRO is False and the device id comes from the CE call (stubs/ce) instead.
Namespace Intersoft.Devices
    Public Class WAPRO
        Public Shared Function IsWAPRO() As Boolean
            Return False
        End Function

        Public Shared Function GetDeviceID() As Integer
            Return 0
        End Function
    End Class
End Namespace
