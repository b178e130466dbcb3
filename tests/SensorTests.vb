Imports Xunit

Public Class SensorTests

    ''' <summary>
    ''' Port 0 makes checkTEMPer search for the port rather than take one by number; the
    ''' inverted-wiring test passes "T" here and to ReadTEMP.
    ''' </summary>
    Private Shared Function Sensor(Optional IC As String = "R") As TemperatureSensor
        Dim s As New TemperatureSensor
        s.checkTEMPer(0, IC)
        Return s
    End Function

    <Fact>
    Public Sub PortIsSearchedForOrTakenByNumber()
        Setup(port:="COM12")
        Dim s As New TemperatureSensor
        ' Null characters are trimmed from COMname's result before comparing.
        Assert.Equal("COM12", s.COMname().TrimEnd(Chr(0)))
        s.checkTEMPer(0, "R")
        ' 89 at address 88 is Setup's default marker88.
        Assert.Equal(89.0, s.ReadEEPROM(88))
        Dim t As New TemperatureSensor
        ' 12 is taken directly as the port number; address 89 holds the default marker89, 90.
        t.checkTEMPer(12, "R")
        Assert.Equal(90.0, t.ReadEEPROM(89))
    End Sub

    <Fact>
    Public Sub HumiditySensorGivesTemperatureHumidityAndDewPoint()
        Setup(shtTemp:=6500, shtHum:=1000)
        Dim s = Sensor()
        Assert.Equal(25D, s.ReadTEMPsh10())
        Assert.Equal(33.7D, s.ReadHUMsh10())
        Assert.Equal(7.93, CDbl(s.DewPoint()), 2)
    End Sub

    <Fact>
    Public Sub HumidityIsCorrectedByTemperatureAndKeptBetweenTenthAndHundred()
        Setup(shtTemp:=7500, shtHum:=1000)
        Dim s = Sensor()
        s.ReadTEMPsh10()
        Assert.Equal(34.6D, s.ReadHUMsh10())
        ' The same sensor keeps reading after Setup changes the environment, so each read sees new
        ' values: 3400 should clip to 100 and 0 rise to 0.1.
        Setup(shtTemp:=6500, shtHum:=3400)
        Assert.Equal(100D, s.ReadHUMsh10())
        Setup(shtTemp:=6500, shtHum:=0)
        Assert.Equal(0.1D, s.ReadHUMsh10())
    End Sub

    <Fact>
    Public Sub TemperatureSensorReadsDegrees()
        Setup(marker88:=88, temp:=6400)
        Assert.Equal(25.0, Sensor().ReadTEMP("R"))
    End Sub

    <Fact>
    Public Sub TemperatureSensorReadsNegativeValuesAndTheInvertedWiring()
        ' 65536 - 2592 is the 16-bit two's-complement pattern of -2592; here and for 6400 and 6432
        ' the expected degrees equal the raw value divided by 256.
        Setup(marker88:=88, temp:=65536 - 2592)
        Assert.Equal(-10.125, Sensor().ReadTEMP("R"))
        Setup(marker88:=88, temp:=6432, invert:=True)
        Assert.Equal(25.125, Sensor("T").ReadTEMP("T"))
    End Sub

    <Fact>
    Public Sub DeviceTypeIsThreeAndEveryTenthReadChecksIt()
        Setup()
        Dim s = Sensor()
        Assert.Equal(3, s.readType())
        ' All ten reads must give 25, so the check made on the tenth read must not change the
        ' result.
        For i = 1 To 10
            Assert.Equal(25D, s.ReadTEMPsh10())
        Next
    End Sub

    <Fact>
    Public Sub DeviceTypeFollowsTheMarkers()
        Setup(marker88:=88, marker89:=89)
        Assert.Equal(2, Sensor().readType())
        Setup(marker88:=88, marker89:=90)
        Assert.Equal(1, Sensor().readType())
        Setup(marker88:=89, marker89:=89)
        Assert.Equal(0, Sensor().readType())
    End Sub

    <Fact>
    Public Sub EEPROMIsWrittenAndReadButNotAtAddressesUpTo100()
        Setup()
        Dim s = Sensor()
        s.WriteEEPROM(200, 77)
        Assert.Equal(77.0, s.ReadEEPROM(200))
        ' Address 100 is refused, so it keeps the &HFF Setup fills unset bytes with, read back as
        ' 255.
        s.WriteEEPROM(100, 5)
        Assert.Equal(255.0, s.ReadEEPROM(100))
    End Sub

    <Fact>
    Public Sub BusCallsMakeATransfer()
        Setup(shtHum:=1000)
        Dim s = Sensor()
        s.ReadDataIn()
        s.INT_system()
        s.Start_IIC()
        ' Sends &HA0 and register 89, then restarts with &HA1 to read that register back,
        ' expecting the default marker89 value 90.
        s.writeX(&HA0)
        s.ReadACK()
        s.writeX(89)
        s.ReadACK()
        s.Start_IIC()
        s.writeX(&HA1)
        s.ReadACK()
        Assert.Equal(90, s.readX())
        s.TransStart()
        s.writeX(5)
        s.ReadACK()
        Assert.Equal(3, s.readX())
    End Sub

    <Fact>
    Public Sub SerialTextIsReadFromCOM4()
        ' socat links a pseudo-terminal as COM4, writes a line into it and hangs up a second later:
        ' under Mono the empty read that ends the loop comes with that hang-up.
        Dim socat = Process.Start("socat", "PTY,link=COM4,rawer ""SYSTEM:echo 21.5 C; sleep 1""")
        ' Polls up to 40 times at 50 ms, about two seconds, for socat to create the COM4 link,
        ' then waits 300 ms so the echoed line is waiting.
        For i = 1 To 40
            If IO.File.Exists("COM4") Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Threading.Thread.Sleep(300)
        ' The expected text is echo's line with its line feed, then vbCrLf.
        Assert.Equal("21.5 C" & vbLf & vbCrLf, New TemperatureSensor().ReceiveSerialData())
        socat.WaitForExit()
    End Sub
End Class

Public Class HelperTests
    Private ReadOnly s As New TemperatureSensor

    <Fact>
    Public Sub NumbersAreConverted()
        Assert.Equal(10.0, s.Bin2Dec("1010"))
        Assert.Equal("00000101", s.Dec2Bin(5))
        Assert.Equal("0A", s.Hex2bit(10))
        Assert.Equal(31.0, s.HexToBcd("1F"))
    End Sub

    <Fact>
    Public Sub ConversionsOutOfRangeAnswerMinusOne()
        Assert.Equal(-1.0, s.Bin2Dec("1x"))
        Assert.Equal("-1", s.Dec2Bin(256))
        ' A non-hex digit is still expected to give 16, not -1.
        Assert.Equal(16.0, s.HexToBcd("1G"))
    End Sub

    <Fact>
    Public Sub LeapYears()
        ' 2000 is divisible by 400 and so leap; 1900 is divisible by 100 but not 400.
        Assert.True(s.ReadTEMPer(2000))
        Assert.True(s.ReadTEMPer(2024))
        Assert.False(s.ReadTEMPer(1900))
        Assert.False(s.ReadTEMPer(2023))
    End Sub
End Class
