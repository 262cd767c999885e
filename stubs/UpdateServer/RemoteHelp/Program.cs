// Stand-in for the outside remote-assistance program (remote.exe) that the programs' Help > Remote
// Assistance downloads and starts. The maker's program cannot be had; this one only says so.
using System.Windows.Forms;

static class Program
{
    static void Main()
    {
        MessageBox.Show("Remote assistance is not available here: this is a stand-in for the remote-assistance program.", "Remote Assistance");
    }
}
