''' <summary>
''' Drives the image demo form through its own buttons and compares the text log it writes. Test
''' images with ridges or a blank white area are drawn into a temporary folder that all tests share.
''' The Click helper presses a button on the form while a timer answers each file dialog that opens,
''' using queued paths. Files with the same name are overwritten by later calls.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Evaluated once when the class is first used; the random name keeps each run's files in a
    ''' folder of their own.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Draws ridges 8 pixels apart that run at the given angle in degrees, or a blank white image
    ''' for Nothing, into a BMP file of the temporary folder.
    ''' </summary>
    Private Shared Function Image(Name As String, Angle As Double?) As String
        Dim FilePath As String = Path.Combine(Folder, Name)
        ' For Nothing this is 0 radians, and the blank branch below never reads it.
        Dim Radians As Double = Angle.GetValueOrDefault() * Math.PI / 180
        Using Picture As New Bitmap(160, 160)
            For Y As Integer = 0 To 159
                For X As Integer = 0 To 159
                    ' The sine argument grows by π/4 per pixel across the ridges, so one period is
                    ' 8 pixels and gray stays within 28 to 228. For 30 degrees at X=0, Y=2:
                    ' 2·cos30°≈1.732, times π/4 ≈1.360, sin≈0.978, gray=CInt(225.8)=226.
                    Dim Gray As Integer = If(Angle.HasValue, CInt(128 + 100 * Math.Sin((Y * Math.Cos(Radians) - X * Math.Sin(Radians)) * Math.PI / 4)), 255)
                    Picture.SetPixel(X, Y, Color.FromArgb(Gray, Gray, Gray))
                Next
            Next
            Picture.Save(FilePath, ImageFormat.Bmp)
        End Using
        Return FilePath
    End Function

    ''' <summary>
    ''' Shows the form, clicks the named button and answers each file dialog it opens with the next
    ''' file, or cancels it for Nothing. Returns the form's log.
    ''' </summary>
    Private Shared Function Click(Button As String, ParamArray Files As String()) As String
        Using DemoForm As New UFE30_ImageDemo, DialogTimer As New Timer With {.Interval = 100}
            ' Answers are used in the order the dialogs appear, and a Nothing entry means cancel.
            Dim Answers As New Queue(Of String)(Files)
            DemoForm.Show()
            ' Timer ticks run on the UI thread, so they can still fire while the click below waits
            ' inside a dialog's message loop.
            AddHandler DialogTimer.Tick,
                Sub()
                    For Each Dialog As Form In Application.OpenForms
                        ' Each tick handles one dialog at most, so a second dialog is answered on
                        ' a later tick.
                        If Dialog IsNot DemoForm AndAlso Dialog.Visible AndAlso Answers.Count > 0 Then
                            Dim Answer As String = Answers.Dequeue()
                            ' The path reaches the dialog by being typed into its focused control
                            ' before the accept button is pressed.
                            Dialog.ActiveControl.Text = Answer
                            CType(If(Answer Is Nothing, Dialog.CancelButton, Dialog.AcceptButton), Button).PerformClick()
                            Exit For
                        End If
                    Next
                End Sub
            DialogTimer.Start()
            CType(DemoForm.Controls(Button), Button).PerformClick()
            ' The log is read only after PerformClick returns, so it holds every message that
            ' click produced.
            Return DemoForm.Controls("tbxMessage").Text
        End Using
    End Function

    <Fact>
    Public Sub StartShowsGeneralMode()
        Using DemoForm As New UFE30_ImageDemo
            DemoForm.Show()
            Assert.Equal("GENERAL*", DemoForm.Controls("cbMode").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractFromPrintSucceeds()
        Assert.Equal("UFExtractor LoadImageFromBMPFile: OK" + vbCrLf + "UFE_Extract: OK" + vbCrLf + "Template extraction is succeeded" + vbCrLf,
                     Click("btnExtract", Image("print.bmp", 30)))
    End Sub

    <Fact>
    Public Sub ExtractLogsEachMistakeWithoutSuccess()
        ' The file has a .bmp name but text contents, so the error must come from loading it, not
        ' from its name.
        Dim Text As String = Path.Combine(Folder, "x.bmp")
        File.WriteAllText(Text, "not an image")

        Assert.Equal("Image file selection is cancelled by user" + vbCrLf, Click("btnExtract", CStr(Nothing)))
        Assert.Equal("UFExtractor LoadImageFromBMPFile: The file is not a bitmap image" + vbCrLf, Click("btnExtract", Text))
        Assert.Equal("UFExtractor LoadImageFromBMPFile: OK" + vbCrLf + "UFExtractor Extract: No fingerprint is found in the image" + vbCrLf,
                     Click("btnExtract", Image("blank.bmp", Nothing)))
    End Sub

    <Fact>
    Public Sub MatchTellsSamePrintFromOther()
        Dim Print As String = Image("print.bmp", 30)
        ' The ridges here are turned 90 degrees from those in print.bmp.
        Dim Other As String = Image("other.bmp", 120)

        Assert.EndsWith("Verification succeed" + vbCrLf, Click("btnMatch", Print, Print))
        Assert.EndsWith("Verification failed" + vbCrLf, Click("btnMatch", Print, Other))
        ' Only the first dialog gets an answer, a cancel, and the log must then hold just the
        ' cancel message.
        Assert.Equal("Image file selection is cancelled by user" + vbCrLf, Click("btnMatch", CStr(Nothing)))
    End Sub
End Class
