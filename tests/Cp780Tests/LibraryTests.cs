/*
 * Drives the printer library directly through the BuiltIn printer. The tests cover a settings
 * round trip, a context's capabilities before and after a reset, a document aborted midway, and a
 * failing call reported in a message box. Each test opens its own printer handle and closes it
 * again, and the output check compares the lines written to the file NewOutput sets up.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using static CalibCs.Cp780LibCS;

namespace Cp780Tests
{
    public class LibraryTests
    {
        /// <summary>
        /// Fails the test at once if the printer cannot be opened, so later calls never run on an
        /// unset handle.
        /// </summary>
        static int OpenBuiltIn()
        {
            int hPrinter = 0;
            Assert.True(Api.CpOpenPrinter("BuiltIn", "IT3000 BuiltIn", ref hPrinter));
            return hPrinter;
        }

        [Fact]
        public void SettingsGoInAndComeBackEachFieldInItsPlace()
        {
            int hPrinter = OpenBuiltIn();
            CPDEVMODE saved = new CPDEVMODE();
            // Saves the printer's current settings so the restore below leaves them as they were
            // for the other tests.
            Api.CpDocumentProperties(0, hPrinter, saved, IntPtr.Zero, Def.CPDM_OUT_BUFFER);
            FieldInfo[] fields = typeof(CPDEVMODE).GetFields();
            CPDEVMODE input = new CPDEVMODE();
            // Gives every field a different value, 1 to 24, so a field read back from a
            // neighbour's place shows up as a mismatch.
            for (int i = 0; i < fields.Length; i++)
                fields[i].SetValue(input, (short)(i + 1));

            CPDEVMODE output = new CPDEVMODE();
            Assert.Equal(1, Api.CpDocumentProperties(0, hPrinter, output, input, Def.CPDM_IN_BUFFER | Def.CPDM_OUT_BUFFER));
            CPDEVMODE current = new CPDEVMODE();
            // Reading again with no input shows the printer kept the settings rather than only
            // echoing them into output.
            Assert.Equal(1, Api.CpDocumentProperties(0, hPrinter, current, IntPtr.Zero, Def.CPDM_OUT_BUFFER));
            Api.CpDocumentProperties(0, hPrinter, new CPDEVMODE(), saved, Def.CPDM_IN_BUFFER);
            Api.CpClosePrinter(hPrinter);

            Assert.Equal(24, fields.Length);
            for (int i = 0; i < fields.Length; i++)
            {
                Assert.Equal((short)(i + 1), fields[i].GetValue(output));
                Assert.Equal((short)(i + 1), fields[i].GetValue(current));
            }
        }

        [Fact]
        public void DeviceCapsAnswerFromTheContextAndItsReset()
        {
            int hPrinter = OpenBuiltIn();
            CPDEVMODE mode = new CPDEVMODE { dmPaperWidth = 480, dmPaperLength = 200, dmLogmmPixelsX = 8, dmLogmmPixelsY = 12 };
            int hdc = Api.CpCreateDC(hPrinter, mode);

            // The expected values match sizes in tenths of a millimetre times dots per mm: 480 × 8
            // / 10 = 384 dots across and 200 × 12 / 10 = 240 down.
            Assert.Equal(384, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_HORZRES));
            Assert.Equal(240, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_VERTRES));
            Assert.Equal(12, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_LOGMMPIXELSY));
            mode.dmPaperLength = 100;
            Assert.Equal(hdc, Api.CpResetDC(hPrinter, hdc, mode));
            // After the reset the sizes come from the new mode in millimetres: 100 / 10 = 10 and
            // 480 / 10 = 48.
            Assert.Equal(10, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_VERTSIZE));
            Assert.Equal(48, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_HORZSIZE));

            Assert.True(Api.CpDeleteDC(hPrinter, hdc));
            Assert.True(Api.CpClosePrinter(hPrinter));
            // Once the context and printer are released, the same handles only give CP_ERROR.
            Assert.Equal(Def.CP_ERROR, Api.CpGetDeviceCaps(hPrinter, hdc, Def.CP_HORZRES));
        }

        [Fact]
        public void DocumentNameArrivesAndAbortDropsTheDocument()
        {
            string output = Printer.NewOutput();
            int hPrinter = OpenBuiltIn();
            int hdc = Api.CpCreateDC(hPrinter, new CPDEVMODE { dmPaperLength = 300 });
            CPDOCINFO docInfo = new CPDOCINFO { cbSize = 136 };
            "Receipt 7".CopyTo(0, docInfo.DocName, 0, 9);

            Assert.True(Api.CpStartDoc(hPrinter, hdc, docInfo) > 0);
            Assert.Equal(1, Api.CpStartPage(hPrinter, hdc));
            Assert.Equal(1, Api.CpUnicodeOut(hPrinter, hdc, "Total", 5));
            // The last argument counts chars, not bytes: the two kanji, the space, the yen sign
            // and three digits make 7.
            Assert.Equal(1, Api.CpUnicodeOut(hPrinter, hdc, "合計 ¥500", 7));
            Assert.Equal(1, Api.CpAbortDoc(hPrinter, hdc));
            // After the abort no document is open, so ending it fails and the output has no end
            // page or end document line.
            Assert.Equal(Def.CP_ERROR, Api.CpEndDoc(hPrinter, hdc));
            Api.CpDeleteDC(hPrinter, hdc);
            Api.CpClosePrinter(hPrinter);

            Assert.Equal(new[] { "start document \"Receipt 7\"", "start page 1, length 300", "text \"Total\"", "text \"合計 ¥500\"",
                "abort document" },
                File.ReadAllLines(output));
        }

        [Fact]
        public void AFailingCallIsShownUnderItsNameAndGivesTheDefault()
        {
            // A document name one char longer than the 136-byte record holds makes CpStartDoc throw.
            CPDOCINFO docInfo = new CPDOCINFO { DocName = new char[34] };
            string shown = null;
            // While the failing call shows its box, this Windows Forms timer still ticks on the
            // same thread, closes every open form and keeps the last title it saw.
            Timer closer = new Timer { Interval = 100 };
            closer.Tick += (sender, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().ToArray())
                {
                    shown = box.Text;
                    box.Close();
                }
            };
            closer.Start();
            int result = Api.CpStartDoc(0, 0, docInfo);
            closer.Dispose();

            Assert.Equal("Info CpStartDoc()", shown);
            Assert.Equal(0, result);
        }
    }
}
