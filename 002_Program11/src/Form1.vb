Imports System.Drawing.Printing
Imports System.Printing
Imports System.Runtime.InteropServices

Public Class Form1

    Const PRINTER_NAME As String = "EPSON TM-C3400"
    Const DOCUMENT_NAME As String = "Test Print"
    Const INFO_COMMAND As String = "STATUS"
    Const SPECIFIED_INFO_COMMAND As String = "SPECIFIED_INFO"
    Const PTR_ERR_COVER_OPEN As Integer = &H2                  ' Alert Code (Cover open)
    Const PTR_ERR_PAPER_OUT As Integer = &H6                   ' Alert Code (Paper out)
    Const PTR_ERR_CUTTER_ERR As Integer = &H1D                 ' Alert Code (Cutter error)
    Const PTR_ERR_INK_COVER As Integer = &H1A                  ' Alert Code (Ink cover open error)

    Dim pPrnHandle As IntPtr            ' Printer handle.
    Dim bInit As Boolean            ' Flag indicating whether the EpsonNetSDK is initialized or not.
    Dim bOpen As Boolean            ' Flag indicating whether the communication is open or not.
    Dim bNotificationSet As Boolean  ' Flag indicating that the notification handle is set or not.
    Dim bErrorHandled As Boolean    ' Flag indicating whether an error was handled.

    Dim iJobID As Integer          'jobID in the print queue
    Dim bSpoolCmp As Boolean       'Flag indicating that the job has been spooled in the print queue.
    Dim bFinishfg As Boolean       ' Flag indicating whether the printing is complete or not.
    Dim bExistfg As Boolean        'Flag indicating whether the job exists or not.

    ' Initialize the printer when the form loads
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Printing stays disabled unless communication is opened below.
        cmdPrint.Enabled = False

        ' Initialize the printer.
        Dim iErrorCode As Integer
        Dim iSize As Integer
        Dim pBaseDeviceId As IntPtr
        Dim struBaseDeviceId As New EpsonNetSDK.DEVICEID01
        bInit = False
        bOpen = False
        bNotificationSet = False
        Try
            ' Initialize the EpsonNetSDK.
            iErrorCode = EpsonNetSDK.ENSInitialize()
            If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                MsgBox("Failed to initialize EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
                Exit Try
            End If
            bInit = True
            ' Retrieve the device information.
            iSize = Marshal.SizeOf(struBaseDeviceId)
            pBaseDeviceId = Marshal.AllocCoTaskMem(iSize)
            ' On ERR_BUFFERSIZE the device ID buffer is freed, allocated again with the same size and
            ' the call repeated.
            iErrorCode = EpsonNetSDK.ENSGetDeviceID(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, pBaseDeviceId, iSize, 1)
            If (iErrorCode = EpsonNetSDK.ERR_BUFFERSIZE) Then
                Marshal.FreeCoTaskMem(pBaseDeviceId)
                pBaseDeviceId = Marshal.AllocCoTaskMem(iSize)
                iErrorCode = EpsonNetSDK.ENSGetDeviceID(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, pBaseDeviceId, iSize, 1)
            End If
            If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
            Else
                ' Open communication with a printer.
                iErrorCode = EpsonNetSDK.ENSOpenCommunication(EpsonNetSDK.TYPE_PRINTER, PRINTER_NAME, pBaseDeviceId, pPrnHandle)
                If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                    MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                Else
                    bOpen = True
                    ' Printing is enabled only when SDK initialization, the device ID lookup and
                    ' opening communication have all succeeded.
                    cmdPrint.Enabled = True

                    ' Change the Form2 style to receive message.
                    Form2.SetFormStyle(True)
                End If
            End If

            ' Free the memory allocated.
            Marshal.FreeCoTaskMem(pBaseDeviceId)
        Catch ex As Exception
            MsgBox(ex.Message)
            ' An exception skips setting the timer interval.
            Exit Sub
        End Try
        ' The interval setting
        tmrTimer.Interval = 1000
    End Sub

    'Print button's click handler
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrint.Click
        Dim iErrorCode As Integer

        'Set the flag that handle of error
        bErrorHandled = False

        Try
            ' Check the printer.
            iErrorCode = Printer_Check()
            If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                Exit Try
            End If

            ' Set the notification handle.
            iErrorCode = EpsonNetSDK.ENSSetNotification(pPrnHandle, EpsonNetSDK.NTCTYPE_PRINTERALERT, EpsonNetSDK.NTCCMD_START, 1, EpsonNetSDK.NTCMETHOD_WINMSG, Form2.Handle)
            If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                MsgBox("Failed to set notification handle.", MsgBoxStyle.Exclamation, "Error")
                Exit Try
            End If
            ' Tells tmrTimer_Tick and Form1_Closing that notification must be ended.
            bNotificationSet = True

            'Create the PrintDocument object
            Dim pdPrint As New PrintDocument

            'Specify the method that will handle the PrintPage event. 
            AddHandler pdPrint.PrintPage, AddressOf pdPrint_Print

            'Set printer name
            pdPrint.PrinterSettings.PrinterName = PRINTER_NAME

            pdPrint.DocumentName = DOCUMENT_NAME

            'check the printer that is available
            If pdPrint.PrinterSettings.IsValid = False Then
                MsgBox("Printer is not available.", MsgBoxStyle.Exclamation, "Error")
                Exit Try
            End If

            'flag for the job's info in printing queue 
            bSpoolCmp = False
            bFinishfg = False
            bExistfg = False

            'Sends doc print command to the spooler
            pdPrint.Print()

            ' Start the timer.
            tmrTimer.Start()
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    'The PrintPage event handler
    Private Sub pdPrint_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        'set the font
        Dim fontHead As New Font("Arial", 20, FontStyle.Underline)
        Dim fontBody As New Font("Arial", 12)
        Dim fontDescription As New Font("Arial", 9)
        ' 28.75 * 2 = 57.5 points.
        Dim fontLogo As New Font("Courier New", 28.75 * 2)

        'print aligns center
        e.Graphics.DrawString(PRINTER_NAME, fontHead, Brushes.Blue, (e.PageBounds.Width - e.Graphics.MeasureString(PRINTER_NAME, fontHead).Width) / 2, 0)
        e.Graphics.DrawString("Color Inkjet Label Printer", fontBody, Brushes.Red, (e.PageBounds.Width - e.Graphics.MeasureString("Color Inkjet Label Printer", fontBody).Width) / 2, fontHead.GetHeight(e.Graphics))

        Dim textXpos As Integer = 20

        'print a description
        e.Graphics.DrawString("EPSON TM-C3400, newly color inkjet printer can apply to ", fontDescription, Brushes.Black, textXpos, 3 * fontDescription.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("various market, healthcare, transportation, amusement, and", fontDescription, Brushes.Black, textXpos, 4 * fontDescription.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("logistics.", fontDescription, Brushes.Black, textXpos, 5 * fontDescription.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("TM-C3400 can realize a high speed and low running cost ", fontDescription, Brushes.Black, textXpos, 6 * fontDescription.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawString("with full color.", fontDescription, Brushes.Black, textXpos, 7 * fontDescription.GetHeight(e.Graphics) + 50)

        'print a graphic
        Dim imgXpos As Integer = CInt((e.PageBounds.Width - 300) / 2)

        Dim imgYpos As Integer = CInt(8 * fontDescription.GetHeight(e.Graphics) + 50)
        e.Graphics.DrawImage(pbGraphic.Image, imgXpos, imgYpos, 300, 300)

        'print a new folder image
        imgYpos = CInt(9 * fontDescription.GetHeight(e.Graphics) + 370)
        e.Graphics.DrawString("{AEPSON TM-C3400", fontLogo, Brushes.Black, 20, imgYpos)

        'release the fonts
        fontHead.Dispose()
        fontBody.Dispose()
        fontDescription.Dispose()
        fontLogo.Dispose()

        'there is no more page
        e.HasMorePages = False
    End Sub

    ' Handle a printer alert.
    Public Sub Check()
        Dim iErrorCode As Integer
        Dim iSize As Integer
        Dim pAlertNoticeData As IntPtr
        Dim struAlertNoticeData As New EpsonNetSDK.PRNALERTNOTICEDATA01
        Try
            ' Set before any work, so a repeated notification or a timer tick cannot show a second
            ' alert for the same print.
            If bErrorHandled = False Then
                bErrorHandled = True
                ' Retrieve the alert information.
                iSize = Marshal.SizeOf(struAlertNoticeData)
                pAlertNoticeData = Marshal.AllocCoTaskMem(iSize)
                iErrorCode = EpsonNetSDK.ENSGetNoticeData(pPrnHandle, EpsonNetSDK.NTCTYPE_PRINTERALERT, pAlertNoticeData, iSize, 1)
                If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                    MsgBox("Error getting notice data.", MsgBoxStyle.Exclamation, "Error")
                Else

                    ' Displays the alert information on the screen.
                    struAlertNoticeData = CType(Marshal.PtrToStructure(pAlertNoticeData, GetType(EpsonNetSDK.PRNALERTNOTICEDATA01)), EpsonNetSDK.PRNALERTNOTICEDATA01)
                    ' These AlertCode values come from PRNALERTNOTICEDATA01. They are not the
                    ' PTR_ERR_ constants used for the status structure in Printer_Check.
                    Select Case struAlertNoticeData.AlertCode
                        Case EpsonNetSDK.ALCD_COVEROPEN
                            MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")
                        Case EpsonNetSDK.ALCD_INPUTMEDIASUPPYEMPTY
                            MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")
                        Case EpsonNetSDK.ALCD_OTHER
                            MsgBox("Cutting error or other errors", MsgBoxStyle.Exclamation, "Error")
                        Case Else
                            MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                    End Select
                End If
                ' Free the memory allocated end.
                Marshal.FreeCoTaskMem(pAlertNoticeData)

                ' Stop the timer.
                tmrTimer.Stop()

                ' Set the notification handle.
                iErrorCode = EpsonNetSDK.ENSSetNotification(pPrnHandle, EpsonNetSDK.NTCTYPE_PRINTERALERT, EpsonNetSDK.NTCCMD_END, 0, EpsonNetSDK.NTCMETHOD_WINMSG, IntPtr.Zero)
                If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                    MsgBox("Failed to end notification.", MsgBoxStyle.Exclamation, "Error")
                    Exit Try
                End If
                bNotificationSet = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub
    'Remove a finished job when it successfully printed.
    Private Sub DeleteJob()
        Try
            Using myPS As New PrintServer, pq As PrintQueue = myPS.GetPrintQueue(PRINTER_NAME)
                If pq.NumberOfJobs > 0 Then
                    For Each jobInfo As PrintSystemJobInfo In pq.GetPrintJobInfoCollection
                        If jobInfo.JobIdentifier = iJobID Then
                            ' Cancelling a job that has already printed removes it from the queue.
                            ' Only the first job with the matching ID is cancelled.
                            jobInfo.Cancel()
                            Exit For
                        End If
                    Next
                End If
            End Using
        Catch ex As Exception
            ' Ends the polling on the next tick, the same as a finished job.
            bFinishfg = True
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub
    'The Close button's click handler
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    'Closing form that releases the resources
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim iErrorcode As Integer

        Try
            ' Stop the timer.
            tmrTimer.Stop()

            ' Change the Form2 style to end message accepting.
            Form2.SetFormStyle(False)

            ' Set the notification handle to null.
            If (bNotificationSet) Then
                iErrorcode = EpsonNetSDK.ENSSetNotification(pPrnHandle, EpsonNetSDK.NTCTYPE_PRINTERALERT, EpsonNetSDK.NTCCMD_END, 0, EpsonNetSDK.NTCMETHOD_WINMSG, IntPtr.Zero)
            End If

            ' Close the printer communication.
            If bOpen Then
                iErrorcode = EpsonNetSDK.ENSCloseCommunication(pPrnHandle)
                If (iErrorcode <> EpsonNetSDK.ERR_BASE) Then
                    MsgBox("Failed to close communication.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If

            ' Release EpsonNetSDK.
            If bInit Then
                iErrorcode = EpsonNetSDK.ENSRelease()
                If (iErrorcode <> EpsonNetSDK.ERR_BASE) Then
                    MsgBox("Failed to release EpsonNetSDK.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    'The timer's tick handler
    Private Sub tmrTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrTimer.Tick
        Dim iErrorCode As Integer = EpsonNetSDK.ERR_BASE
        Try
            'Check the information of the job in the print queue
            JobStatus_Check()
            ' Once the job has finished, the printer is not checked again. A status error raised
            ' after completion is therefore not reported.
            If bFinishfg = False Then
                ' Check the printer.
                iErrorCode = Printer_Check()

            End If
            ' Polling stops when the printer reports an error or the job reaches a final state.
            ' Notification is then ended so no further alerts arrive.
            If iErrorCode <> EpsonNetSDK.ERR_BASE Or bFinishfg = True Then
                ' Stop the timer.
                tmrTimer.Stop()
                ' Set the notification handle.
                If bNotificationSet Then
                    iErrorCode = EpsonNetSDK.ENSSetNotification(pPrnHandle, EpsonNetSDK.NTCTYPE_PRINTERALERT, EpsonNetSDK.NTCCMD_END, 0, EpsonNetSDK.NTCMETHOD_WINMSG, IntPtr.Zero)
                    If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                        MsgBox("Failed to end notification.", MsgBoxStyle.Exclamation, "Error")
                        Exit Sub
                    End If
                    bNotificationSet = False
                End If
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    'The information of the printer whether is available or not.
    Private Function Printer_Check()
        Dim iErrorCode As Integer
        Dim iSize As Integer
        Dim pStruBaseStatusInfo As IntPtr
        Dim struBaseStatusInfo As New EpsonNetSDK.INKSIDMSTATUS_02
        Dim pStringData As IntPtr
        Dim iErrorCause As Integer
        Try
            iSize = 0
            ' Retrieve the printer status.
            pStringData = Marshal.StringToHGlobalAnsi("STRUCTURE=INKSIDMSTATUS_02")


            ' The first call passes no buffer and a size of 0. On ERR_BUFFERSIZE a buffer is
            ' allocated with the size now in iSize, and the call is repeated.
            iErrorCode = EpsonNetSDK.ENSGetInformation(pPrnHandle, INFO_COMMAND, pStringData, IntPtr.Zero, iSize)
            If iErrorCode = EpsonNetSDK.ERR_BUFFERSIZE Then
                pStruBaseStatusInfo = Marshal.AllocCoTaskMem(iSize)
                iErrorCode = EpsonNetSDK.ENSGetInformation(pPrnHandle, INFO_COMMAND, pStringData, pStruBaseStatusInfo, iSize)
            End If
            ' The request string is freed before the result is checked, so it is released on both
            ' paths.
            Marshal.FreeHGlobal(pStringData)
            If (iErrorCode <> EpsonNetSDK.ERR_BASE) Then
                MsgBox("No response or other error.", MsgBoxStyle.Exclamation, "Error")
                Marshal.FreeCoTaskMem(pStruBaseStatusInfo)
                Return -2
            Else

                ' Analyze the status information.
                struBaseStatusInfo = CType(Marshal.PtrToStructure(pStruBaseStatusInfo, GetType(EpsonNetSDK.INKSIDMSTATUS_02)), EpsonNetSDK.INKSIDMSTATUS_02)
                ' A status code that is a multiple of 255 (0, 255, 510...) counts as an error
                ' state. The error code is then reduced the same way, so 2 and 257 both map to
                ' PTR_ERR_COVER_OPEN.
                If ((struBaseStatusInfo.StatusCode Mod 255) = 0) Then
                    ' bErrorHandled is shared with Check and cleared only by cmdPrint_Click, so
                    ' each print shows at most one alert message. The function still returns -2 on
                    ' every later tick.
                    If bErrorHandled = False Then
                        bErrorHandled = True
                        iErrorCause = struBaseStatusInfo.ErrorCode Mod 255
                        Select Case iErrorCause
                            Case PTR_ERR_COVER_OPEN
                                MsgBox("Cover is open.", MsgBoxStyle.Exclamation, "Error")
                            Case PTR_ERR_PAPER_OUT
                                MsgBox("Paper out.", MsgBoxStyle.Exclamation, "Error")
                            Case PTR_ERR_CUTTER_ERR
                                MsgBox("Cutting error or other errors.", MsgBoxStyle.Exclamation, "Error")
                            Case PTR_ERR_INK_COVER
                                MsgBox("Ink Cover open error.", MsgBoxStyle.Exclamation, "Error")
                            Case Else
                                MsgBox("Other error.", MsgBoxStyle.Exclamation, "Error")
                        End Select
                    End If
                    iErrorCode = -2
                End If

            End If

            ' Free the memory end allocated.
            Marshal.FreeCoTaskMem(pStruBaseStatusInfo)

            Return iErrorCode
        Catch ex As Exception
            MsgBox(ex.Message)
            Return -2
        End Try

    End Function

    'Get the job information that set in the print queue
    Private Sub JobStatus_Check()
        Dim iErrorCode As Integer
        Dim iSize As Integer
        Dim pInfo As IntPtr
        Dim aJobState(1) As Integer
        Dim specifiedInfo As New EpsonNetSDK.SPECIFIEDINFOOPTION
        Dim pOption As IntPtr

        Try
            ' Polling the printer for job state begins only after the spooler has the whole
            ' document.
            If bSpoolCmp = False Then
                'Check the job info from printing queue
                CheckSpoolJob()
            End If
            If bSpoolCmp = True And bFinishfg = False Then
                'set a specified info
                specifiedInfo.Initialize()
                specifiedInfo.Version = 2
                specifiedInfo.InfoID = "ID_JOBSTATE"
                specifiedInfo.ParamNum = 1
                specifiedInfo.Param(0).ParamType = 3
                specifiedInfo.Param(0).ParamValue.ParamValueDWORD = iJobID

                'Allocates an unmanaged memory block
                iSize = Marshal.SizeOf(specifiedInfo)
                pOption = Marshal.AllocCoTaskMem(iSize)
                ' The result buffer takes the option structure's size, which is also the size
                ' passed to the call.
                pInfo = Marshal.AllocCoTaskMem(iSize)
                Marshal.StructureToPtr(specifiedInfo, pOption, False)

                'Get the job information with specified info command
                iErrorCode = EpsonNetSDK.ENSGetInformation(pPrnHandle, SPECIFIED_INFO_COMMAND, pOption, pInfo, iSize)

                If iErrorCode <> EpsonNetSDK.ERR_BASE Then
                    bFinishfg = True
                    MsgBox("Failed to get job information.", MsgBoxStyle.Exclamation, "Error")

                Else
                    ' Only the first Integer of the returned block is read, as the job state.
                    Marshal.Copy(pInfo, aJobState, 0, 1)
                End If
                Marshal.FreeCoTaskMem(pInfo)
                Marshal.FreeCoTaskMem(pOption)

                ' aJobState(0) stays 0 when the query failed, so none of these branches runs.
                ' bFinishfg was already set in that case.
                If aJobState(0) = EpsonNetSDK.JOBSTATE_COMPLETED Then

                    bFinishfg = True
                    'Remove finished job
                    DeleteJob()
                    MsgBox("Printing Completed.", MsgBoxStyle.Information, "Information")
                ElseIf aJobState(0) = EpsonNetSDK.JOBSTATE_CANCELED Then
                    bFinishfg = True
                    MsgBox("The job was cancelled.", MsgBoxStyle.Information, "Information")
                ElseIf aJobState(0) = EpsonNetSDK.JOBSTATE_UNKNOWN Then
                    bFinishfg = True
                    MsgBox("Job doesn't exist.", MsgBoxStyle.Exclamation, "Error")
                End If
            End If

        Catch ex As Exception
            bFinishfg = True
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    'Check the job info in printing queue
    Private Sub CheckSpoolJob()
        Try
            ' Check whether the document is spooled or not
            Using myPS As New PrintServer, pq As PrintQueue = myPS.GetPrintQueue(PRINTER_NAME)
                If pq.NumberOfJobs > 0 Then

                    'Stored the jobID in global variable
                    If bExistfg = False Then
                        Dim jobInfo As PrintSystemJobInfo
                        Dim jiColl As New List(Of PrintSystemJobInfo)

                        For Each jobInfo In pq.GetPrintJobInfoCollection
                            jiColl.Add(jobInfo)
                        Next
                        ' The last job listed in the queue is taken as this print's job.
                        iJobID = jiColl(jiColl.Count - 1).JobIdentifier
                        bExistfg = True
                    End If

                    'Only handle the job that has already created the document and stored in printing queue.
                    Dim pJobInfo As PrintSystemJobInfo = pq.GetJob(iJobID)
                    ' Once the job carries any of these status flags, the document has been fully
                    ' spooled and JobStatus_Check can start querying its state.
                    If (pJobInfo.JobStatus And (PrintJobStatus.Completed Or PrintJobStatus.Printed Or PrintJobStatus.Deleted Or PrintJobStatus.Deleting Or PrintJobStatus.Retained)) <> 0 Then
                        bSpoolCmp = True
                    End If
                End If
            End Using
        Catch ex As Exception
            bFinishfg = True
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

End Class
