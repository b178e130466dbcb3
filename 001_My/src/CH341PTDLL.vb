''' <summary>
''' Declarations of the CH341 USB-serial adapter's Windows DLL, CH341PT.DLL.
''' </summary>
Public Module CH341PTDLL

    ''' <summary>
    ''' True when the port named, such as "\\.\COM3", is a CH341 adapter.
    ''' </summary>
    Public Declare Function CH341PtNameIsCH341 Lib "CH341PT.DLL" (ByVal iPortName As String) As Boolean

End Module
