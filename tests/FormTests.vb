Imports Xunit

Public Class FormTests

    <Fact>
    Public Sub StartFindsTheThermometersPort()
        ' Setup puts the port, EEPROM image and readings into environment variables before the
        ' form exists, so Button2 must locate COM17 itself; 6500 should show as 25.
        Setup(port:="COM17", shtTemp:=6500)
        Using f As New TEMPer3.Form1
            f.Show()
            f.Button2.PerformClick()
            Assert.Equal(25D, CDec(f.LabTEMP.Text))
        End Using
    End Sub

    <Fact>
    Public Sub PickedPortIsUsedByLaterReads()
        Setup(port:="COM3")
        Using f As New TEMPer3.Form1
            f.Show()
            ' The environment changes after Show, so the 30-degree reading can only come through
            ' port 9, chosen by NumericUpDown1 and Button3.
            Setup(port:="COM9", shtTemp:=7000)
            f.NumericUpDown1.Value = 9
            f.Button3.PerformClick()
            f.Button2.PerformClick()
            Assert.Equal(30D, CDec(f.LabTEMP.Text))
        End Using
    End Sub

    <Fact>
    Public Sub ReadButtonShowsTemperatureHumidityAndDewPoint()
        Setup(shtTemp:=6500, shtHum:=1000)
        Using f As New TEMPer3.Form1
            f.Show()
            f.Button2.PerformClick()
            Assert.Equal(25D, CDec(f.LabTEMP.Text))
            Assert.Equal(33.7D, CDec(f.LabHUM.Text))
            Assert.Equal(7.93, CDbl(f.LabDEW.Text), 2)
        End Using
    End Sub
End Class
