' Drives sensors by bit-banging a two-wire serial bus over the serial port's modem-control lines.
' DTR carries the clock, RTS the outgoing data and CTS the data read back, and the shared
' SensorType decides whether each level is inverted ("T") or not ("R"). Start_IIC, Stop_IIC,
' PulseClock, writeX and ReadDataIn are the primitives. ReadEE, ReadEEPROM and WriteEEPROM build
' byte transfers on them with control bytes &HA0/&HA1, ReadTEMP reads a 16-bit word from device
' address 1001111, and ReadSHT sends 8-bit measurement commands and collects two data bytes.
' checkTEMPer should name the port before any transaction. ReadTEMPsh10, ReadHUMsh10 and DewPoint
' must run in that order, because each stores xtemp or rh_true for the next.
Imports System.IO.Ports
Imports CH341PTDLL


Public Class TemperatureSensor

    ''' <summary>
    ''' sp is the port this instance drives; its DTR, RTS and CTS lines form the bus, and each
    ''' transaction method opens it and closes it again at the end.
    ''' </summary>
    Dim sp As New SerialPort
    ''' <summary>
    ''' Shared by all instances, so setting it in checkTEMPer or ReadTEMP changes the polarity every
    ''' instance uses; values other than "T" or "R" make SetClock and SDout do nothing and
    ''' ReadDataIn return 0.
    ''' </summary>
    Public Shared SensorType As String
    ''' <summary>
    ''' Stays 0 until ReadTEMP has sent its one-time WriteP1P0 setup for this instance, then becomes
    ''' 1.
    ''' </summary>
    Public intSensor As Byte = 0


    ''' <summary>
    ''' With And binding tighter than Or, this returns True exactly when Y is a leap year: Y=8 gives
    ''' True, Y=100 gives False (divisible by 100 but not 400) and Y=400 gives True; the second
    ''' clause adds no case beyond the first.
    ''' </summary>
    Public Function ReadTEMPer(ByVal Y As Integer) As Boolean
        If Y Mod 4 = 0 And ((Y Mod 100) <> 0 Or Y Mod 400 = 0) Or Y Mod 4 = 0 And Y Mod 100 = 0 And Y Mod 400 = 0 Then
            ReadTEMPer = True
        Else
            ReadTEMPer = False
        End If

    End Function

    ''' <summary>
    ''' Records IC as the shared line polarity and picks the port: comX 0 auto-detects through
    ''' COMname, and any other value builds the name directly, e.g. comX=3 gives "com3".
    ''' </summary>
    Public Sub checkTEMPer(ByVal comX As Byte, ByVal IC As String)
        SensorType = IC

        If comX = 0 Then
            If COMname() <> "" Then
                sp.PortName = COMname()
            Else
                ' When detection finds nothing, PortName keeps its previous value, so later opens
                ' still target that port.
                MsgBox("没有找到温度计 Device error")
            End If
        Else
            sp.PortName = "com" & comX
        End If



    End Sub


