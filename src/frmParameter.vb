Imports System.Drawing.Printing
Public Class frmParameter
    Public useAs As Integer = 0
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.Opacity = WinOpacity ' set the form opacity

        Try
            ' === set RightToLeft for labeling/Controls ====
            r2lControls(Me)
            With Me.cboPrinters
            For Each printer As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                .Items.Add(printer)
            Next
            If .Items.Count > 0 Then
                ' FindStringExact returns -1 when SelPrinter is not installed, which leaves no
                ' printer selected.
                .SelectedIndex = .FindStringExact(SelPrinter)
            Else
                MessageBox.Show("No printers installed, quitting!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                AddHandler Me.Shown, Sub(s As Object, ev As EventArgs) Me.Close()
            End If
            End With
            ' paper directly from the printer
            fillPageSizes()

        Catch ex As Exception
            WriteLog("frmParameter.New: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' An empty selection leaves the stored setting unchanged.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        If cboPrinters.SelectedItem IsNot Nothing Then
            SelPrinter = cboPrinters.SelectedItem.ToString
        End If
        If cboPageSizes.SelectedItem IsNot Nothing Then
            SelPrinterPageSize = cboPageSizes.SelectedItem.ToString
        End If
        Me.Close()
    End Sub

    Private Sub cboPrinters_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboPrinters.SelectedIndexChanged
        If cboPrinters.SelectedItem Is Nothing Then Return
        Try
            PrintDocument1.PrinterSettings.PrinterName = cboPrinters.SelectedItem.ToString
            fillPageSizes()
        Catch ex As Exception
            WriteLog("frmParameter.cboPrinters_SelectedIndexChanged: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes come from PrintDocument1's own settings, which follow the printer picked in
    ''' cboPrinters and are reloaded when another printer is picked.
    ''' </summary>
    Private Sub fillPageSizes()
        Dim i As Integer
        Dim oPaperSize As System.Drawing.Printing.PaperSize
        cboPageSizes.Items.Clear()
        For i = 0 To PrintDocument1.PrinterSettings.PaperSizes.Count - 1
            oPaperSize = PrintDocument1.PrinterSettings.PaperSizes(i)
            ' you can also add/modify/delete from the created array of paper sizes 
            cboPageSizes.Items.Add(oPaperSize.PaperName & " (" & oPaperSize.Height & " x " & oPaperSize.Width & ")")
        Next
    End Sub
End Class
