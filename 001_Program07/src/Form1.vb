Imports EpsonNetSDK
Imports System.Drawing.Printing
Imports System.Management

Public Class Form1
    Private Const PRINTER_NAME As String = "EPSON TM-C3400"
    Private Const DOCUMENT_NAME As String = "Test Print"
    Private Const INFO_COMMAND As String = "STATUS"
    Private Const PROTOCOLTYPE As String = "IP"
    Private Const DISCOVERYKEY As String = "Local"
    Private Const TIMEOUT As Integer = -1
    Private Const PAGE_NUM As Integer = 3

    ' Define printer error codes.
    Private Const PTR_ERR_COVER_OPEN As Integer = 2
    Private Const PTR_ERR_PAPER_OUT As Integer = 6
    Private Const PTR_ERR_CUTTER_ERR As Integer = 29
    Private Const PTR_ERR_INK_COVER As Integer = 26

    Private pPrnHandle As IntPtr
    Private bInit As Boolean
    Private bOpen As Boolean
    Private bNotificationSet As Boolean
    Private bErrorHandled As Boolean

    '****************************************************************************
    ' BEGIN Print Code: Form Load Event
    ' 
    ' Print sample application initialization.
    '
    '****************************************************************************
    Private Sub Form1_Load(ByVal sender As Object, _
                           ByVal e As System.EventArgs) _
            Handles MyBase.Load

        Dim addresses() As String
        Dim result      As Integer
        Dim pLen        As Integer
        Dim pOutBuff    As IntPtr
        Dim ResultData  As String
        Dim deviceId    As New DEVICEID01

        ' Initial state.
        cmdPrint.Enabled = False
        bInit = False
        bOpen = False
        bNotificationSet = False

        Try
            ' Initialize EpsonNetSdk.
            result = ENSInitialize()
            If result <> ERR_BASE Then
                MsgBox("Failed to initialize EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
            Else
                bInit = True

                ' Start discovery.
                Dim pHandle As Integer
                pHandle = ENSStartDiscovery(PROTOCOLTYPE, DISCOVERYKEY, 1, OPT_NOCOMMAND, Nothing, pOutBuff)
                If pHandle < 0 Then
                    MsgBox("Network discovery could not be started.", MsgBoxStyle.Exclamation, "Error")
                Else
                    ' Get discovery results.
                    Dim btBuf(pOutBuff.ToInt32()) As Byte
                    result = ENSGetDiscoveryResult(pHandle, TIMEOUT, 1, btBuf)
                    If result <> ERR_BASE Then
                        MsgBox("Failed to get discovery results.", MsgBoxStyle.Exclamation, "Error")
                        ' Terminate discovery.
                        result = ENSTerminateDiscovery(pHandle)
                    Else
                        ResultData = System.Text.Encoding.ASCII.GetChars(btBuf)
                        ' Only the first entry of the ';'-separated discovery result is used as
                        ' the printer address. Other discovered devices are ignored.
                        addresses = ResultData.Split(";")

                        ' Terminate discovery.
                        result = ENSTerminateDiscovery(pHandle)

                        ' Allocate unmanaged memory block.
                        pLen = System.Runtime.InteropServices.Marshal.SizeOf(deviceId)
                        pOutBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(pLen)

                        ' Get device information.
                        result = ENSGetDeviceID(TYPE_PORT, "IP_" + addresses(0), pOutBuff, pLen, 1)
                        ' On ERR_BUFFERSIZE the call is retried once with a fresh buffer of pLen
                        ' bytes, whatever pLen holds after the first call.
                        If result = ERR_BUFFERSIZE Then
                            ' Reallocate memory.
                            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)
                            pOutBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(pLen)

                            result = ENSGetDeviceID(TYPE_PORT, "IP_" + addresses(0), pOutBuff, pLen, 1)
                        End If

                        If result <> ERR_BASE Then
                            MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                        Else
                            ' Open communication.
                            result = ENSOpenCommunication(TYPE_PORT, "IP_" + addresses(0), pOutBuff, pPrnHandle)
                            If result <> ERR_BASE Then
                                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                            Else
                                bOpen = True

                                ' Enable the print job button.
                                cmdPrint.Enabled = True
                                ' This enables notify messages on Form2, so the window passed to
                                ' ENSSetNotification forwards printer notices.
                                Form2.SetFormStyle(True)
                            End If
                        End If

                        ' Release unmanaged memory.
                        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)
                    End If
                End If
            End If

            ' 60000 ms gives one status poll every 60 seconds once a print starts.
            tmrTimer.Interval = 60000

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    '****************************************************************************
    ' END Print Code: Form Load Event
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: Print Button Click Event
    ' 
    ' Handles interaction with the print utility, including sending a print job,
    ' setting the print job parameters, setting POS printer notifications and
    ' other exceptions.
    '
    '****************************************************************************
    Private Sub cmdPrint_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
            Handles cmdPrint.Click

        Dim result  As Integer
        Dim pLen    As Integer
        Dim pOutBuff As IntPtr

        Try
            ' Check if the printer is available.
            pLen = 0
            ' pLen is 0 and no buffer is given, so the first call is only expected to report the
            ' size it needs.
            result = ENSGetInformation(pPrnHandle, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", Nothing, pLen)
            If result = ERR_BUFFERSIZE Then
                ' Did not provide enough buffer space. Find out how much space
                ' is required and set "PLen" to that value.

                ' Allocate unmanaged memory block.
                pOutBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(pLen)

                ' Get the information again.
                result = ENSGetInformation(pPrnHandle, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", pOutBuff, pLen)
            End If

            If result <> ERR_BASE Then
                ' Display error if required.
                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                ' Release unmanaged memory.
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)
            Else
                ' Convert memory pointer into class structure.
                Dim intfInkSIDMStatus As INKSIDMSTATUS_02 = System.Runtime.InteropServices.Marshal.PtrToStructure(pOutBuff, GetType(INKSIDMSTATUS_02))

                ' Err.StatusCode is reserved by VB.
                If intfInkSIDMStatus.StatusCode Mod 255 = 0 Then
                    Select Case intfInkSIDMStatus.ErrorCode Mod 255
                        Case PTR_ERR_COVER_OPEN
                            MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")
                        Case PTR_ERR_PAPER_OUT
                            MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")
                        Case PTR_ERR_CUTTER_ERR
                            MsgBox("Cutting error or other errors.", MsgBoxStyle.Exclamation, "Error")
                        Case Else
                            MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                    End Select
                    ' Forcing a non-zero result skips the notification and print block below, so
                    ' nothing is printed while the printer reports an error.
                    result = -2
                End If

                ' Release unmanaged memory.
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)
            End If

            If result = ERR_BASE Then
                ' Set notifications to POS printer.
                result = ENSSetNotification(pPrnHandle, NTCTYPE_PRINTERALERT, NTCCMD_START, 1, NTCMETHOD_WINMSG, Form2.Handle)
                If result <> ERR_BASE Then
                    MsgBox("Failed to set notification handle.", MsgBoxStyle.Exclamation, "Error")
                Else
                    bNotificationSet = True
                    bErrorHandled = False

                    ' Make a new print document.
                    Dim pdPrint As New PrintDocument

                    ' Define PrintPage event used to begin laying out the label.
                    AddHandler pdPrint.PrintPage, AddressOf pdPrint_Print

                    ' Initialize print document.
                    pdPrint.PrinterSettings.PrinterName = PRINTER_NAME
                    ' CancelJob finds the queued job by this document name, so the two must stay
                    ' the same.
                    pdPrint.DocumentName = DOCUMENT_NAME
                    ' Mono loses DocumentName on the way to the spooler: put it back into the job.
                    AddHandler pdPrint.PrintPage, AddressOf RestoreDocumentName

                    ' Check 
                    If (Not pdPrint.PrinterSettings.IsValid) Then
                        MsgBox("Printer is not available.", MsgBoxStyle.Exclamation, "Error")
                    Else
                        ' Set the number of copies of the label.
                        pdPrint.PrinterSettings.Copies = PAGE_NUM

                        ' Print started.
                        pdPrint.Print()

                        ' Start timer.
                        tmrTimer.Start()
                    End If

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    '****************************************************************************
    ' END Print Code: Print Button Click Event
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: Print Event
    ' 
    ' Prints a graphic with custom texts including the product's name and 
    ' its description across the top of the label.  The print event assigns the
    ' image and texts with a text font and its size as well as the x,y
    ' coordinates for displaying the image on the label.
    '
    '****************************************************************************
    Private Sub pdPrint_Print(ByVal sender As Object, _
                              ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Assign fonts
        Dim fntHeading As New Font("Arial", 20, FontStyle.Underline)
        Dim fntBody As New Font("Arial", 12)
        Dim fntFeatures As New Font("Arial", 9)
        Dim fntLogo As New Font("Courier New", 57.5)

        ' Print header.
        e.Graphics.DrawString(PRINTER_NAME, _
                              fntHeading, _
                              Brushes.Blue, _
                              (e.PageBounds.Width - e.Graphics.MeasureString(PRINTER_NAME, fntHeading).Width) / 2, 0)

        e.Graphics.DrawString("Color Inkjet Label Printer", _
                              fntBody, _
                              Brushes.Red, _
                              (e.PageBounds.Width - e.Graphics.MeasureString("Color Inkjet Label Printer", fntBody).Width) / 2, _
                              fntHeading.GetHeight(e.Graphics))

        ' Print description, starting from the left margin (20 Pixels)
        ' and three lines from the top margin (30 Pixels).
        Dim intXPos As Integer = 20
        e.Graphics.DrawString("EPSON TM-C3400, newly color inkjet printer can apply to ", _
                              fntFeatures, _
                              Brushes.Black, _
                              intXPos, _
                              (3 * fntFeatures.GetHeight(e.Graphics) + 50))

        e.Graphics.DrawString("various market, healthcare, transportation, amusement, and", _
                              fntFeatures, _
                              Brushes.Black, _
                              intXPos, _
                              (4 * fntFeatures.GetHeight(e.Graphics) + 50))

        e.Graphics.DrawString("logistics.", _
                              fntFeatures, _
                              Brushes.Black, _
                              intXPos, _
                              (5 * fntFeatures.GetHeight(e.Graphics) + 50))

        e.Graphics.DrawString("TM-C3400 can realize a high speed and low running cost ", _
                              fntFeatures, _
                              Brushes.Black, _
                              intXPos, _
                              (6 * fntFeatures.GetHeight(e.Graphics) + 50))

        e.Graphics.DrawString("with full color.", _
                              fntFeatures, _
                              Brushes.Black, _
                              intXPos, _
                              (7 * fntFeatures.GetHeight(e.Graphics) + 50))


        ' Print image. This column starts at 1/2 the width of the displayed 
        ' description string. The rows start after the last line of the description
        intXPos = CInt((e.PageBounds.Width - 300) / 2)
        ' The picture starts one line below the fifth description line, which is at 7 lines + 50.
        Dim intYPos As Integer = CInt((8 * fntFeatures.GetHeight(e.Graphics) + 50))
        e.Graphics.DrawImage(pbGraphic.Image, _
                             intXPos, _
                             intYPos, _
                             300, _
                             300)

        ' This places the logo below the picture. The picture top is 8 lines + 50 and it is 300
        ' high, so adding one more line and 20 gives 9 lines + 370.
        intYPos = CInt((9 * fntFeatures.GetHeight(e.Graphics) + 370))
        e.Graphics.DrawString("{AEPSON TM-C3400", _
                              fntLogo, _
                              Brushes.Black, _
                              20, intYPos)

        ' Release fonts.
        fntHeading.Dispose()
        fntBody.Dispose()
        fntFeatures.Dispose()
        fntLogo.Dispose()

        ' No more pages.
        e.HasMorePages = False

    End Sub
    '****************************************************************************
    ' END Print Code: Print Event
    '****************************************************************************

    ' Under Mono the spooler takes a job's name from PrintingServicesUnix's doc_info, where
    ' StartDoc leaves it empty.
    Private Sub RestoreDocumentName(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim services As Type = GetType(PrintDocument).Assembly.GetType("System.Drawing.Printing.PrintingServicesUnix")
        If services Is Nothing Then Exit Sub
        Dim docs As Hashtable = services.GetField("doc_info", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        For Each key As Object In New ArrayList(docs.Keys)
            ' The entries are structures: change a copy and put it back.
            Dim doc As ValueType = docs(key)
            doc.GetType().GetField("title").SetValue(doc, DOCUMENT_NAME)
            docs(key) = doc
        Next
    End Sub

    '****************************************************************************
    ' BEGIN Print Code: Check Notice Data
    ' 
    ' Check the notice data to terminate the notifications and timer.
    '
    '****************************************************************************
    Public Sub Check()

        Dim pDataLen As Integer
        Dim pOutBuff As IntPtr
        Dim sResult As PRNALERTNOTICEDATA01

        Try
            ' bErrorHandled is shared with the timer tick, so only the first notice or status
            ' error after each print gets reported. cmdPrint_Click clears it for the next job.
            If bErrorHandled Then
                Exit Sub
            Else
                bErrorHandled = True
            End If

            ' Use the ENSGetNoticeData function to check the device status. 
            pDataLen = System.Runtime.InteropServices.Marshal.SizeOf(sResult)
            pOutBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(pDataLen)
            Dim result As Integer
            result = ENSGetNoticeData(pPrnHandle, NTCTYPE_PRINTERALERT, pOutBuff, pDataLen, 1)

            If result <> ERR_BASE Then
                MsgBox("Error getting notice data.", MsgBoxStyle.Exclamation, "Error")
            Else
                ' Convert memory pointer into class structure.
                sResult = System.Runtime.InteropServices.Marshal.PtrToStructure(pOutBuff, GetType(PRNALERTNOTICEDATA01))

                Select Case sResult.AlertCode
                    ' Only a cover-open alert cancels the queued job. The other alerts only show a
                    ' message.
                    Case ALCD_COVEROPEN
                        MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")
                        ' Cancel the Print Job
                        CancelJob()
                    Case ALCD_INPUTMEDIASUPPYEMPTY
                        MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")
                    Case ALCD_OTHER
                        MsgBox("Cutting error or other errors", MsgBoxStyle.Exclamation, "Error")
                    Case Else
                        MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                End Select
            End If

            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)

            ' Stop the timer.
            tmrTimer.Stop()

            ' End notifications to POS printer.
            result = ENSSetNotification(pPrnHandle, NTCTYPE_PRINTERALERT, NTCCMD_END, 0, NTCMETHOD_WINMSG, Nothing)
            If result <> ERR_BASE Then
                MsgBox("Failed to end notification.", MsgBoxStyle.Exclamation, "Error")
            Else
                ' Form1_Closing checks this flag to decide whether notifications still need
                ' ending.
                bNotificationSet = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    '****************************************************************************
    ' END Print Code: Check Notice Data
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: Cancel Job
    ' 
    ' Sends a cancel job command for the errors ERR_COVER_OPEN and ERR_INK_COVER.
    '
    '****************************************************************************
    Private Sub CancelJob()
        Try
            Dim isDeleted As Boolean = False
            ' Win32_PrintJob lists jobs on every local queue, not just the label printer.
            Dim query As New ManagementObjectSearcher("SELECT * FROM Win32_PrintJob")
            Dim printJobs As ManagementObjectCollection = query.Get
            If printJobs.Count > 0 Then
                For Each printJob As ManagementObject In printJobs
                    ' Only the first job with a matching document name is deleted. Any later
                    ' copies with that name stay queued.
                    If printJob.Properties("Document").Value.ToString = DOCUMENT_NAME Then
                        printJob.Delete()
                        isDeleted = True
                        Exit For
                    End If
                Next
            End If
            ' If no job matched, for example because it had already finished printing, a failure
            ' message is shown.
            If Not isDeleted Then
                MsgBox("Failed to cancel print job.", MsgBoxStyle.Exclamation, "Error")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    '****************************************************************************
    ' END Print Code: Cancel Job
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: Cancel Button Click Event
    ' 
    ' Closes the application.
    '
    '****************************************************************************
    Private Sub cmdClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
            Handles cmdClose.Click

        Me.Close()

    End Sub
    '****************************************************************************
    ' END Print Code: Cancel Button Click Event
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: OnClosing Event
    ' 
    ' Handles closing code such as communication, termination code, etc.
    '
    '****************************************************************************
    Private Sub Form1_Closing(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.FormClosingEventArgs) _
            Handles MyBase.FormClosing

        Dim result As Integer

        Try
            ' The timer may still be running.
            tmrTimer.Stop()

            ' Remove the invisible window.
            Form2.SetFormStyle(False)

            ' ENS_EVENT_END should be executed before ENSCloseCommunication.
            If bNotificationSet Then
                result = ENSSetNotification(pPrnHandle, _
                                            NTCTYPE_PRINTERALERT, _
                                            NTCCMD_END, 0, _
                                            NTCMETHOD_WINMSG, Nothing)
            End If

            ' Close communication.
            If bOpen Then
                result = ENSCloseCommunication(pPrnHandle)
                If result <> ERR_BASE Then
                    MsgBox("Failed to close communication.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If

            ' EpsonNetSDK termination process.
            If bInit Then
                ' ENSRelease runs last, after the handle from ENSOpenCommunication has been
                ' closed.
                result = ENSRelease()
                If result <> ERR_BASE Then
                    MsgBox("Failed to release EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    '****************************************************************************
    ' END Print Code: OnClosing Event
    '****************************************************************************

    '****************************************************************************
    ' BEGIN Print Code: Timer Tick Event
    ' 
    ' Checks the printer for errors every 60 seconds.
    '
    '****************************************************************************
    Private Sub tmrTimer_Tick(ByVal sender As Object, _
                              ByVal e As System.EventArgs) _
            Handles tmrTimer.Tick

        Dim pLen    As Integer
        Dim result  As Integer
        Dim pOutBuff As IntPtr

        Try
            ' Request Status.
            pLen = 0
            result = ENSGetInformation(pPrnHandle, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", Nothing, pLen)

            If result = ERR_BUFFERSIZE Then
                ' Did not provide enough buffer space. Find out how much space
                ' is required and set "PLen" to that value.

                ' Allocate unmanaged memory block.
                pOutBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(pLen)

                ' Get the information again.
                result = ENSGetInformation(pPrnHandle, INFO_COMMAND, "STRUCTURE=INKSIDMSTATUS_02", pOutBuff, pLen)
            End If

            If result <> ERR_BASE Then
                ' Display error if required.
                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                ' Release unmanaged memory.
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)
                Exit Sub
            End If

            ' Convert memory pointer into class structure.
            Dim intfInkSIDMStatus As INKSIDMSTATUS_02 = System.Runtime.InteropServices.Marshal.PtrToStructure(pOutBuff, GetType(INKSIDMSTATUS_02))

            ' Err.StatusCode is reserved by VB.
            If intfInkSIDMStatus.StatusCode Mod 255 = 0 And Not bErrorHandled Then
                ' This is set before the messages are shown, so a notice arriving during a message
                ' box is ignored.
                bErrorHandled = True
                Select Case intfInkSIDMStatus.ErrorCode Mod 255
                    Case PTR_ERR_COVER_OPEN
                        MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")
                    Case PTR_ERR_PAPER_OUT
                        MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")
                    Case PTR_ERR_CUTTER_ERR
                        MsgBox("Cutting error or other errors.", MsgBoxStyle.Exclamation, "Error")
                    ' The ink cover error is checked only here, not before printing, and it
                    ' cancels the job like a cover-open notice.
                    Case PTR_ERR_INK_COVER
                        MsgBox("Ink cover open.", MsgBoxStyle.Exclamation, "Error")
                        ' Cancel the Print Job
                        CancelJob()
                    Case Else
                        MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                End Select

                ' Polling and notifications stop after the first error, as in Check.
                tmrTimer.Stop()

                ' End notifications to POS printer.
                result = ENSSetNotification(pPrnHandle, _
                                            NTCTYPE_PRINTERALERT, _
                                            NTCCMD_END, 0, _
                                            NTCMETHOD_WINMSG, Nothing)
                If result <> ERR_BASE Then
                    MsgBox("Failed to end notification.", MsgBoxStyle.Exclamation, "Error")
                Else
                    bNotificationSet = False
                End If
            End If

            ' Release unmanaged memory.
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pOutBuff)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    '****************************************************************************
    ' END Print Code: Timer Tick Event
    '****************************************************************************

End Class