#Region "Transfer Sub"
    Public Shared Obj As Byte
    Public Shared ListNo As Long
    Public Shared Temp_Buffer As Double
    Public Shared Temp_UnitCF As String
    Public Shared MaxMin As Byte
    ''' <summary>
    ''' Chooses the language of the acknowledge warnings: "Z" for Chinese, "E" for English; any
    ''' other value shows none.
    ''' </summary>
    Public Shared zhongEng As String

    Public Shared Read_flag As Byte

    ''' <summary>
    ''' Start pattern for ReadSHT: data falls while the clock is high, the clock drops and rises
    ''' once, then data rises while the clock is high, ending with the clock low so the command bits
    ''' can follow.
    ''' </summary>
    Public Sub TransStart()
        SDout(1)
        SetClock(0)
        Delay(1)
        SetClock(1)
        Delay(1)
        SDout(0)
        Delay(1)
        SetClock(0)
        Delay(1)
        SetClock(1)
        Delay(1)
        SDout(1)
        Delay(1)
        SetClock(0)
    End Sub
#End Region
    ''' <summary>
    ''' Counts ReadSHT calls; every tenth call resets it and checks the device type.
    ''' </summary>
    Public ReadNo As Double
    ''' <summary>
    ''' Sends an 8-bit command, waits for the device to pull data low, then clocks in two bytes MSB
    ''' first and returns the raw count. "T" sends 00000011 and keeps the low 14 bits; "H" sends
    ''' 00000101 and keeps the low 12 bits; any other TH sends only four zero bits and returns 0,
    ''' because BinH and BinL stay empty.
    ''' </summary>
    Public Function ReadSHT(ByVal TH As String) As Double
        Dim DL As Double, DH As Double, Addstr As String
        Dim BinH As String, BinL As String
        BinL = "" : BinH = ""

        ReadNo += 1
        ' readType must return 3 (EEPROM bytes 88 and 89 holding 89 and 90); otherwise a warning
        ' shows and the read goes on.
        If ReadNo = 10 Then
            ReadNo = 0
            If readType() <> 3 Then MsgBox("the data maybe error !")
        End If


        If sp.IsOpen = False Then sp.Open()
        Delay(1)
        TransStart()
        SDout(0)
        Call PulseClock()
        SDout(0)
        Call PulseClock()
        SDout(0)
        Call PulseClock()
        SDout(0)
        Call PulseClock()
        If TH = "T" Then
            SDout(0)
            Call PulseClock()
            SDout(0)
            Call PulseClock()
            SDout(1)
            Call PulseClock()
            SDout(1)
            Call PulseClock()
        End If
        If TH = "H" Then
            SDout(0)
            Call PulseClock()
            SDout(1)
            Call PulseClock()
            SDout(0)
            Call PulseClock()
            SDout(1)
            Call PulseClock()
        End If
        ' Releases data and clocks once more for the device's acknowledge, which is not checked.
        SDout(1)
        SetClock(1)
        SetClock(0)

        Dim i As Integer
        ' Polls until the device pulls data low to end the measurement, giving up after 1000
        ' passes; the bits are read either way.
        Do While ReadDataIn() = 1 And i < 1000
            Delay(1)
            i += 1
        Loop

        If ReadDataIn() = 1 Then
        End If
        SDout(1)
        SetClock(1)
        ' First byte: eight bits, MSB first, each sampled before its clock pulse.
        Addstr = ReadDataIn()
        Call PulseClock()

        Addstr = Addstr & ReadDataIn()    '1
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()

        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()    ' 1
        Call PulseClock()

        ' Master acknowledge: data is held low for one clock pulse so that the device sends the
        ' second byte.
        SDout(0)
        SetClock(1)
        Delay(1)
        SetClock(0)
        SDout(1)
        SetClock(1)
        Addstr = Addstr & ReadDataIn()   '2
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()
        Addstr = Addstr & ReadDataIn()
        Call PulseClock()

        ' Eighth bit of the second byte, followed by one clock with data high before the stop
        ' condition.
        Addstr = Addstr & ReadDataIn()  '2
        SDout(1)
        SetClock(1)
        Delay(1)
        SetClock(0)
        SDout(1)

        Call Stop_IIC()
        sp.Close()

        ' Addstr holds 16 bits. For "T", 0001100100000000 gives BinH 011001 (25) and BinL
        ' 00000000, so the result is 25*256+0 = 6400.
        Dim ss As String
        If TH = "T" Then
            ss = Right(Addstr, 14)
            BinH = Left(ss, 6)
            BinL = Right(ss, 8)
        End If
        If TH = "H" Then
            ss = Right(Addstr, 12)
            BinH = Left(ss, 4)
            BinL = Right(ss, 8)
        End If

        DH = Bin2Dec(BinH)
        DL = Bin2Dec(BinL)
        ReadSHT = DH * 256 + DL
    End Function


