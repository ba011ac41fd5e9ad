Imports System.IO
Imports Forms_Control_Test
Imports VelreRix.Forms_Control_EAN
Imports Xunit

''' <summary>
''' Each xUnit test runs on a new instance of this class, so every test gets its own shown Form1,
''' which is closed again by Dispose; tests find controls by their Name through form.Controls.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Sizes at 300 DPI with 5 mm margins, 0.33 mm modules and 26 mm bars.
    Private Shared ReadOnly Ean13Size As New Size(523, 466)
    Private Shared ReadOnly Ean8Size As New Size(379, 466)
    Private Shared ReadOnly IsbnWithAddonSize As New Size(742, 508)

    ''' <summary>
    ''' Created with the test instance, so no state carries over between tests.
    ''' </summary>
    Private ReadOnly form As New Form1()

    Public Sub New()
        ' Showing the form creates its window, so anything the form does on load has run before a
        ' test reads its boxes.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    Private ReadOnly Property Code As CodeEAN
        Get
            ' Looked up by name on each access, so it always reflects the control currently on the
            ' form; the cast throws if that control is not a CodeEAN.
            Return CType(form.Controls("CodeEAN1"), CodeEAN)
        End Get
    End Property

    Private Sub Type(box As String, text As String)
        ' Sets Text directly rather than sending keystrokes, which still raises the box's
        ' TextChanged event.
        form.Controls(box).Text = text
    End Sub

    Private Sub Click(button As String)
        ' PerformClick runs the button's Click handlers synchronously, so any modal dialog they
        ' open blocks here until it closes.
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    ' Refreshes with the given data and returns the bitmap the control now paints, at 300 DPI.
    Private Function RefreshWith(data As String) As Bitmap
        ' The bitmap comes from createCode rather than from the screen; for rejected data it is
        ' Nothing, as the rejected-input test asserts.
        Type("dataToEncode", data)
        Click("refresh")
        Return Code.createCode(300)
    End Function

    ''' <summary>
    ''' Encoding both bitmaps the same way lets two images be compared pixel for pixel as plain byte
    ''' arrays.
    ''' </summary>
    Private Shared Function Bytes(bmp As Bitmap) As Byte()
        Using stream As New MemoryStream()
            bmp.Save(stream, Imaging.ImageFormat.Bmp)
            Return stream.ToArray()
        End Using
    End Function

    ' Answers the dialog with this title once the program opens it, from the dialog's message loop.
    Private Function Answer(title As String, action As Action(Of Form)) As Timer
        ' A WinForms Timer ticks on the UI thread, and a modal dialog's own message loop keeps
        ' dispatching those ticks, so the action runs while Click is still blocked; it must be
        ' started before that Click.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms
                                       If dialog.Text = title Then
                                           ' Stopping first makes the action run once, even if its
                                           ' work pumps messages.
                                           timer.Stop()
                                           action(dialog)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Sub ClickIn(dialog As Form, text As String)
        ' First throws when the dialog has no button with exactly this text.
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub Program_StartsWithItsWindow()
        form.Close() ' so that the only window of this title is the program's
        ' Lets the close be processed before the separate program is started.
        Application.DoEvents()
        ' The path is quoted so a base directory containing spaces still reaches mono as one
        ' argument.
        Dim program As Process = Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FormsControlTest.exe") & """")
        Try
            ' After five seconds the program must still be running, not have crashed at startup.
            Threading.Thread.Sleep(5000)
            Assert.False(program.HasExited)
            ' xwininfo lists every X window in the tree with its name in double quotes, hence the
            ' quoted title in the assertion.
            Dim windows As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Contains("""Barcode Control Test""", windows.StandardOutput.ReadToEnd())
        Finally
            ' In Finally so the child process never outlives a failed assertion.
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Start_FillsTheBoxesFromTheControl()
        Assert.Equal("401234567890", form.Controls("dataToEncode").Text)
        Assert.Equal("26", form.Controls("moduleHeight").Text)
        Assert.Equal("0.33", form.Controls("moduleWidth").Text)
        Assert.True(CType(form.Controls("safeMode"), CheckBox).Checked)
        Assert.Equal(Ean13Size, Code.createCode(300).Size)
    End Sub

    <Fact>
    Public Sub Refresh_With13Digits_ReplacesTheCheckDigit()
        ' The weighted sum of these twelve digits is 89, giving check digit 1, so the typed 9
        ' below is wrong; identical bytes show the control drops it and computes its own.
        Dim twelve As Bitmap = RefreshWith("401234567890")
        Assert.Equal(Ean13Size, twelve.Size)
        Assert.Equal(Bytes(twelve), Bytes(RefreshWith("4012345678909")))
    End Sub

    <Fact>
    Public Sub Refresh_With8Digits_ReplacesTheCheckDigit()
        ' The weighted sum of these seven digits is 53, giving check digit 7, so the typed 0 is
        ' replaced the same way.
        Dim seven As Bitmap = RefreshWith("5512345")
        Assert.Equal(Ean8Size, seven.Size)
        Assert.Equal(Bytes(seven), Bytes(RefreshWith("55123450")))
    End Sub

    <Fact>
    Public Sub Refresh_WithDashedIsbn10_DrawsAddonAndPrice()
        Type("addon", "52495")
        Dim noPrice As Bitmap = RefreshWith("0-306-40615-2")
        Assert.Equal(IsbnWithAddonSize, noPrice.Size)
        ' Only the price changes between the two refreshes, so differing bytes mean the price is
        ' drawn.
        Type("priceText", "EUR 12.50")
        Assert.NotEqual(Bytes(noPrice), Bytes(RefreshWith("0-306-40615-2")))
    End Sub

    <Fact>
    Public Sub Refresh_WithIsbn13_DrawsTheIsbnLayout()
        Type("addon", "52495")
        ' Both the 978 and 979 prefixes, with or without dashes, give the ISBN layout with add-on.
        Assert.Equal(IsbnWithAddonSize, RefreshWith("978-0-306-40615-7").Size)
        Assert.Equal(IsbnWithAddonSize, RefreshWith("9790306406157").Size)
    End Sub

    <Fact>
    Public Sub SafeMode_UntickingUsesTheTypedSizes()
        Type("moduleWidth", "0.5")
        Type("moduleHeight", "20")
        ' While safeMode is ticked, the typed 0.5 and 20 are ignored and the default EAN-13 size
        ' remains.
        Assert.Equal(Ean13Size, RefreshWith("401234567890").Size)
        ' Unticking takes effect at once; at 300 DPI a millimetre is 300/25.4 ≈ 11.81 px, so 62.05
        ' mm ≈ 732.9 px and 35.35 mm ≈ 417.5 px, whose whole parts are asserted below.
        CType(form.Controls("safeMode"), CheckBox).Checked = False
        ' (95 × 0.5 + 3 × 0.5 / 0.33 + 10) mm by (20 + 10 + 5.35) mm, without a click on Refresh.
        Assert.Equal(New Size(732, 417), Code.createCode(300).Size)
        ' Text that is not a number keeps the sizes the control has.
        Type("moduleWidth", "")
        ' Neither "" nor "20 mm" parses, so 0.5 and 20 stay in force.
        Type("moduleHeight", "20 mm")
        Click("refresh")
        Assert.Equal(New Size(732, 417), Code.createCode(300).Size)
    End Sub

    <Fact>
    Public Sub Reset_RestoresTheDefaults()
        Type("addon", "52495")
        Type("moduleWidth", "0.5")
        CType(form.Controls("safeMode"), CheckBox).Checked = False
        ' Moves every setting Reset is expected to restore away from its default first.
        RefreshWith("5512345")
        Click("reset")
        Assert.Equal("401234567890", form.Controls("dataToEncode").Text)
        Assert.Equal("", form.Controls("addon").Text)
        Assert.Equal("0.33", form.Controls("moduleWidth").Text)
        Assert.True(CType(form.Controls("safeMode"), CheckBox).Checked)
        Assert.Equal(Ean13Size, Code.createCode(300).Size)
    End Sub

    <Fact>
    Public Sub Save_WritesTheChosenType()
        ' A fresh random folder, so files from earlier runs cannot satisfy the checks.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' The name is typed without an extension; choices 0 and 1 must yield barcode.png and
        ' barcode.tif.
        For Each choice As Integer In {0, 1}
            Answer("Save As", Sub(dialog)
                       ' Mono's dialog holds the type ComboBox first, then the file name one.
                       Dim boxes = dialog.Controls.OfType(Of ComboBox)().ToList()
                       boxes(0).SelectedIndex = choice
                       boxes(1).Text = Path.Combine(folder, "barcode")
                       ClickIn(dialog, "Save")
                   End Sub)
            Click("save")
        Next
        ' Using releases the file lock, which Directory.Delete below needs.
        Using png As Image = Image.FromFile(Path.Combine(folder, "barcode.png"))
            Assert.Equal(Imaging.ImageFormat.Png, png.RawFormat)
            Assert.Equal(Ean13Size, png.Size)
        End Using
        Using tif As Image = Image.FromFile(Path.Combine(folder, "barcode.tif"))
            Assert.Equal(Imaging.ImageFormat.Tiff, tif.RawFormat)
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub Print_SendsAPdfToThePrinter()
        ' cups-pdf writes to ~/PDF, its default Out setting.
        Dim output As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(output)
        ' Counting first lets PDFs already in the folder be ignored.
        Dim before As Integer = Directory.GetFiles(output, "*.pdf").Length
        Answer("Print", Sub(dialog) ClickIn(dialog, "OK"))
        Click("print")
        Dim waited As Integer = 0
        ' Printing finishes asynchronously, so the folder is polled every 500 ms for up to 30
        ' seconds.
        While Directory.GetFiles(output, "*.pdf").Length = before AndAlso waited < 30000
            Threading.Thread.Sleep(500)
            waited += 500
        End While
        Assert.Equal(before + 1, Directory.GetFiles(output, "*.pdf").Length)
    End Sub

    <Fact>
    Public Sub Refresh_WithRejectedInput_LeavesAPlainWhiteControl()
        ' Too few digits, a letter in the data, and a dashed ISBN that is a digit short.
        For Each data As String In {"12345", "40123456789X", "0-306-406-1"}
            Assert.Null(RefreshWith(data))
            Dim shown As New Bitmap(Code.Width, Code.Height)
            ' Renders the control as it paints on screen, not through createCode.
            Code.DrawToBitmap(shown, New Rectangle(Point.Empty, Code.Size))
            ' Every third pixel in each direction is checked, enough to catch any drawn bar.
            For x As Integer = 0 To shown.Width - 1 Step 3
                For y As Integer = 0 To shown.Height - 1 Step 3
                    Assert.Equal(Color.White.ToArgb(), shown.GetPixel(x, y).ToArgb())
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub SaveAndPrint_WithRejectedInput_WriteNothing()
        ' A random name that does not exist yet, so its existence afterwards can only come from
        ' Save.
        Dim target As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".png")
        Type("dataToEncode", "12345")
        ' Disposing the timer stops it whether or not the dialog ever opened, so it cannot answer
        ' a dialog in a later test.
        Using Answer("Save As", Sub(dialog)
                                    ' The second ComboBox holds the file name.
                                    dialog.Controls.OfType(Of ComboBox)()(1).Text = target
                                    ClickIn(dialog, "Save")
                                End Sub)
            Click("save")
        End Using
        Assert.False(File.Exists(target))
        ' No assertion follows; the test only requires that printing rejected data returns without
        ' throwing.
        Using Answer("Print", Sub(dialog) ClickIn(dialog, "OK"))
            Click("print")
        End Using
    End Sub
End Class
