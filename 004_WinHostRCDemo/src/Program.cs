/*
 * An interactive console client drives a payment host through a native library. Main reads the
 * library version, connects to "localhost" and then loops over a numeric menu. Each menu choice
 * calls one static helper, which fills StringBuilder buffers, calls the matching native export and
 * prints the result code or the text the library wrote back. The connection stays open across menu
 * choices and is closed once the loop ends, or closed and reopened by the reconnect choice.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;


    /// <summary>
    /// Declares the native exports; each StringBuilder argument is marshalled as a character buffer
    /// whose capacity sets how much text the native side can write back.
    /// </summary>
    static class NativeMethods
    {
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_Connect(StringBuilder url, StringBuilder response_text);
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_Disconnect();
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_Version(StringBuilder url);
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_StartTrans(StringBuilder TransID, StringBuilder Amount, StringBuilder GSM, StringBuilder MerchantRef, StringBuilder response);

        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_QueryTrans(StringBuilder Response, StringBuilder HugeTextBuffer);
        /// <summary>
        /// The struct is passed by reference, so the native side writes the thread, printer and
        /// loop fields straight into the caller's variable.
        /// </summary>
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_QuerySerialThread(ref ThreadStatus Status);
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_StartSerialThread(StringBuilder Status);
        [DllImport("WinHostRCLib.dll")]  public static extern int WinHostRC_StopSerialThread(StringBuilder Status);


        [DllImport("WinHostRCLib.dll")]
        public static extern int WinHostRC_GetLastTicketStream(StringBuilder Ticket, ref int size);

        [DllImport("WinHostRCLib.dll")]
        public static extern int WinHostRC_AllowedTransTab(StringBuilder TextTable, ref int NumOfTrans, StringBuilder table);

        /// <summary>
        /// The three int fields are laid out in declaration order, so that order must match the
        /// native struct the query fills.
        /// </summary>
        public struct ThreadStatus
        {
            public int SerialThreadStatus;
            public int PrinterStatus;
            public int CommLoop;
        };
    }

namespace WinHostRCDemo 
{
    class Program
    {
        /// <summary>
        /// Prompts for the four transaction fields and starts a transaction; the result is checked
        /// later with the query choice, not here.
        /// </summary>
        private  static void Trans()
        {

            // The input builders have no set capacity because they only carry text into the native
            // call.
            StringBuilder TransID = new StringBuilder();
            StringBuilder Amount = new StringBuilder();
            StringBuilder GSM = new StringBuilder();
            StringBuilder MerchantRef = new StringBuilder();

            StringBuilder Response = new StringBuilder(1024);
            StringBuilder ResponseBuffer = new StringBuilder(1024);

            // Capacity 256 bounds the host reply the start call can write into this buffer.
            StringBuilder Response_text = new StringBuilder(256);
            StringBuilder HugeTextBuffer = new StringBuilder(4096);

            int res;

            string inp;

            TransID.Clear();
            Amount.Clear();
            GSM.Clear();
            MerchantRef.Clear();

            Response.Clear();
            ResponseBuffer.Clear();

            MerchantRef.Clear();
            Response_text.Clear();
            HugeTextBuffer.Clear();


            Console.WriteLine("*** NEW TRANSACTION ***");
            Console.WriteLine("*Enter transaction Type (e.g. 8810 is Sale)");
            inp = Console.ReadLine();
            // Input is appended as typed, with no checks, so an empty line sends an empty field.
            TransID.Append(inp);

            Console.WriteLine("*Enter Amount in cents. (e.g. 120 for 1,20 euro)");
            inp = Console.ReadLine();
            Amount.Append(inp);

            Console.WriteLine("*Enter client GSM number without + and 0");
            inp = Console.ReadLine();
            GSM.Append(inp);

            Console.WriteLine("*Enter Merchant reference text");
            inp = Console.ReadLine();
            MerchantRef.Append(inp);

            // The result text is printed on both branches, so the host's message explains a
            // failure as well as a success.
            res = NativeMethods.WinHostRC_StartTrans(TransID, Amount, GSM, MerchantRef, Response_text);

            if (res == 0)
                Console.WriteLine("Activated OK - host response:{0}", Response_text);
            else
            {
                Console.WriteLine("Error {0}", Response_text);
            }

        }

        /// <summary>
        /// Maps the query result code to a message: below 0 the reply was damaged, 0 approved, 1
        /// still running, 2 declined or cancelled, and any other code prints the short response
        /// text.
        /// </summary>
        static void QueryTransResult()
        {
            StringBuilder Response = new StringBuilder(256);
            // The 4096 capacity holds the longer text that is printed for approved and declined
            // results.
            StringBuilder HugeTextBuffer = new StringBuilder(4096);
 
            int res;

            res = NativeMethods.WinHostRC_QueryTrans(Response, HugeTextBuffer);

            if (res < 0)
            {
                Console.WriteLine("Error: response from host damaged / corrupted, giving up");
                return;
            }

            // For example, a result of 2 skips this branch and the next, then prints the declined
            // message and the long buffer.
            if (res == 0)
            {
                Console.WriteLine("APPROVED");
                Console.WriteLine(HugeTextBuffer);
            }

            else if (res == 1)
            {
                Console.WriteLine("NOT YET FINISHED");
            }

            else if (res == 2)
            {
                Console.WriteLine("DECLINED / CANCELLED");
                Console.WriteLine(HugeTextBuffer);
            }
            else
                Console.WriteLine("Not finished: {0}", Response);
        }

        static void QuerySerialThread()
        {
            int res;
            NativeMethods.ThreadStatus th = new NativeMethods.ThreadStatus();

            // The fields are preset to -1 and 0 so that, if the call leaves them as they are, the
            // checks below fall to the failure messages and loop number 0.
            th.PrinterStatus = -1;
            th.SerialThreadStatus = -1;
            th.CommLoop = 0;


            // The return value is not checked; the status shown comes only from the struct fields.
            res = NativeMethods.WinHostRC_QuerySerialThread(ref th);

            // A value of 1 means running and 0 means stopped; any other value, such as the preset
            // -1, reports a port failure.
            if( th.SerialThreadStatus == 1)
                Console.WriteLine("SERIAL THREAD WORKING CORRECTLY");
            else if ( th.SerialThreadStatus == 0 )
                Console.WriteLine("SERIAL THREAD NOT RUNNING");
            else
                Console.WriteLine("SERIAL THREAD NOT RUNNING + FAILURE OF SERIAL PORT");

            if (th.PrinterStatus == 1)
                Console.WriteLine("PRINTER WORKING CORRECTLY");
            else if ( th.PrinterStatus == 0 )
                Console.WriteLine("PRINTER NOT CONNECTED");
            else
                Console.WriteLine("PRINTER NOT CONNECTED / UNCONFIGURED");

            Console.WriteLine("CCOMMUNICATION LOOP No. {0}", th.CommLoop);
        }

        static void StopSerialThread()
        {
            int res;
            // The status buffer gets a capacity for the native side to write into, but only the
            // integer result is printed.
            StringBuilder buffer = new StringBuilder(4096);

            res = NativeMethods.WinHostRC_StopSerialThread(buffer);

            Console.WriteLine("Result of StopSerialThread = {0}", res);
        }

        static void StartSerialThread()
        {
            int res;
            StringBuilder buffer = new StringBuilder(4096);

            res = NativeMethods.WinHostRC_StartSerialThread(buffer);

            Console.WriteLine("Result of StartSerialThread = {0}", res);
        }


        static void GetLastStoredTicket()
        {
            int res;
            // The size starts at 0 and holds the ticket length only after the native call writes
            // it back.
            int retsize = 0;
            // Capacity 16324 bounds how much ticket data the native side can place in the buffer.
            StringBuilder ticket = new StringBuilder(16324);

            res = NativeMethods.WinHostRC_GetLastTicketStream(ticket, ref retsize);

            Console.WriteLine("Res = {0}, Ticket contains {1} bytes", res, retsize);
        }

        static void GetAllowedTransTab()
        {
            int res;
            int retsize = 0;
            StringBuilder text_table = new StringBuilder(16324);

            // The last table argument is passed as null, so only the text table and the count are
            // asked for.
            res = NativeMethods.WinHostRC_AllowedTransTab(text_table, ref retsize, null);

            Console.WriteLine("Res = {0}, Number of allowed trans = {1}", res, retsize);
            Console.WriteLine(text_table);
        }
            

        static void Main(string[] args)
        {
            int res;
            string inp;

            StringBuilder smallbuffer = new StringBuilder(1024);
            StringBuilder response_text = new StringBuilder(1024);
            StringBuilder Response = new StringBuilder(256);
            StringBuilder HugeTextBuffer = new StringBuilder(4096);

            
            // The version string is written into the same buffer that is cleared next and reused
            // for the host name.
            NativeMethods.WinHostRC_Version(smallbuffer);
            Console.WriteLine("Belrilor WinHost Remote Controller DEMO 2.1");
            Console.WriteLine("DLL version: {0}", smallbuffer);
            Console.WriteLine("===========================================");
           

            smallbuffer.Clear();
            smallbuffer.Append("localhost");
            // The buffer now holds "localhost", and the same buffer is passed again on reconnect.
            res = NativeMethods.WinHostRC_Connect(smallbuffer, response_text);

            bool running = true;

            if (res == 0)
                Console.WriteLine("Belrilor Winhost connected OK  - host response:{0}", response_text);
            else
            {
                Console.WriteLine("Belrilor Winhost connection Error {0}", res);
                // A failed connect skips the menu loop but still reaches the prompt and the
                // disconnect at the end.
                running = false;
            }
                
            while (running)
            {
                Console.WriteLine("Press 1 to Start transaction");
                Console.WriteLine("Press 2 to Query transaction result");
                Console.WriteLine("Press 3 to Query Serial Thread status");
                Console.WriteLine("Press 4 to Stop serial thread");
                Console.WriteLine("Press 5 to Start serial thread");
                Console.WriteLine("Press 6 to Obtain last stored ticket");
                Console.WriteLine("Press 7 to Reconnect");
                Console.WriteLine("Press 8 to Get Allowed transactions");
                Console.WriteLine("------------------------------------");
                Console.WriteLine("Press 0 to end");

                inp = Console.ReadLine();

                int inpoption = 0;
                // A failed parse leaves 0, so a blank line or text such as "x" ends the loop the
                // same way as typing 0.
                int.TryParse(inp, out inpoption);

                // Numbers with no case, such as 9, match nothing, and the menu is shown again.
                switch ( inpoption )
                {
                    case 1:
                        Trans();
                        break;
                    case 2:
                        QueryTransResult();
                        break;
                    case 3:
                        QuerySerialThread();
                        break;
                    case 4:
                        StopSerialThread();
                        break;
                    case 5:
                        StartSerialThread();
                        break;
                    case 6:
                        GetLastStoredTicket();
                        break;
                    case 7:
                        // Closes the current connection first, then connects again with the same
                        // host buffer and reply buffer.
                        NativeMethods.WinHostRC_Disconnect();
                        res = NativeMethods.WinHostRC_Connect(smallbuffer, response_text);
                        if (res == 0)
                            Console.WriteLine("Belrilor Winhost connected OK  - host response:{0}", response_text);
                        else
                            Console.WriteLine("Belrilor Winhost NOT connected");
                        break;
                    case 8:
                        GetAllowedTransTab();
                        break;
                    case 0:
                        running = false;
                        break;
                }

            }

                // Waits for ENTER before the final disconnect, which runs whether or not the first
                // connect succeeded.
                Console.WriteLine("Press ENTER");
                Console.ReadLine();
                NativeMethods.WinHostRC_Disconnect();
                return;
        }
    }
}