#Region " TEMPERTURE"

    ''' <summary>
    ''' Converts the 14-bit count as count*0.01-40 (6400 gives 24.00) and keeps it in xtemp for
    ''' ReadHUMsh10 and DewPoint.
    ''' </summary>
    Public Function ReadTEMPsh10() As Decimal
        xtemp = ReadSHT("T") * 0.01 - 40
        ReadTEMPsh10 = xtemp
    End Function
    ''' <summary>
    ''' Results of the last temperature and humidity reads; ReadHUMsh10 uses xtemp and DewPoint uses
    ''' both, so they must be refreshed in that order.
    ''' </summary>
    Public xtemp, rh_true As Decimal
    ''' <summary>
    ''' Linearises the 12-bit humidity count with a quadratic, then adds a correction proportional
    ''' to xtemp-25. At count 1500 and xtemp 25: -0.0000028*1500^2 + 0.0405*1500 - 4 = 50.45, and
    ''' the correction is 0.
    ''' </summary>
    Public Function ReadHUMsh10() As Decimal

        Dim c1, c2 As Decimal, c3 As Object, t1, t2, rh_lin As Decimal
        c1 = -4
        c2 = 0.0405
        c3 = -0.0000028

        Dim rh As Integer
        ' ReadSHT returns a Double; assigning it to the Integer rh rounds it, which is exact for
        ' whole counts.
        rh = ReadSHT("H")

        rh_lin = c3 * rh * rh + c2 * rh + c1
        t1 = 0.01
        t2 = 0.00008
        rh_true = (xtemp - 25) * (t1 + t2 * rh) + rh_lin

        ' Clamped to 0.1..100; the 0.1 floor keeps Math.Log10 in DewPoint finite.
        If rh_true > 100 Then rh_true = 100
        If rh_true < 0.1 Then rh_true = 0.1
        ReadHUMsh10 = rh_true
    End Function

#End Region

    ''' <summary>
    ''' Uses the stored xtemp and rh_true: ln_Es adds log10(RH)-2 to the 7.5/237.3 temperature term,
    ''' and Dwp inverts that term (8.16077 is 0.66077+7.5). At t=25 and RH=50: ln_Es =
    ''' 0.66077+0.71483-0.30103 = 1.07457, so Dwp = 0.4138*237.3/7.0862 ≈ 13.9.
    ''' </summary>
    Public Function DewPoint() As Decimal
        Dim t, Dwp, Es, ln_Es As Decimal
        ' January 5th, 2010 corrected
        Es = rh_true
        t = xtemp

        ln_Es = 0.66077 + 7.5 * t / (237.3 + t) + (Math.Log10(Es) - 2)
        Dwp = (ln_Es - 0.66077) * 237.3 / (8.16077 - ln_Es)

        DewPoint = Dwp ''------------  Tn = 237.3°C

    End Function

    ''' <summary>
    ''' Classifies the device by EEPROM bytes 88 and 89: 1 if byte 88 holds 88, 2 if byte 89 also
    ''' holds 89, 3 if they hold 89 and 90, otherwise 0. And does not short-circuit, so this makes
    ''' five full ReadEE transactions.
    ''' </summary>
    Public Function readType()
        readType = 0
        If ReadEE(88) = 88 Then readType = 1
        If ReadEE(88) = 88 And ReadEE(89) = 89 Then readType = 2
        If ReadEE(88) = 89 And ReadEE(89) = 90 Then readType = 3

    End Function


    '1--------ReadEE
    Public Function ReadEE(ByVal EEadd As Byte) As Double
        ' Random read: start, control byte &HA0, the address, a repeated start, &HA1, then eight
        ' bits MSB first and a stop. Acknowledge bits go into ACKZ but are not acted on.
        If sp.IsOpen = False Then sp.Open()
        Call Start_IIC()
        Call writeX(&HA0)
        Call Delay(20)
        Dim ACKZ As Byte
        ACKZ = ReadDataIn()
        Call PulseClock()
        Call writeX(EEadd)
        Call Delay(20)
        ACKZ = ReadDataIn()
        Call PulseClock()
        Call Start_IIC()
        Call writeX(&HA1)
        Call Delay(20)
        ACKZ = ReadDataIn()
        Call PulseClock()

        Dim strADl As String
        strADl = ReadDataIn() '0
        Call PulseClock()
        strADl = strADl & ReadDataIn() '1
        Call PulseClock()
        strADl = strADl & ReadDataIn() '2
        Call PulseClock()
        strADl = strADl & ReadDataIn() '3
        Call PulseClock()
        strADl = strADl & ReadDataIn() '4
        Call PulseClock()
        strADl = strADl & ReadDataIn() '5
        Call PulseClock()
        strADl = strADl & ReadDataIn() '6
        Call PulseClock()
        strADl = strADl & ReadDataIn() '7
        Call PulseClock()

        ' The byte is built MSB first, e.g. 01011000 gives 88.
        ReadEE = Bin2Dec(strADl)
        Call Stop_IIC()
        sp.Close()
    End Function
#Region " sclk sdout sdin"
    ''' <summary>
    ''' Puts the logical clock level on DTR: "T" drives DTR opposite to ad01, "R" drives it equal;
    ''' an ad01 other than 0 or 1 changes nothing.
    ''' </summary>
    Public Sub SetClock(ByVal ad01 As Byte)
        If SensorType = "T" Then
            If ad01 = 0 Then sp.DtrEnable = True
            If ad01 = 1 Then sp.DtrEnable = False
        End If
        If SensorType = "R" Then
            If ad01 = 0 Then sp.DtrEnable = False
            If ad01 = 1 Then sp.DtrEnable = True
        End If
    End Sub
    ''' <summary>
    ''' Same mapping as SetClock, on RTS for the data line.
    ''' </summary>
    Public Sub SDout(ByVal ad01 As Byte)
        If SensorType = "T" Then
            If ad01 = 0 Then sp.RtsEnable = True
            If ad01 = 1 Then sp.RtsEnable = False
        End If
        If SensorType = "R" Then
            If ad01 = 0 Then sp.RtsEnable = False
            If ad01 = 1 Then sp.RtsEnable = True
        End If
    End Sub
    ''' <summary>
    ''' Drives data high first so the device can pull the line low, waits, then samples CTS; "T"
    ''' inverts the reading, "R" does not, and any other SensorType returns 0.
    ''' </summary>
    Public Function ReadDataIn() As Byte
        If sp.IsOpen = False Then sp.Open()
        Call SDout(1)
        Call Delay(50)
        Call Delay(50)
        Dim ad01 As Boolean
        Dim AD02 As Byte
        ad01 = sp.CtsHolding
        If SensorType = "T" Then
            If ad01 = False Then AD02 = 1
            If ad01 = True Then AD02 = 0

        End If
        If SensorType = "R" Then
            If ad01 = False Then AD02 = 0
            If ad01 = True Then AD02 = 1
        End If
        ReadDataIn = AD02
    End Function
