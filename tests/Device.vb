Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Gives the stand-in in stubs/ (loaded by the test command) its port, wiring, sensor values and
''' EEPROM content for one test; every other EEPROM byte is &amp;HFF.
''' </summary>
Module Device
    Sub Setup(Optional port As String = "COM3", Optional marker88 As Byte = 89, Optional marker89 As Byte = 90,
            Optional temp As Integer = 6400, Optional shtTemp As Integer = 6500, Optional shtHum As Integer = 1000,
            Optional invert As Boolean = False)
        Dim mem(255) As Byte
        For i = 0 To 255
            mem(i) = &HFF
        Next
        mem(88) = marker88
        mem(89) = marker89
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, mem)
        Environment.SetEnvironmentVariable("CH341_PORT", port)
        Environment.SetEnvironmentVariable("CH341_EEPROM", file)
        Environment.SetEnvironmentVariable("CH341_TEMP", CStr(temp))
        Environment.SetEnvironmentVariable("CH341_SHT_TEMP", CStr(shtTemp))
        Environment.SetEnvironmentVariable("CH341_SHT_HUM", CStr(shtHum))
        Environment.SetEnvironmentVariable("CH341_INVERT", If(invert, "1", Nothing))
    End Sub
End Module
