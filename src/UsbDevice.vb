''' <summary>
''' What the program keeps of the USB-Guider beside the FTD2XX calls: the D2XX values it passes
''' and compares, the description of the device found, and the helpers of Form1's device loop.
''' </summary>
Module UsbDevice

    Public Const FT_OK As Integer = 0
    Public Const FT_LIST_BY_INDEX As Integer = &H40000000
    Public Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
    Public Const FT_OPEN_BY_DESCRIPTION As Integer = 2

    ''' <summary>
    ''' Description of the device being looked at, read by index and then opened by.
    ''' </summary>
    Public FT_Description As String = ""

    Public Sub Reset_USB_Device()
        FT_Description = ""
    End Sub

    Public Sub Close_USB_Device(ByVal ftHandle As Integer)
        FT_Close(ftHandle)
    End Sub

    Public Sub Sleep(ByVal milliseconds As Integer)
        Threading.Thread.Sleep(milliseconds)
    End Sub

End Module