#End Region

    ''' <summary>
    ''' Returns the lines to idle before a transaction: a data low-high while the clock is high
    ''' (start, then stop), one clock cycle, and the clock left high.
    ''' </summary>
    Public Sub INT_system()
        Call Delay(50)
        Call SetClock(1)        ' SCLK = 1
        Call SDout(1)       ' DDIO = 1       ' idle state on I2C-bus
        Call SDout(1)       ' DDIO = 1
        Call SDout(0)       ' DDIO = 0       ' start bit on I2C-bus
        Call SDout(1)       ' DDIO = 1
        Call SetClock(1)        ' SCLK = 1
        Call SetClock(0)
        Call SetClock(1)        ' SCLK = 1
        Call Delay(100)     '           ' wait to make sure

    End Sub

    ''' <summary>
    ''' Checks that EEPROM byte &amp;H58 holds &amp;H58, then reads a 16-bit word from address
    ''' 1001111 and returns its top 11 bits at 0.125 degrees per step, or 0 if the check fails.
    ''' </summary>
    Public Function ReadTEMP(ByVal strX As String) As Double
        SensorType = strX

        ' On the first call for this instance, sends pointer bits 01 with byte 01100000, then
        ' pointer bits 00 with a zero byte; intSensor stops this from repeating.
        If intSensor = 0 Then
            WriteP1P0(1, "0110000")
            WriteP1P0(0, "00000000")
            intSensor = 1
        End If

        Dim j As Byte, ACKZ As Byte, Data1 As Double, Data2 As Double, DataA As Double, TempV As Double, strData As String

        ' Up to 101 tries; a match sets j to 100 so that Next ends the loop. If the 101st try
        ' fails, the message shows and control jumps to exitbb, which returns 0.
        For j = 0 To 100
            If ReadEEPROM(&H58) = &H58 Then             '----------read eeprom
                j = 100

            Else      ''如果读出来的特征数据不对
                If j = 100 Then
                    MsgBox("TEMPer Type err")
                    GoTo exitbb
                End If
            End If
        Next


        ' ReadEEPROM has already closed the port, so it must be reopened here.
        sp.Open()
        Call INT_system()


        ' Start Condition
        Call Start_IIC()
        ' Address byte 10011111, sent MSB first: address 1001111 with the read bit set.
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SDout(0)        ' DDIO = 0
        Call PulseClock()
        Call SDout(0)        ' DDIO = 0
        Call PulseClock()
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SDout(1)        ' DDIO = 1
        Call PulseClock()
        Call SetClock(1)
        ' --------------------------
        ACKZ = ReadDataIn()
        Call PulseClock()
        If zhongEng = "Z" Then
            If ACKZ = 1 Then MsgBox("TEMP无应答")
        End If
        If zhongEng = "E" Then
            If ACKZ = 1 Then MsgBox("NO response")
        End If
        strData = ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()  '3-
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()  '8-
        Call PulseClock()

        ' Clocks the acknowledge slot after the first byte, with data released by ReadDataIn.
        ACKZ = ReadDataIn()
        Call Delay(&H1F4)
        Call PulseClock()

        strData = strData & ReadDataIn() '9
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()
        Call PulseClock()
        strData = strData & ReadDataIn()  '16

        Call SetClock(0)
        Call Delay(50)
        Dim sz As String
        ' The first bit is the sign of an 11-bit two's-complement value.
        sz = Left(strData, 1)        '------------------符号位st-011

        Dim BinL As String, BinH As String

        ' The top 11 bits split as 3 + 8. Positive: 00011001000 gives 0*256+200 = 200, which is
        ' 25.0. Negative: 11111111000 gives 7*256+248 = 2040, which is -(2048-2040)*0.125 = -1.0.
        BinL = Left(strData, 11)
        BinH = Left(BinL, 3)
        BinL = Right(BinL, 8)

        Data1 = Bin2Dec(BinH)
        Data2 = Bin2Dec(BinL)

        DataA = Data1 * 256 + Data2

        If sz = "0" Then
            TempV = DataA * 0.125
        End If
        If sz = "1" Then
            TempV = (2048 - DataA) * 0.125
            TempV = -TempV
        End If
        Call SDout(0)
        Call PulseClock()
