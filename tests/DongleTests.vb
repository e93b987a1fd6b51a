''' <summary>
''' Each test attaches a dongle through the lc1 stand-in: the file named by LC1_DONGLE, its
''' developer number's 4 bytes and then the 8 serial bytes.
''' </summary>
Public Class DongleTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates the file, so the constructor deletes it at once; each test then
    ''' starts with no dongle attached until Attach writes the file.
    ''' </summary>
    Private ReadOnly dongleFile As String = Path.GetTempFileName()

    Public Sub New()
        File.Delete(dongleFile)
        ' The variable is process-wide, so it must be set before any frmMain or cDongle is created
        ' in the test.
        Environment.SetEnvironmentVariable("LC1_DONGLE", dongleFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable and deleting the file keeps one test's dongle from showing up in
        ' the next.
        Environment.SetEnvironmentVariable("LC1_DONGLE", Nothing)
        File.Delete(dongleFile)
    End Sub

    Private Sub Attach(developerAndSerial As String)
        ' Code page 28591 turns each character from ChrW(0) to ChrW(255) into one byte of the same
        ' value, so a 12-character string writes exactly 12 bytes.
        File.WriteAllBytes(dongleFile, Text.Encoding.GetEncoding(28591).GetBytes(developerAndSerial))
    End Sub

    ''' <summary>Lets the window's own Timer1 tick until its label leaves the given text, for at most a second.</summary>
    Private Function LabelAfter(form As frmMain, text As String) As Label
        Dim deadline As Date = Now.AddSeconds(1)
        ' The loop ends as soon as the text changes or the second runs out; either way the label
        ' is returned, so the caller's assert checks whatever is showing then.
        Do While form.labStatus.Text = text AndAlso Now < deadline
            ' DoEvents processes pending messages on this thread, which is what lets the form's
            ' timer Tick fire.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return form.labStatus
    End Function

    <Fact>
    Public Sub NormalDongleShowsRalvibexAndSerialInGreen()
        Attach("7961ABCDEFGH")
        Using form As New frmMain
            form.Show()
            Dim label As Label = LabelAfter(form, "Suche nach Dongle ...")
            Assert.Equal("Ralvibex01ABCDEFGH", label.Text)
            Assert.Equal(Color.DarkGreen, label.ForeColor)
        End Using
    End Sub

    <Theory>
    <InlineData("DEMO", "Demo_")>
    <InlineData("XYZW", "XYZW")>
    Public Sub DemoOrOtherDongleShowsItsPrefixAndSerial(developer As String, prefix As String)
        ' "DEMO" becomes the prefix "Demo_"; any other four characters, such as "XYZW", appear
        ' unchanged before the serial.
        Attach(developer & "12345678")
        Using form As New frmMain
            form.Show()
            Assert.Equal(prefix & "12345678", LabelAfter(form, "Suche nach Dongle ...").Text)
        End Using
    End Sub

    <Fact>
    Public Sub NoDongleShowsRedAndAttachingOrPullingShowsWithinASecond()
        Using form As New frmMain
            form.Show()
            Dim label As Label = LabelAfter(form, "Suche nach Dongle ...")
            Assert.Equal("Kein Dongle gefunden!", label.Text)
            Assert.Equal(Color.Red, label.ForeColor)

            ' Writing the file after the form has started checks that the form picks up the change
            ' within LabelAfter's one-second limit.
            Attach("7961ABCDEFGH")
            Assert.Equal("Ralvibex01ABCDEFGH", LabelAfter(form, "Kein Dongle gefunden!").Text)

            ' Deleting the file checks the reverse, and the label's colour must go back to red as
            ' well.
            File.Delete(dongleFile)
            Assert.Equal("Kein Dongle gefunden!", LabelAfter(form, "Ralvibex01ABCDEFGH").Text)
            Assert.Equal(Color.Red, label.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub DongleWhoseInfoCannotBeReadShowsNothingAndLeavesTheNextDongleReadable()
        ' Only the 4 developer bytes are present, so the serial cannot be read. After 20 failed
        ' reads, a full dongle must still read correctly.
        Attach("7961")
        For poll As Integer = 1 To 20
            Assert.Equal("", New cDongle().GetSerialNumber())
        Next
        Attach("7961ABCDEFGH")
        Assert.Equal("Ralvibex01ABCDEFGH", New cDongle().GetSerialNumber())
    End Sub

    <Fact>
    Public Sub WithoutTheDriverTheWindowKeepsRunning()
        Dim start As New ProcessStartInfo(GetType(frmMain).Assembly.Location) With {.UseShellExecute = False}
        ' The program runs as a child process without LD_LIBRARY_PATH. It passes only if it is
        ' still running after 3 seconds, and it is killed afterwards.
        start.EnvironmentVariables.Remove("LD_LIBRARY_PATH")
        Using program As Process = Process.Start(start)
            Dim exited As Boolean = program.WaitForExit(3000)
            If Not exited Then program.Kill()
            Assert.False(exited)
        End Using
    End Sub

    <Theory>
    <InlineData(ChrW(0) & "ABC", "ABC")>
    <InlineData(ChrW(255) & "ABC", "")>
    <InlineData(ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0), "")>
    Public Sub DeveloperNumberGivesItsNonZeroBytesOrNothingAndSerialKeepsZeroBytes(developer As String, prefix As String)
        ' The zero bytes at the 3rd, 7th and 8th places must survive in the serial. In the
        ' developer part, ChrW(0) & "ABC" gives the prefix "ABC".
        Dim serial As String = "AB" & ChrW(0) & "DEF" & ChrW(0) & ChrW(0)
        Attach(developer & serial)
        Assert.Equal(prefix & serial, New cDongle().GetSerialNumber())
    End Sub
End Class
