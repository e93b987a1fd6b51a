''' <summary>
''' Polls the dongle on each timer tick and shows its serial number in green, or a not-found message
''' in red when none is returned.
''' </summary>
Public Class frmMain
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Each tick makes a new instance, which resets its missing-library flag, so every tick
        ' tries the library again.
        Dim dongle As New cDongle
        Dim serial As String
        serial = dongle.GetSerialNumber
        If Len(serial) Then
            labStatus.Text = serial
            labStatus.ForeColor = Color.DarkGreen
        Else
            labStatus.Text = "Kein Dongle gefunden!"
            labStatus.ForeColor = Color.Red
        End If
    End Sub
End Class
