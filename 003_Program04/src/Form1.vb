' Checks a label printer's status through EpsonNetSDK and prints a one-page label through the
' standard .NET printing path only when that status allows it. The print button handler runs a
' fixed sequence: initialize the SDK, fetch a device ID into unmanaged memory, open communication,
' query a status structure in two calls (size, then data), and read its codes. When printing goes
' ahead, a PrintDocument bound to PRINTER_NAME raises PrintPage, which pdPrint_Print handles by
' drawing text, the pbGraphic image and a large closing line. Two flags record which SDK steps
' succeeded, so the Finally block closes or releases only what was actually opened or initialized.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Public Class Form1

    'Replace to your enviroment
    Private Const PRINTER_NAME As String = "EPSON TM-C3400"

    ''' <summary>
    ''' Passed as the information category to both ENSGetInformation calls; the structure to return
    ''' is named in the following argument.
    ''' </summary>
    Private Const INFO_COMMAND As String = "STATUS"
    Private Const PTR_ERR_COVER_OPEN As Integer = &H2                                       '!< Cover is open.
    Private Const PTR_ERR_PAPER_OUT As Integer = &H6                                        '!< Paper out.
    Private Const PTR_ERR_CUTTER_ERR As Integer = &H1D                                      '!< Cutting error or other errors.
    Private Const PTR_ERR_INK_COVER As Integer = &H1A                                       '!< The ink cartridge cover is open.

    ''' <summary>
    ''' Each step runs only if the previous one returned ERR_BASE; a failure shows a message and
    ''' falls through the nested Else branches to Finally, so nothing after it runs.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Dim DeviceID As New EpsonNetSDK.DEVICEID01
        Dim hDVID As IntPtr
        Dim hStatus As IntPtr
        Dim sizeofDVID As Integer
        Dim hPrinter As IntPtr = IntPtr.Zero
        Dim rc As Integer               '!< Return code.
        ' Both flags stay False until their SDK call succeeds, so an early Exit Sub or an
        ' exception never closes or releases something that was not set up.
        Dim fInitialized As Boolean = False
        Dim fOpened As Boolean = False

        Try
            '###################################################################
            '# Initialize EpsonNetSDK.
            '###################################################################
            rc = EpsonNetSDK.ENSInitialize()
            ' ERR_BASE is treated as the success code for every SDK call in this handler.
            If rc <> EpsonNetSDK.ERR_BASE Then
                MsgBox("Failed to initialize EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
                Exit Sub
            End If
            fInitialized = True

            '###################################################################
            '# Get device id.
            '###################################################################
            sizeofDVID = Marshal.SizeOf(DeviceID)
            ' Sized from the managed DEVICEID01 layout; this buffer is owned here and freed in
            ' Finally on every path.
            hDVID = Marshal.AllocCoTaskMem(sizeofDVID)
            rc = EpsonNetSDK.ENSGetDeviceID(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, hDVID, sizeofDVID, 1)
            ' Only ERR_BUFFERSIZE earns a single retry with a new buffer. Any other failure goes
            ' straight to the check below.
            If rc = EpsonNetSDK.ERR_BUFFERSIZE Then
                '###################################################################
                '# Reallocate memory space if size is not enough.
                '#
                Marshal.FreeCoTaskMem(hDVID)
                hDVID = Marshal.AllocCoTaskMem(sizeofDVID)
                rc = EpsonNetSDK.ENSGetDeviceID(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, hDVID, sizeofDVID, 1)
            End If
            ' Reached with the result of either the first call or the single retry.
            If rc <> EpsonNetSDK.ERR_BASE Then
                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
            Else

                '###################################################################
                '# Open the specified printer for communicating.
                '###################################################################
                rc = EpsonNetSDK.ENSOpenCommunication(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, hDVID, hPrinter)
                ' hPrinter is filled in by this call and is used later only if fOpened is set.
                If rc <> EpsonNetSDK.ERR_BASE Then
                    MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                Else
                    fOpened = True

                    '###################################################################
                    '# Get printer status.
                    '###################################################################
                    Dim sizeofStatus As Integer = 0

                    '###################################################################
                    '# Get the size of buffers.
                    '###################################################################
                    rc = EpsonNetSDK.ENSGetInformation(hPrinter, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", Nothing, sizeofStatus)

                    '###################################################################
                    '# Reallocate memory and retry to get information
                    '#
                    If rc = EpsonNetSDK.ERR_BUFFERSIZE Then
                        '###################################################################
                        '# Allocate memory according to the required buffer size.
                        '#
                        hStatus = Marshal.AllocCoTaskMem(sizeofStatus)
                        ' sizeofStatus now holds the size the first call reported after it was
                        ' given no buffer. If that first call returned anything but
                        ' ERR_BUFFERSIZE, including success, the flow ends at the message in the
                        ' outer Else instead.
                        rc = EpsonNetSDK.ENSGetInformation(hPrinter, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", hStatus, sizeofStatus)

                        If rc <> EpsonNetSDK.ERR_BASE Then
                            MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                        Else

                            '###################################################################
                            '# Interpret results of INFO_COMMAND.
                            '###################################################################
                            Dim inkstatus As EpsonNetSDK.INKSIDMSTATUS_02 : inkstatus = Marshal.PtrToStructure(hStatus, GetType(EpsonNetSDK.INKSIDMSTATUS_02))

                            ' A StatusCode that reduces to zero leads to the error report, and any
                            ' other value leads to printing; for example, 510 Mod 255 = 0 reports
                            ' an error, while 1 prints.
                            If inkstatus.StatusCode Mod 255 = 0 Then

                                ' The reduced value picks the message, so 257 Mod 255 = 2 reports
                                ' an open cover just as 2 does. Any value without its own case
                                ' falls to Case Else.
                                Select Case inkstatus.ErrorCode Mod 255
                                    Case PTR_ERR_COVER_OPEN
                                        MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")

                                    Case PTR_ERR_PAPER_OUT
                                        MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")

                                    Case PTR_ERR_CUTTER_ERR
                                        MsgBox("Cutting error or other errors.", MsgBoxStyle.Exclamation, "Error")

                                    Case Else
                                        MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                                End Select
                            Else

                                '###################################################################
                                '###################################################################
                                '    Print a label
                                '
                                Dim pdPrint As New PrintDocument()

                                ' Add event handler handles the PrintPage event.
                                AddHandler pdPrint.PrintPage, AddressOf pdPrint_Print

                                ' Set printer name.
                                pdPrint.PrinterSettings.PrinterName = PRINTER_NAME

                                '  Define label name
                                pdPrint.DocumentName = "Test Print"

                                '###################################################################
                                '# Compare a specified printer against the current printer.
                                '###################################################################
                                If pdPrint.PrinterSettings.IsValid = False Then
                                    ' IsValid is False when PrinterName does not match an
                                    ' installed printer, so Print is never called for an unknown
                                    ' name.
                                    MsgBox("Printer is not available.", MsgBoxStyle.Exclamation, "Error")

                                Else
                                    ' Print the document.
                                    pdPrint.Print()
                                End If
                            End If
                        End If
                    Else
                        MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                    End If
                End If
            End If

        Catch e2 As Exception
            ' The message is shown here, and Finally still runs afterwards to free memory and end
            ' the SDK session.
            MsgBox(e2.Message)

        Finally
            ' hStatus is freed whether or not the second call succeeded, and on an exception too.
            Marshal.FreeCoTaskMem(hStatus)
            ' If the handler left before allocation, hDVID is still zero, and FreeCoTaskMem does
            ' nothing with a zero pointer.
            Marshal.FreeCoTaskMem(hDVID)
            If fOpened Then
                ' Communication is closed before the SDK is released, in the reverse order of
                ' setup.
                rc = EpsonNetSDK.ENSCloseCommunication(hPrinter)
                If rc <> EpsonNetSDK.ERR_BASE Then
                    MsgBox("Failed to close communication.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If
            If fInitialized Then
                rc = EpsonNetSDK.ENSRelease()
                If rc <> EpsonNetSDK.ERR_BASE Then
                    MsgBox("Failed to release EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Print calls this once per page. Setting HasMorePages to False at the end makes the label a
    ''' single page.
    ''' </summary>
    Private Sub pdPrint_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' Print the text.
        Dim fntArial_20_U As New Font("Arial", 20, FontStyle.Underline)
        Dim fntArial_12 As New Font("Arial", 12)
        Dim fntArial_9 As New Font("Arial", 9)
        Dim fntCourier As New Font("Courier New", 57.5F)
        Dim textXpos As Integer


        ' Centred horizontally as (page width minus text width) / 2. For a page 400 wide and text
        ' 250 wide, x = 75.
        e.Graphics.DrawString(PRINTER_NAME, fntArial_20_U, Brushes.Blue, _
        (e.PageBounds.Width - e.Graphics.MeasureString(PRINTER_NAME, fntArial_20_U).Width) / 2, 0)
        ' The y value equals the title font's line height, so this subtitle sits directly under
        ' the title.
        e.Graphics.DrawString("Color Inkjet Label Printer", fntArial_12, _
        Brushes.Red, (e.PageBounds.Width - e.Graphics.MeasureString("Color Inkjet Label Printer", _
        fntArial_12).Width) / 2, fntArial_20_U.GetHeight(e.Graphics))


        textXpos = 20
        ' Body lines start at n times the 9-point line height plus 50, for n = 3 to 7. With a line
        ' height of 14, the lines fall at 92, 106, 120, 134 and 148.
        e.Graphics.DrawString("EPSON TM-C3400, newly color inkjet printer can apply to ", _
        fntArial_9, Brushes.Black, textXpos, 3 * fntArial_9.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("various market, healthcare, transportation, amusement, and", _
        fntArial_9, Brushes.Black, textXpos, 4 * fntArial_9.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("logistics.", fntArial_9, Brushes.Black, textXpos, 5 * fntArial_9.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("TM-C3400 can realize a high speed and low running cost ", _
        fntArial_9, Brushes.Black, textXpos, 6 * fntArial_9.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("with full color.", fntArial_9, Brushes.Black, textXpos, 7 * fntArial_9.GetHeight(e.Graphics) + 50)

        ' Print the picture.
        Dim imgXpos As Integer = (e.PageBounds.Width - 300) / 2
        ' The 300 by 300 image is centred across the page and starts one line below the last body
        ' line. The Double quotient is rounded when stored in an Integer, so a width of 850 gives
        ' an x of 275.
        Dim imgYpos As Integer = 8 * fntArial_9.GetHeight(e.Graphics) + 50
        e.Graphics.DrawImage(pbGraphic.Image, imgXpos, imgYpos, 300, 300)

        ' The image bottom is at 8h + 350. Adding one line height and 20 more gives 9h + 370,
        ' which leaves a gap below the image.
        imgYpos = 9 * fntArial_9.GetHeight(e.Graphics) + 370
        ' Drawn at x = 20 rather than centred, in a 57.5-point Courier New font.
        e.Graphics.DrawString("{AEPSON TM-C3400", fntCourier, Brushes.Black, 20, imgYpos)

        ' Release the fonts.
        fntArial_20_U.Dispose()
        fntArial_12.Dispose()
        fntArial_9.Dispose()
        fntCourier.Dispose()

        ' Indicate that there are no more pages of print data if there is only one page.
        e.HasMorePages = False
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Only closes the form. Any SDK session was already ended in the print handler's Finally
        ' block.
        Me.Close()
    End Sub
End Class
