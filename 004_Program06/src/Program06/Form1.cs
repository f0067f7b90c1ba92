/*
 * A button click runs one status query against a printer named by a fixed string, through the
 * NetSDK wrapper. The handler keeps a strict order: initialize the SDK, open a channel by printer
 * name, allocate unmanaged memory sized for INKSIDMSTATUS_02, write a header into it, request
 * "PRN_STATUS", copy the result into a managed struct on success, free the memory, close the
 * channel, then release the SDK. Failures of initialization or channel opening are reported in
 * lb_Msg.
 */
using System.Runtime.InteropServices;

namespace Program06
{

    public partial class Form1 : System.Windows.Forms.Form
    {
        public Form1()
        {
            this.InitializeComponent();
        }

        private void ButtonSearch_Click(object sender, System.EventArgs e)
        {
            // With TYPE_PRINTER this string is read as a printer name, not a port.
            string PrnPath = "EPSONAB1681";

            if (EpsonNetSDK.ENSInitialize() == EpsonNetSDK.ERR_BASE)
            {
                // Successfully linked with SDK.
            }
            else
            {
                lb_Msg.Text = "SDK initialization error";
                // Leaves without opening a channel or calling ENSRelease.
                return;
            }
            // default passes IntPtr.Zero as IdBuff, so no device ID structure is supplied;
            // PrnHandle is used only when the call returns ERR_BASE.
            if (EpsonNetSDK.ENSOpenCommunication( // Open Communication
                                                 EpsonNetSDK.TYPE_PRINTER,
                                                 PrnPath,
                                                 default,
                                                 out System.IntPtr PrnHandle) == EpsonNetSDK.ERR_BASE)
            {

                // Successfully opened the communication channel.
                //
                // Specify the setting value of execution sample.

                int ret;
                // ENSGetCurrentStatus use example
                // ----------------------------------------------------------------
                System.IntPtr StatusBuff;
                StatusBuff = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(Marshal.SizeOf(typeof(EpsonNetSDK.INKSIDMSTATUS_02)));   // Memory acquisition
                // DataLen goes into the header's Size field first, then receives the length
                // reported back by ENSGetInformation.
                int DataLen = Marshal.SizeOf(typeof(EpsonNetSDK.INKSIDMSTATUS_02));
                EpsonNetSDK.INKSIDMSTATUS_02 PrnStatus = new EpsonNetSDK.INKSIDMSTATUS_02();   // ENSGetCurrentStatus required information: status structure
                EpsonNetSDK.STATUSHEADER StatusHeader = new EpsonNetSDK.STATUSHEADER();   // Required information for ENSGetCurrentStatus: Header structure
                EpsonNetSDK.STATUSVERSION Version = new EpsonNetSDK.STATUSVERSION();      // ENSGetCurrentStatus required information: Version structure

                StatusHeader.Version = Version;
                StatusHeader.Size = DataLen;

                // Only the header is written; the rest of the buffer holds whatever the SDK writes
                // there.
                Marshal.StructureToPtr(StatusHeader, StatusBuff, false);

                // The record below is read only when the call succeeded.
                ret = EpsonNetSDK.ENSGetInformation(
                                                    PrnHandle,
                                                "PRN_STATUS",
                                                null,
                                                StatusBuff,
                                                out DataLen);
                if (ret == EpsonNetSDK.ERR_BASE)
                    PrnStatus = (EpsonNetSDK.INKSIDMSTATUS_02)System.Runtime.InteropServices.Marshal.PtrToStructure(StatusBuff, typeof(EpsonNetSDK.INKSIDMSTATUS_02));
                // Runs whether or not the call succeeded, and after PtrToStructure has copied the
                // data out.
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(StatusBuff);

                // ---------------------------------------------------------------
                // Disconnect Communications with Printers
                EpsonNetSDK.ENSCloseCommunication(PrnHandle);
            }
            else
            {
                lb_Msg.Text = "Failed to open the communication channel.";
            }
            // Release SDK
            _ = EpsonNetSDK.ENSRelease();
            ButtonSearch.Enabled = true;

        }


    }
}