' Shared exit for the normal path and the failed type check; on the latter TempV is still 0.
exitbb:
        Call Stop_IIC()
        sp.Close()
        ReadTEMP = TempV
    End Function

    '2--------ReadEEPROM
    Public Function ReadEEPROM(ByVal EEadd As Byte) As Double
        ' Like ReadEE, but it resets the lines with INT_system, uses shorter waits and reports
        ' missing acknowledges through ReadACK. It opens without checking IsOpen, so the port must
        ' be closed on entry.
        sp.Open()
        Call INT_system()


        Call Start_IIC()
        Call writeX(&HA0)
        Call Delay(10)
        ReadACK()
        Call writeX(EEadd)
        Call Delay(10)
        ReadACK()
        Call Start_IIC()
        Call writeX(&HA1)
        Call Delay(10)
        ReadACK()

        Dim strADl As String
        strADl = ReadDataIn() '0
        Call PulseClock()
        strADl = strADl & ReadDataIn() '1
        Call PulseClock()
        strADl = strADl & ReadDataIn() '2
        Call PulseClock()
        strADl = strADl & ReadDataIn() '3
        Call PulseClock()
        strADl = strADl & ReadDataIn() '4
        Call PulseClock()
        strADl = strADl & ReadDataIn() '5
        Call PulseClock()
        strADl = strADl & ReadDataIn() '6
        Call PulseClock()
        strADl = strADl & ReadDataIn() '7
        Call PulseClock()
        ReadEEPROM = Bin2Dec(strADl)
        Call Stop_IIC()
        sp.Close()
    End Function

    '3--------WriteEEPROM
    Public Sub WriteEEPROM(ByVal EEadd As Integer, ByVal EEdata As Byte)
        ' Only addresses above 100 are written, so bytes 88 and 89 used by readType cannot change
        ' here; an EEadd above 255 fails when narrowed to writeX's Byte parameter.
        If EEadd > 100 Then
            sp.Open()
            Call INT_system()

            Call Start_IIC()
            Call writeX(&HA0)
            Call SetClock(1)
            ReadACK()
            Call writeX(EEadd)
            ReadACK()

            Call writeX(EEdata)

            ReadACK()
            Call Stop_IIC()
            sp.Close()
        End If
    End Sub

    '4--------writeX
    Public Sub writeX(ByVal data As Byte)
        Dim strbb As String
        ' Dec2Bin pads to eight characters, so bits go out MSB first: &HA0 is 10100000, sent as
        ' 1,0,1,0,0,0,0,0.
        strbb = Dec2Bin(data)

        For AD0204 As Byte = 0 To 7
            Dim str01 As String
            Dim AD02 As Byte
            ' Left followed by Right picks the character at position AD0204+1.
            str01 = Left(strbb, AD0204 + 1)
            str01 = Right(str01, 1)
            AD02 = Convert.ToByte(str01)
            Call SDout(AD02)
            Call PulseClock()
        Next
    End Sub

    '5.ReadSC
    Public Function readX() As Byte
        ' Reads eight bits MSB first without driving an acknowledge, then ends the transaction
        ' with a stop.
        Dim str01 As String
        str01 = ReadDataIn() '0
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '1
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '2
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '3
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '4
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '5
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '6
        Call PulseClock()
        str01 = str01 & ReadDataIn()  '7
        Call PulseClock()   '8
        Call Stop_IIC()
        readX = Bin2Dec(str01)
    End Function

    Public Sub ReadACK()
        ' Releases data and samples the acknowledge slot; 1 means the device did not pull the line
        ' low, which only raises a warning while the caller carries on.
        Dim ACKZ As Byte
        ACKZ = ReadDataIn()
        Call PulseClock()
        If zhongEng = "Z" Then
            If ACKZ = 1 Then MsgBox("ACK无应答")
        End If
        If zhongEng = "E" Then
            If ACKZ = 1 Then MsgBox("data NO response")
        End If
    End Sub
    Public Sub Start_IIC()
        ' Start Condition
        Call SDout(1)       ' DDIO = 1
        ' Start condition: data falls while the clock is high, then the clock drops so the first
        ' bit can be set up.
        Call Delay(4)
        Call SetClock(1)        ' SCLK = 1
        Call Delay(40)
        Call SDout(0)       ' DDIO = 0
        Call Delay(30)
        Call SetClock(0)
    End Sub

    '7.PulseClock
    Public Sub PulseClock()
        ' One high-then-low clock cycle; the data bit must already be set, and the clock is left
        ' low.
        Call Delay(10)
        Call SetClock(1)
        Call Delay(20)
        Call SetClock(0)
        Call Delay(20)
    End Sub

    Public Sub Stop_IIC()
        ' Stop Condition
        Call SDout(0)       ' DDIO = 0
        Call Delay(100)
        Call SetClock(1)        ' SCLK = 1
        Call Delay(100)
        Call SDout(1)       ' DDIO = 1
        Call Delay(100)
    End Sub
    Public Sub Delay(ByVal x As Integer)
        ' Timing comes from a fixed 51-pass loop; x is reset before use, so every call waits the
        ' same whatever the caller passes.
        x = 0
        Dim j As Double
        For x = 0 To 50
            j = j
        Next
    End Sub

    ''' <summary>
    ''' Walks left to right, weighting each digit by 2 to the power of the characters after it:
    ''' "1011" gives 8+0+2+1 = 11. Empty input counts as "0"; a character CInt cannot convert jumps
    ''' to exit01 and returns -1.
    ''' </summary>
    Public Function Bin2Dec(ByVal strBin As String) As Double
        On Error GoTo exit01
        Dim i As Double, lLen As Double, Dec As Double
        Dec = 0
        If strBin = "" Then strBin = "0"
        lLen = Len(strBin)
        For i = 1 To lLen
            Dec = Dec + CInt(Left(strBin, 1)) * 2 ^ (Len(strBin) - 1)
            strBin = Right(strBin, Len(strBin) - 1)
        Next
        Bin2Dec = Dec
        Exit Function

exit01:
        Bin2Dec = -1
    End Function



    ''' <summary>
    ''' Builds the string by Mod 2 and halving, then left-pads it to 8: 5 gives "101", then
    ''' "00000101". Inputs over 255 return "-1"; 0 or negatives skip the loop and give "00000000".
    ''' </summary>
    Public Function Dec2Bin(ByVal bDec As Double) As String
        On Error GoTo exit01
        If bDec > 255 Then
            Dec2Bin = "-1"
            Exit Function
        End If
        Dim bin As String
        bin = ""
        While bDec > 0
            bin = (bDec Mod 2) & bin
            bDec = Fix(bDec / 2)
        End While
        '此十六进制二进制为八位，所以要按实际情况取舍  8）
        If Len(bin) < 9 Then
            While Len(bin) < 8
                bin = "0" + bin
            End While
        End If
        Dec2Bin = bin
        Exit Function
exit01:
        Dec2Bin = "0"
    End Function


    ' this function by convert all the numbers to 2 digit hex number
    Public Function Hex2bit(ByVal var As Byte) As String
        ' For example, 10 gives "0A" and 255 gives "FF".
        If var < &H10 Then
            Hex2bit = "0" & Hex$(var)
        Else
            Hex2bit = Hex$(var)
        End If
    End Function


    ''' <summary>
    ''' Reads from the right with weight 16^i: "1A" gives 10 + 16 = 26. A non-hex character resets
    ''' the sum to 0, so only digits to its left still count: "1G" gives 16 and "G1" gives 0.
    ''' </summary>
    Public Function HexToBcd(ByVal str As String) As Double '将16进制转换为十进制函数
        Dim i As Integer, sData As String, s As Double
        str = Trim(str)
        For i = 0 To Len(str) - 1  '逐位从后向前进行读取十六进制
            sData = Mid(str, Len(str) - i, 1)
            Select Case sData '判断并转换成10进制
                Case "a", "A" '如果是十六进制的A，转换成10进制的10 
                    s = s + 10 * 16 ^ i
                Case "b", "B" '如果是十六进制的B，转换成10进制的11
                    s = s + 11 * 16 ^ i
                Case "c", "C" '如果是十六进制的C，转换成10进制的12
                    s = s + 12 * 16 ^ i
                Case "d", "D" '如果是十六进制的D，转换成10进制的13
                    s = s + 13 * 16 ^ i
                Case "e", "E" '如果是十六进制的E，转换成10进制的14
                    s = s + 14 * 16 ^ i
                Case "f", "F" '如果是十六进制的F，转换成10进制的15
                    s = s + 15 * 16 ^ i
                Case "0" To "9" '如果是十六进制的0到9，转换成10进制的0到9
                    s = s + Val(sData) * 16 ^ i
                    '如果不是十六进制的数，出错
                Case Else
                    s = 0
            End Select
        Next
        HexToBcd = s
    End Function

    Public Sub GetSerialPortNames()
        ' Get a list of serial port names.
        Dim port As String
        For Each port In My.Computer.Ports.SerialPortNames
        Next port
    End Sub

    Public Function ReceiveSerialData() As String
        ' Receive strings from a serial port.


        Dim returnStr As String = ""
        ' Drains whatever COM4 has already buffered, adding CRLF after each chunk, and stops at
        ' the first empty read; ReadExisting does not wait, so an idle port gives "". Using closes
        ' the port even on error.
        Using com1 As IO.Ports.SerialPort = _
            My.Computer.Ports.OpenSerialPort("COM4")
            Dim Incoming As String
            Do

                Incoming = com1.ReadExisting()
                If String.IsNullOrEmpty(Incoming) Then
                    Exit Do
                Else
                    returnStr &= Incoming & vbCrLf
                End If

            Loop
        End Using
        Return returnStr
    End Function


    ''' <summary>
    ''' Probes COM1 to COM21 through CH341PTDLL.CH341PtNameIsCH341 in the \\.\ device form. The last
    ''' match, which has the highest number, wins, and "" means none. Str puts a leading space
    ''' before positive numbers, which Trim removes.
    ''' </summary>
    Public Function COMname() As String
        Dim A, A1 As String, BB As Byte
        COMname = ""
        For BB = 1 To 21
            A1 = "COM" & Trim(Str(BB)) & Trim(Chr(0))
            A = "\\.\" & A1
            If CH341PTDLL.CH341PtNameIsCH341(A) Then
                COMname = A1
            End If
        Next
    End Function


    ''' <summary>
    ''' Addresses 1001111 with write byte 10011110, then sends six zeros plus two bits from P0123 (2
    ''' gives 10), then dataS as bits. Positions past the end of dataS go out as 0, so "0110000" is
    ''' sent as 01100000. A P0123 above 3 sends only the six zeros. The first two acknowledges warn
    ''' when missing; the third is read but not checked.
    ''' </summary>
    Private Sub WriteP1P0(ByVal P0123 As Byte, ByVal dataS As String)
        Dim s As String
        s = "0"
        If sp.IsOpen = False Then sp.Open()
        Call Start_IIC()
        Call SDout(1)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()

        Call SDout(1)
        Call PulseClock()
        Call SDout(1)
        Call PulseClock()
        Call SDout(1)
        Call PulseClock()
        Call SDout(1)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()   '8
        Call SetClock(1)
        Call Delay(100)
        Dim ACKZ As Byte
        ACKZ = ReadDataIn()
        Call PulseClock()
        If ACKZ = 1 Then
            MsgBox("err1 ack by p1p0")
        End If
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()
        Call SDout(0)
        Call PulseClock()

        If P0123 = 0 Then
            Call SDout(0)
            Call PulseClock()
            Call SDout(0)
            Call PulseClock()
        End If

        If P0123 = 1 Then
            Call SDout(0)
            Call PulseClock()
            Call SDout(1)
            Call PulseClock()
        End If

        If P0123 = 2 Then
            Call SDout(1)
            Call PulseClock()
            Call SDout(0)
            Call PulseClock()
        End If

        If P0123 = 3 Then
            Call SDout(1)
            Call PulseClock()
            Call SDout(1)
            Call PulseClock()
        End If

        Call SetClock(1)
        Call Delay(100)

        ACKZ = ReadDataIn()
        Call PulseClock()
        If ACKZ = 1 Then
            MsgBox("err2 ack by p1p0")
        End If

        Dim AD0102 As Byte
        For AD0102 = 1 To 8
            s = Mid(dataS, AD0102, 1)
            If s = "1" Then
                Call SDout(1)
            Else
                Call SDout(0)
            End If
            Call Delay(10)
            Call PulseClock()
        Next
        Call SetClock(1)
        Call Delay(100)
        Call Delay(100)

        ACKZ = ReadDataIn()
        Call PulseClock()
exitbb:
        Call SDout(0)
        Call PulseClock()
        Call Stop_IIC()
        sp.Close()
    End Sub

End Class
