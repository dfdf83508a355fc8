''' <summary>
''' The calls of FTDI's D2XX driver, FTD2XX.DLL, that the program makes (D2XX Programmer's Guide).
''' A device handle is held in an Integer.
''' </summary>
Module FTD2XX

    ' FT_ListDevices with FT_LIST_NUMBER_ONLY: deviceCount receives the number of attached devices.
    Public Declare Function FT_GetNumberOfDevices Lib "FTD2XX.DLL" Alias "FT_ListDevices" (ByRef deviceCount As Integer, ByVal unused As String, ByVal dwFlags As Integer) As Integer

    ' FT_ListDevices with FT_LIST_BY_INDEX: the serial number or description of the device at
    ' deviceIndex, NUL-terminated, is written into buffer.
    Public Declare Function FT_GetDeviceString Lib "FTD2XX.DLL" Alias "FT_ListDevices" (ByVal deviceIndex As Integer, ByRef buffer As String, ByVal dwFlags As Integer) As Integer

    Public Declare Function FT_OpenByDescription Lib "FTD2XX.DLL" Alias "FT_OpenEx" (ByVal description As String, ByVal dwFlags As Integer, ByRef ftHandle As Integer) As Integer

    Public Declare Function FT_SetBitMode Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal ucMask As Byte, ByVal ucEnable As Byte) As Integer

    Public Declare Function FT_Write_Bytes Lib "FTD2XX.DLL" Alias "FT_Write" (ByVal ftHandle As Integer, ByRef lpBuffer As Byte, ByVal dwBytesToWrite As Integer, ByRef lpdwBytesWritten As Integer) As Integer

    Public Declare Function FT_Close Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As Integer

End Module
