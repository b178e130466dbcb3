''' <summary>
''' Creates one TemperatureSensor on load, shows its temperature, humidity and dew point in three
''' labels on Button2, and repeats checkTEMPer with the NumericUpDown1 value on Button3.
''' </summary>
Public Class Form1

  
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        LabTEMP.Text = WenDu.ReadTEMPsh10()
        LabHUM.Text = WenDu.ReadHUMsh10()
        LabDEW.Text = WenDu.DewPoint()
    End Sub
    ''' <summary>
    ''' Only Form1_Load assigns this, so every handler works on the same sensor instance.
    ''' </summary>
    Dim WenDu As TemperatureSensor
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WenDu = New TemperatureSensor
        WenDu.checkTEMPer(0, "R")

    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub
    Dim checkTEMP As TemperatureSensor
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Uses the instance made in Form1_Load, so Load must run first.
        WenDu.checkTEMPer(NumericUpDown1.Value, "R")
    End Sub
End Class
