' Stand-in for FTDI's FTD2XX.DLL and the USB-Guider hardware, compiled in place of src/FTD2XX.vb
' where the build is not on Windows. The attached devices are read afresh at each count from the
' environment variable FTD2XX_DEVICES: their descriptions separated by ';', in index order (unset
' or empty: none). Each byte written to an open device sets its eight output pins and is printed
' on standard output.
Module FTD2XX

    Private Const FT_INVALID_HANDLE As Integer = 1
    Private Const FT_DEVICE_NOT_FOUND As Integer = 2

    ''' <summary>
    ''' The eight output pins of each open device, by handle.
    ''' </summary>
    Public ReadOnly OutputPins As New Collections.Generic.Dictionary(Of Integer, Byte)

    Private m_lastHandle As Integer = 0

    Private Function AttachedDevices() As String()
        Dim devices As String = Environment.GetEnvironmentVariable("FTD2XX_DEVICES")
        If String.IsNullOrEmpty(devices) Then Return New String() {}
        Return devices.Split(";"c)
    End Function

    Public Function FT_GetNumberOfDevices(ByRef deviceCount As Integer, ByVal unused As String, ByVal dwFlags As Integer) As Integer
        deviceCount = AttachedDevices().Length
        Return FT_OK
    End Function

    Public Function FT_GetDeviceString(ByVal deviceIndex As Integer, ByRef buffer As String, ByVal dwFlags As Integer) As Integer
        Dim devices As String() = AttachedDevices()
        If deviceIndex < 0 Or deviceIndex >= devices.Length Then Return FT_DEVICE_NOT_FOUND

        Dim text As String
        If (dwFlags And FT_OPEN_BY_DESCRIPTION) <> 0 Then
            text = devices(deviceIndex)
        Else
            text = "UG" & (deviceIndex + 1).ToString("000000")
        End If
        ' Written over the start of the caller's buffer, NUL-terminated; the rest is left as it was.
        buffer = text & vbNullChar & Mid(buffer, text.Length + 2)
        Return FT_OK
    End Function

    Public Function FT_OpenByDescription(ByVal description As String, ByVal dwFlags As Integer, ByRef ftHandle As Integer) As Integer
        If dwFlags <> FT_OPEN_BY_DESCRIPTION Or Array.IndexOf(AttachedDevices(), description) < 0 Then Return FT_DEVICE_NOT_FOUND
        m_lastHandle = m_lastHandle + 1
        ftHandle = m_lastHandle
        OutputPins(ftHandle) = 0
        Return FT_OK
    End Function

    Public Function FT_SetBitMode(ByVal ftHandle As Integer, ByVal ucMask As Byte, ByVal ucEnable As Byte) As Integer
        If Not OutputPins.ContainsKey(ftHandle) Then Return FT_INVALID_HANDLE
        Return FT_OK
    End Function

    Public Function FT_Write_Bytes(ByVal ftHandle As Integer, ByRef lpBuffer As Byte, ByVal dwBytesToWrite As Integer, ByRef lpdwBytesWritten As Integer) As Integer
        If Not OutputPins.ContainsKey(ftHandle) Then Return FT_INVALID_HANDLE
        OutputPins(ftHandle) = lpBuffer
        lpdwBytesWritten = dwBytesToWrite
        Console.WriteLine("USB-Guider outputs: &H" & Hex(lpBuffer).PadLeft(2, "0"c))
        Return FT_OK
    End Function

    Public Function FT_Close(ByVal ftHandle As Integer) As Integer
        If Not OutputPins.Remove(ftHandle) Then Return FT_INVALID_HANDLE
        Return FT_OK
    End Function

End Module
