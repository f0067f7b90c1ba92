/*
 * These tests write a key=value config file to the temp folder, point the SDK at it through an
 * environment variable, then open Form1, click its search button and read the message label. Each
 * search test then calls ENSRelease itself and expects ERR_INITIALIZE, which the tests read as the
 * form having already released the SDK.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace Program06.Tests
{
    /// <summary>004_Program06: Search opens the printer EPSONAB1681 and reads its status.</summary>
    public class SearchTests
    {
        /// <summary>
        /// Every test in the class writes to this same file.
        /// </summary>
        private readonly string printerFile = Path.Combine(Path.GetTempPath(), "label-printer-tests-06.txt");

        /// <summary>What the stand-in printer answers to.</summary>
        private void SetPrinter(string names)
        {
            Environment.SetEnvironmentVariable("ENS_PRINTER_FILE", printerFile);
            // The names value is a semicolon-separated list; the test at 53 lists only the first
            // name and expects the channel to fail.
            File.WriteAllText(printerFile, "names=" + names + "\naddress=127.0.0.1\nmodel=TM-C3400\nstatus=1\nerror=0\n");
        }

        /// <summary>Opens the window and clicks Search; gives what the window says then.</summary>
        private static string Search()
        {
            using (var form = new Form1())
            {
                form.Show();
                ((Button)form.Controls["ButtonSearch"]).PerformClick();
                // The label is read before the form is disposed.
                return form.Controls["lb_Msg"].Text;
            }
        }

        [Fact]
        public void OpensWithItsSearchButton()
        {
            using (var form = new Form1())
            {
                form.Show();
                Assert.Equal(new[] { "Form1", "Search" }, new[] { form.Text, form.Controls["ButtonSearch"].Text });
            }
        }

        [Fact]
        public void SearchReadsTheStatusAndReleasesTheSdk()
        {
            SetPrinter("EPSON TM-C3400;EPSONAB1681");
            // An empty label means the status was read with no message.
            Assert.Equal("", Search());
            Assert.Equal(EpsonNetSDK.ERR_INITIALIZE, EpsonNetSDK.ENSRelease());
        }

        [Fact]
        public void PrinterNotFoundSaysTheChannelFailedAndReleasesTheSdk()
        {
            SetPrinter("EPSON TM-C3400");
            Assert.Equal("Failed to open the communication channel.", Search());
            Assert.Equal(EpsonNetSDK.ERR_INITIALIZE, EpsonNetSDK.ENSRelease());
        }
    }
}
