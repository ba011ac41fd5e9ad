Imports System.Drawing.Printing

Public Class Form1

    Private Sub getProperties() 'get the properties from the object
        dataToEncode.Text = CodeEAN1.dataToEncode
        addon.Text = CodeEAN1.addon
        priceText.Text = CodeEAN1.priceText

        moduleHeight.Text = CodeEAN1.moduleHeight
        moduleWidth.Text = CodeEAN1.moduleWidth
        ' Setting Checked can raise safeMode_CheckedChanged, which pushes every box into the
        ' control, so the text boxes must be filled first or stale values would overwrite the
        ' component.
        If CodeEAN1.safeMode = True Then
            safeMode.Checked = True
        Else
            safeMode.Checked = False
        End If
    End Sub

    Private Sub print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles print.Click
        Dim pd As New PrintDocument() 'new printdocument object
        AddHandler pd.PrintPage, AddressOf pd_PrintPage 'add a PrintPageEvent Handler
        Dim printDlg As New PrintDialog() 'open dialog to print
        printDlg.Document = pd 'link printdialog to printdocument
        Dim dlg As DialogResult = printDlg.ShowDialog() 'gets the results
        If dlg = DialogResult.OK Then
            pd.Print()
        End If
    End Sub

    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) 'refresh the bitmap image getting it the correct DPI
        ' Pull the typed values first so the printout matches the boxes even if Refresh was
        ' never clicked.
        Me.refresh_Click(Nothing, Nothing)
        ' Rendered at the printer's horizontal DPI so modules line up with device dots.
        Dim barcode As Bitmap = CodeEAN1.createCode(e.Graphics.DpiX) 'gets a bitmap from the component
        If barcode Is Nothing Then 'the code rejects the data, so the job is cancelled
            e.Cancel = True
            Return
        End If

        ' From here on the 20,20 below is in millimetres.
        e.Graphics.PageUnit = GraphicsUnit.Millimeter 'uses millimeters
        e.Graphics.DrawImage(barcode, New Point(20, 20)) 'prints the code at 20mm/20mm on the page
        e.HasMorePages = False
    End Sub

    Private Sub save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles save.Click
        Me.refresh_Click(Nothing, Nothing)
        ' The bitmap is built before the dialog, so it is built even when the user cancels.
        Dim bmp As Bitmap = CodeEAN1.createCode(300) 'creates bitmap at 300DPI
        If bmp Is Nothing Then Return 'the code rejects the data, so there is nothing to save
        Dim sfd As New SaveFileDialog() 'opens a savefile dialog
        sfd.Filter = "PNG Images (*.png)|*.png|TIFF Images (*.tif)|*.tif||"
        Dim dlg As DialogResult = sfd.ShowDialog() 'gets result from user
        If dlg = DialogResult.OK Then
            bmp.Save(sfd.FileName, If(sfd.FilterIndex = 2, Imaging.ImageFormat.Tiff, Imaging.ImageFormat.Png)) 'saves the bitmap in the chosen type if user clicks ok.
        End If
        bmp.Dispose()

    End Sub

    Private Sub reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles reset.Click
        CodeEAN1.resetToDefaults() 'resets the object
        ' Reload the boxes, otherwise the next refresh would write the old values back.
        getProperties() 'refresh the properties
    End Sub

    Private Sub refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refresh.Click
        CodeEAN1.dataToEncode = dataToEncode.Text 'changes the barcode to take the specified data
        CodeEAN1.addon = addon.Text ' Changes the addon
        CodeEAN1.priceText = priceText.Text 'changes the price text
        ' Empty or non-numeric text leaves the control's size as it was.
        Dim millimetres As Single
        If Single.TryParse(moduleHeight.Text, millimetres) Then CodeEAN1.moduleHeight = millimetres 'changes the moduleHeight
        If Single.TryParse(moduleWidth.Text, millimetres) Then CodeEAN1.moduleWidth = millimetres 'changes the module width

        If safeMode.Checked = True Then
            CodeEAN1.safeMode = True
        Else
            CodeEAN1.safeMode = False
        End If

        CodeEAN1.Invalidate() 'force refreshes the control image
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.getProperties() 'get the properties for the object
        CodeEAN1.unlock("LXXXXX-XXXXX", "WSFC1-XXXX-XXXXXXXX") 'see the help for an explanation

    End Sub

    Private Sub safeMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles safeMode.CheckedChanged
        Me.refresh_Click(Nothing, Nothing)
    End Sub
End Class
