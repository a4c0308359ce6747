/*
 * Runs the example host program and checks that its console output includes two named directory
 * users, each on a line of its own.
 */
using System.IO;
using System.Reflection;
using Xunit;

namespace SysAdmin.Addons.Tests
{
    /// <summary>
    /// The example host against the seeded domain controller that stubs/web/start runs.
    /// </summary>
    public class ExampleTests
    {
        [Fact]
        public void ExampleHostHandsTheDirectoryUsersToTheAddon()
        {
            var output = new StringWriter();
            TextWriter console = System.Console.Out;
            // Console output is captured so the test can read what the host prints.
            System.Console.SetOut(output);
            try
            {
                Assembly.Load("AddonHost").EntryPoint.Invoke(null, null);
            }
            finally
            {
                // Restoring in finally puts the console back even if the host throws.
                System.Console.SetOut(console);
            }
            // Splitting on both CR and LF yields whole lines with either line ending, so Contains
            // needs an exact line match.
            Assert.Contains("Jane Doe", output.ToString().Split('\n', '\r'));
            Assert.Contains("John Smith", output.ToString().Split('\n', '\r'));
        }
    }
}
