// Stand-in for the SelriVo runtime (SelriVo.exe), which 002's LocalAgent starts, watches and restarts.
// Its source is not in this repository (007's WPFProject builds it from a user's supervision project):
// this plain window only gives the agent a process to manage. Build it beside the agent with
// mcs -r:System.Windows.Forms -out:<agent folder>/SelriVo.exe stubs/SelriVo/SelriVo.cs
using System.Windows.Forms;

static class Program
{
    [System.STAThread]
    static void Main()
    {
        Application.Run(new Form { Text = "SelriVo" });
    }
}
