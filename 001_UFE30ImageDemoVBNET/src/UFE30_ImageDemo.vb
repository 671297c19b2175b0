' Loads fingerprint images from BMP files, turns them into templates with UFExtractor, and
' compares two templates with UFMatcher. Each button handler builds an extractor set from the mode
' combo box and then calls ExtractTemplate. ExtractTemplate shows a file dialog, loads the bitmap,
' extracts a template and reports each step to tbxMessage. Matching needs two successful
' extractions in a row before Verify runs, and any cancel or error ends the handler early.
' m_strError is shared scratch space for the text from GetErrorString.
Imports Suprema


Partial Public Class UFE30_ImageDemo
    Inherits Form

    ''' <summary>
    ''' Filled by each GetErrorString call and read right after it, so it holds only the most recent
    ''' error text.
    ''' </summary>
    Private m_strError As String

    ''' <summary>
    ''' Buffers are allocated as New Byte(MAX_TEMPLATE_SIZE), which in VB gives 385 elements
    ''' (indices 0 to 384), one more than the TemplateSize given to the extractor.
    ''' </summary>
    Private Const MAX_TEMPLATE_SIZE As Integer = 384
    Private Const MAX_IMAGE_WIDTH As Integer = 640
    Private Const MAX_IMAGE_HEIGHT As Integer = 640

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub UFE30_ImageDemo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Index 3 is the fourth item, "GENERAL*", which the click handlers map to
        ' UFE_MODE.UFE_MODE_GENERAL.
        cbMode.SelectedIndex = 3
    End Sub

    ''' <summary>
    ''' Returns True only when a file is picked, the bitmap loads and extraction succeeds. On every
    ''' False path the cause has already been written to tbxMessage, so callers only need to report
    ''' success.
    ''' </summary>
    Public Function ExtractTemplate(ByRef Extractor As UFExtractor, ByRef Template As Byte(), ByRef TemplateSize As Integer) As Boolean
        ' Image, Width and Height are all filled ByRef by LoadImageFromBMPFile and then passed
        ' unchanged to Extract.
        Dim Image As Byte() = Nothing
        Dim Quality As Integer
        Dim Width As Integer
        Dim Height As Integer
        Dim OFDlg As OpenFileDialog
        Dim OFDlgRtn As DialogResult
        Dim Result As UFE_STATUS

        ' Zeroed before the dialog, so a cancel or load failure hands the caller a size of 0.
        TemplateSize = 0

        OFDlg = New OpenFileDialog
        OFDlg.Filter = "Bitmap files (*.bmp)|*.bmp"
        OFDlg.DefaultExt = "bmp"

        OFDlgRtn = OFDlg.ShowDialog

        If OFDlgRtn <> DialogResult.OK Then

            ' Image file selection is canceled by user
            tbxMessage.AppendText("Image file selection is cancelled by user" + vbCrLf)

            Return False

        Else

            ' Load image from the selected image file
            Result = UFExtractor.LoadImageFromBMPFile(OFDlg.FileName, Image, Width, Height)

            If Result = UFE_STATUS.UFE_OK Then

                tbxMessage.AppendText("UFExtractor LoadImageFromBMPFile: OK" + vbCrLf)

            Else

                UFExtractor.GetErrorString(Result, m_strError)
                tbxMessage.AppendText("UFExtractor LoadImageFromBMPFile: " + m_strError + vbCrLf)

                Return False
            End If

            ' Extract template from the image
            Result = Extractor.Extract(Image, Width, Height, 500, Template, TemplateSize, Quality)

            If Result <> UFE_STATUS.UFE_OK Then
                UFExtractor.GetErrorString(Result, m_strError)
                tbxMessage.AppendText("UFExtractor Extract: " + m_strError + vbCrLf)

                Return False
            Else
                tbxMessage.AppendText("UFE_Extract: OK" + vbCrLf)
            End If

            Return True
        End If
    End Function

    Private Sub btnExtract_Click(sender As Object, e As EventArgs) Handles btnExtract.Click
        Dim Extractor As UFExtractor = Nothing
        Dim Template As Byte() = New Byte(MAX_TEMPLATE_SIZE) {}
        Dim TemplateSize As Integer

        Extractor = New UFExtractor
        ' UseSIF is turned off here and on the matcher in btnMatch_Click, so both sides use the
        ' same template setting.
        Extractor.DetectCore = False
        Extractor.TemplateSize = MAX_TEMPLATE_SIZE

        Extractor.UseSIF = False

        ' Indices 0 to 3 follow the combo box order. Any other index leaves Mode at the
        ' extractor's own default.
        If cbMode.SelectedIndex = 0 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR200
        ElseIf cbMode.SelectedIndex = 1 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR300
        ElseIf cbMode.SelectedIndex = 2 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR300v2
        ElseIf cbMode.SelectedIndex = 3 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_GENERAL
        End If

        If ExtractTemplate(Extractor, Template, TemplateSize) Then
            tbxMessage.AppendText("Template extraction is succeeded" + vbCrLf)
        End If
    End Sub

    Private Sub btnMatch_Click(sender As Object, e As EventArgs) Handles btnMatch.Click
        Dim Extractor As UFExtractor = Nothing
        Dim Matcher As UFMatcher = Nothing
        Dim Template1 As Byte() = New Byte(MAX_TEMPLATE_SIZE) {}
        Dim Template1Size As Integer
        Dim Template2 As Byte() = New Byte(MAX_TEMPLATE_SIZE) {}
        Dim Template2Size As Integer


        ' Same extractor setup as btnExtract_Click; keep the two in step when changing one.
        Extractor = New UFExtractor
        Extractor.DetectCore = False
        Extractor.TemplateSize = MAX_TEMPLATE_SIZE

        Extractor.UseSIF = False

        If cbMode.SelectedIndex = 0 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR200
        ElseIf cbMode.SelectedIndex = 1 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR300
        ElseIf cbMode.SelectedIndex = 2 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_SFR300v2
        ElseIf cbMode.SelectedIndex = 3 Then
            Extractor.Mode = UFE_MODE.UFE_MODE_GENERAL
        End If

        Matcher = New UFMatcher
        Matcher.SecurityLevel = 4
        Matcher.UseSIF = False

        ' The user is prompted twice, one file per template, and cancelling either dialog returns
        ' without matching.
        If Not ExtractTemplate(Extractor, Template1, Template1Size) Then
            Return
        End If


        If Not ExtractTemplate(Extractor, Template2, Template2Size) Then
            Return
        End If

        Dim Result As UFM_STATUS
        Dim IsMatched As Boolean

        ' The status only says whether the comparison ran. IsMatched is read only when the status
        ' is UFM_OK.
        Result = Matcher.Verify(Template1, Template1Size, Template2, Template2Size, IsMatched)
        If Result <> UFM_STATUS.UFM_OK Then
            UFMatcher.GetErrorString(Result, m_strError)
            tbxMessage.AppendText("UFMatcher Verify: " + m_strError + vbCrLf)
        ElseIf IsMatched = True Then
            tbxMessage.AppendText("Verification succeed" + vbCrLf)
        Else
            tbxMessage.AppendText("Verification failed" + vbCrLf)
        End If
    End Sub
End Class
