/*
 * Starts the Windows Forms message loop with Form1 on an STA thread.
 */
namespace Program06
{
    internal static class Program
    {
        [System.STAThread]
        private static void Main()
        {
            System.Windows.Forms.Application.Run(new Form1());
        }
    }
}
