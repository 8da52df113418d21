/*
 * Drives the WinHostRCDemo console program as a user would, by writing menu choices to its
 * standard input and checking its standard output. Run starts one process per test, feeds the
 * whole typed session at once and returns the output with line endings normalised. InOrder then
 * checks that the expected texts appear one after another, so each assertion depends on both their
 * content and their order.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace WinHostRCDemo.Tests
{
    // Each test types a session into WinHostRCDemo.exe, started under Mono against the stand-in
    // libWinHostRCLib.so beside it (a fresh process, so the library starts unconnected).
    public class DemoSessionTests
    {
        /// <summary>
        /// A complete choice 1 entry with one field per line: type 8810, amount 120, number and
        /// reference; the approval text shows the 120 as "AMOUNT 1,20".
        /// </summary>
        const string Sale = "1\n8810\n120\n32470123456\nTABLE 7\n";

        static string Run(string typed)
        {
            // Uses the directory of the test assembly as the working directory, so mono finds
            // WinHostRCDemo.exe and its library there.
            string dir = Path.GetDirectoryName(typeof(DemoSessionTests).Assembly.Location);
            var psi = new ProcessStartInfo("mono", "WinHostRCDemo.exe")
            {
                WorkingDirectory = dir,
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
            };
            using (var p = Process.Start(psi))
            {
                // Appends a 0 choice and an empty line after the caller's input, which the
                // expected trailing "Press ENTER" shows end the session.
                p.StandardInput.Write(typed + "0\n\n");
                // Closing input before reading lets the demo see end of input, and reading stdout
                // fully before waiting keeps a full pipe from stalling the process.
                p.StandardInput.Close();
                string output = p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(30000), "demo did not end");
                Assert.Equal(0, p.ExitCode);
                // Output with CRLF becomes LF so the expected strings, written with \n, match on
                // either platform.
                return output.Replace("\r\n", "\n");
            }
        }

        // Asserts that the texts appear in this order in the output.
        static void InOrder(string output, params string[] texts)
        {
            int at = 0;
            foreach (string t in texts)
            {
                // Each search starts after the previous match, so a text listed twice, such as
                // "connected OK", must occur twice.
                int found = output.IndexOf(t, at, StringComparison.Ordinal);
                Assert.True(found >= 0, "missing \"" + t + "\" after position " + at + " in:\n" + output);
                at = found + t.Length;
            }
        }

        [Fact]
        public void TypedSession_EachChoicePrintsWhatFollowsFromTheInput()
        {
            string output = Run(Sale + "2\n3\n4\n3\n5\n6\n7\n8\n");
            InOrder(output,
                "DLL version: WinHostRCLib stand-in",
                "connected OK  - host response:connected to localhost",
                "Activated OK - host response:transaction 1: 8810 Sale of 120 cents for 32470123456, ref TABLE 7",
                "APPROVED\nTRANSACTION 1\n8810 Sale\nAMOUNT 1,20\nGSM 32470123456\nREF TABLE 7\nAPPROVED\n",
                "SERIAL THREAD WORKING CORRECTLY\nPRINTER WORKING CORRECTLY\nCCOMMUNICATION LOOP No. 2\n",
                "Result of StopSerialThread = 0",
                "SERIAL THREAD NOT RUNNING\nPRINTER NOT CONNECTED\nCCOMMUNICATION LOOP No. 2\n",
                "Result of StartSerialThread = 0",
                "Res = 0, Ticket contains 72 bytes",
                "connected OK  - host response:connected to localhost",
                "Res = 0, Number of allowed trans = 1\n8810 Sale\n",
                "Press ENTER");
        }

        [Theory]
        // Nothing started: the short response text is shown.
        [InlineData("2\n", new[] { "Not finished: no transaction started" })]
        // Started while the serial thread is stopped: it waits, then is approved once it runs.
        [InlineData("4\n" + Sale + "2\n5\n2\n",
            new[] { "(waiting for the serial thread)", "NOT YET FINISHED", "Result of StartSerialThread = 0", "APPROVED\nTRANSACTION 1" })]
        // The serial thread stopped before the terminal answered: cancelled, with the details.
        [InlineData(Sale + "4\n2\n",
            new[] { "Result of StopSerialThread = 0", "DECLINED / CANCELLED\nTRANSACTION 1\n8810 AMOUNT 120 cents GSM 32470123456 REF TABLE 7\nCANCELLED" })]
        public void QueryTransResult_FollowsTheTransactionState(string typed, string[] expected)
        {
            InOrder(Run(typed), expected);
        }

        [Fact]
        public void StartTrans_RefusedTypeIsReportedAndStartsNothing()
        {
            // Type 8820 is refused, so the later choices 2 and 6 find no transaction and an empty
            // ticket.
            string output = Run("1\n8820\n120\n32470123456\nX\n2\n6\n");
            InOrder(output,
                "Error transaction type 8820 not allowed",
                "Not finished: no transaction started",
                "Res = 1, Ticket contains 0 bytes");
        }
    }
}
