/*
 * Wraps the native Cp780Lib.dll printer library so managed code can call it. Settings travel as
 * CPDEVMODE and CPDOCINFO objects. The private inCall helpers pack these into fixed-size byte
 * buffers of 48 and 136 bytes before a native call and unpack them after it. The private dllApi
 * class holds the raw P/Invoke declarations, and the public Api methods sit between callers and
 * those declarations. A printer handle is filled in through the ref argument of CpOpenPrinter or
 * CpPrintDlg, and it is then the first argument of the later calls. Each public wrapper catches
 * any exception from its call, shows the exception text in a message box and returns false or 0,
 * so callers see a failure only as that default value.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CalibCs
{
    /// <summary>
    /// The outer class has no state and an empty constructor; all behaviour is in its nested types,
    /// and Api's members are static, so no instance is needed to print.
    /// </summary>
    public class Cp780LibCS
    {
        public Cp780LibCS()
        {

        }

        #region DeviceMode

        /// <summary>
        /// Holds 24 Int16 settings of 2 bytes each, giving the 48 bytes that length reports. The
        /// field order here is the byte order used by CPDEVMODEToByteBuf and ByteBufToCPDEVMODE, so
        /// adding, removing or reordering a field means changing length and both converters
        /// together. Because this is a class, the Api methods fill the caller's own instance in
        /// place rather than returning a new one.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class CPDEVMODE
        {
            /// <summary>
            /// A fixed constant rather than a value computed from the fields: 24 fields × 2 bytes =
            /// 48, and every Api method sizes its buffer from it.
            /// </summary>
            public int length
            {
                get
                {
                    return 48;
                }
            }
            public Int16 dmDriverVersion = 0;
            public Int16 dmSize = 0;
            public Int16 dmDriverExtra = 0;
            public Int16 dmOrientation = 0;
            public Int16 dmPaperSize = 0;
            public Int16 dmPaperLength = 0;
            public Int16 dmPaperWidth = 0;
            public Int16 dmCopies = 0;
            public Int16 dmPrintQuality = 0;
            public Int16 dmColor = 0;
            public Int16 dmBitsPerPel = 0;
            public Int16 dmLogmmPixelsX = 0;
            public Int16 dmLogmmPixelsY = 0;
            public Int16 dmCollate = 0;
            public Int16 dmDitherType = 0;
            public Int16 stSize = 0;
            public Int16 PrintSpeed = 0;
            public Int16 PrintDensity = 0;
            public Int16 PaperKind = 0;
            public Int16 bPreHeat = 0;
            public Int16 bAutoLoading = 0;
            public Int16 AutoLoading = 0;
            public Int16 bErrorContinuation = 0;
            public Int16 bMarkerDetection = 0;
        }
        #endregion

        #region DocumentInfo

        /// <summary>
        /// Its buffer layout is a 4-byte cbSize followed by DocName and then Output as UTF-16 text
        /// at 2 bytes per char, so 4 + 33×2 + 33×2 = 136, the value length returns. Replacing
        /// either array with one of another length changes where the following bytes land in that
        /// buffer.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class CPDOCINFO
        {
            public int length
            {
                get
                {
                    return 136;
                }
            }
            /// <summary>
            /// Copied into the buffer exactly as set; nothing in this file assigns it, so a caller
            /// that leaves it at 0 sends 0.
            /// </summary>
            public Int32 cbSize = 0;
            /// <summary>
            /// 33 elements, one more than MAX_DOCNAME. Unused elements stay '\0' and are still
            /// encoded, as zero bytes.
            /// </summary>
            public char[] DocName = new char[33];
            public char[] Output = new char[33];
        }
        #endregion

        #region DefConstant

        /// <summary>
        /// Named values for the native calls' arguments and the CPDEVMODE fields. Nothing in this
        /// file reads them, so any limits they express are not enforced on the managed side.
        /// </summary>
        public class Def
        {
            public const int MAX_PRINTERNAME = 32;
            public const int MAX_PORTNAME = 32;

            /// <summary>
            /// Is -1, whereas the wrappers in Api return 0 or false after a caught exception, never
            /// this value.
            /// </summary>
            public const int CP_ERROR = (-1);

            /// <summary>
            /// Orientation and colour start at 1, and their MAX_ constants equal the largest value
            /// (2). The dither, speed, density and paper-kind groups start at 0, and their MAX_
            /// constants are one past the largest value; for example PRINTSPEED runs 0–2 with
            /// MAX_PRINTSPEED 3. A range check written for one style will be off by one for the
            /// other.
            /// </summary>
            public const int CPDMORIENT_PORTRAIT = 1;
            public const int CPDMORIENT_LANDSCAPE = 2;
            public const int MAX_CPDMORIENT = 2;
            public const int CPDMPAPER_FREE = 0;
            public const int MAX_CPDMPAPER = 1;
            public const int CPDMCOLOR_MONOCHROME = 1;
            public const int CPDMCOLOR_COLOR = 2;
            public const int MAX_CPDMCOLOR = 2;
            public const int CPDMDITHER_NON = 0;
            public const int CPDMDITHER_PATTERN = 1;
            public const int CPDMDITHER_ERRORDIFFUSION = 2;
            public const int MAX_CPDMDITHER = 3;   

            /// <summary>
            /// Both are 32, one less than the 33-char arrays that CPDOCINFO allocates.
            /// </summary>
            public const int MAX_DOCNAME = 32;
            public const int MAX_OUTPUT = 32;           

            /// <summary>
            /// Within each of the CP_DT_, CP_TC_ and CPDM_ groups the values are distinct powers of
            /// two (1, 2 and 2, 4, 8), so values from one group can be combined with bitwise OR
            /// without overlapping.
            /// </summary>
            public const Int32 CP_DT_PAGE = 0x0001;
            public const Int32 CP_DT_LINE = 0x0002;
            public const Int32 CP_TC_DIRECT = 0x0001;
            public const Int32 CP_TC_DC = 0x0002;
            public const int CPDM_OUT_BUFFER = 0x0002;
            public const int CPDM_IN_PROMPT = 0x0004;
            public const int CPDM_IN_BUFFER = 0x0008;
            /// <summary>
            /// Consecutive numbers 0 to 9. CpGetDeviceCaps forwards any nIndex unchanged, so which
            /// values are accepted is decided entirely by the native library.
            /// </summary>
            public const int CP_HORZRES = 0;
            public const int CP_VERTRES = 1;
            public const int CP_HORZSIZE = 2;
            public const int CP_VERTSIZE = 3;
            public const int CP_LOGPIXELSX = 4;
            public const int CP_LOGPIXELSY = 5;
            public const int CP_LOGMMPIXELSX = 6;
            public const int CP_LOGMMPIXELSY = 7;
            public const int CP_PRINTER = 8;
            public const int CP_TEXTCAPS = 9;
            public const int CPPASSTHROGH = 0;
            public const int PRINTSPEED_FAST = 0;
            public const int PRINTSPEED_SLOW = 1;
            public const int PRINTSPEED_GRAPHIC = 2;
            public const int MAX_PRINTSPEED = 3;
            public const int DENSITY_LV1 = 0;
            public const int DENSITY_LV2 = 1;
            public const int DENSITY_LV3 = 2;
            public const int DENSITY_LV4 = 3;
            public const int DENSITY_LV5 = 4;
            public const int DENSITY_LV6 = 5;
            public const int DENSITY_LV7 = 6;
            public const int DENSITY_LV8 = 7;
            public const int DENSITY_LV9 = 8;
            public const int MAX_DENSITY = 9;
            public const int PKIND_F200U9W6 = 0;
            public const int PKIND_HS360 = 1;
            public const int PKIND_AFP235 = 2;
            public const int PKIND_HG56S = 3;
            public const int PKIND_TLC00 = 4;
            public const int MAX_PKIND = 5;
            /// <summary>
            /// Bounds for the AutoLoading setting. Neither the Api wrappers nor the converters
            /// check them, so any Int16 in that field is sent as given.
            /// </summary>
            public const int MAX_AUTOLOADING = 96;
            public const int MIN_AUTOLOADING = 10;
        }
        #endregion

        #region cpAPI

        /// <summary>
        /// Each public method here allocates any byte buffer it needs, converts the managed object
        /// into it, calls the matching dllApi declaration and, for calls that return settings,
        /// decodes the buffer back into the caller's object.
        /// </summary>
        public class Api
        {
            /// <summary>
            /// Converts between the setting classes and flat byte buffers field by field, at
            /// offsets that must stay in step with the class definitions and their length values.
            /// </summary>
            private class inCall
            {
                public inCall()
                {

                }

                /// <summary>
                /// Writes each field's two bytes in declaration order, using the machine byte order
                /// that BitConverter produces. Marshal.SizeOf on a boxed Int16 is 2, so Offset
                /// advances 0, 2, 4 … and ends at 48. ByteBuf must hold at least 48 bytes, or
                /// Array.Copy throws partway through; bytes past 48 are left untouched.
                /// </summary>
                public static void CPDEVMODEToByteBuf(CPDEVMODE CPDevMode, byte[] ByteBuf)
                {
                    int Offset = 0;

                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmDriverVersion),    0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmDriverVersion)); Offset += Marshal.SizeOf(CPDevMode.dmDriverVersion);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmSize),             0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmSize));          Offset += Marshal.SizeOf(CPDevMode.dmSize);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmDriverExtra),      0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmDriverExtra));   Offset += Marshal.SizeOf(CPDevMode.dmDriverExtra);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmOrientation),      0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmOrientation));   Offset += Marshal.SizeOf(CPDevMode.dmOrientation);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmPaperSize),        0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmPaperSize));     Offset += Marshal.SizeOf(CPDevMode.dmPaperSize);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmPaperLength),      0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmPaperLength));   Offset += Marshal.SizeOf(CPDevMode.dmPaperLength);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmPaperWidth),       0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmPaperWidth));    Offset += Marshal.SizeOf(CPDevMode.dmPaperWidth);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmCopies),           0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmCopies));        Offset += Marshal.SizeOf(CPDevMode.dmCopies);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmPrintQuality),     0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmPrintQuality));        Offset += Marshal.SizeOf(CPDevMode.dmPrintQuality);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmColor),            0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmColor));         Offset += Marshal.SizeOf(CPDevMode.dmColor);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmBitsPerPel),       0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmBitsPerPel));    Offset += Marshal.SizeOf(CPDevMode.dmBitsPerPel);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmLogmmPixelsX),     0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmLogmmPixelsX));        Offset += Marshal.SizeOf(CPDevMode.dmLogmmPixelsX);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmLogmmPixelsY),     0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmLogmmPixelsY));        Offset += Marshal.SizeOf(CPDevMode.dmLogmmPixelsY);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmCollate),          0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmCollate));        Offset += Marshal.SizeOf(CPDevMode.dmCollate);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.dmDitherType),       0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.dmDitherType));        Offset += Marshal.SizeOf(CPDevMode.dmDitherType);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.stSize),             0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.stSize));        Offset += Marshal.SizeOf(CPDevMode.stSize);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.PrintSpeed),         0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.PrintSpeed));        Offset += Marshal.SizeOf(CPDevMode.PrintSpeed);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.PrintDensity),       0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.PrintDensity));        Offset += Marshal.SizeOf(CPDevMode.PrintDensity);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.PaperKind),          0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.PaperKind));        Offset += Marshal.SizeOf(CPDevMode.PaperKind);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.bPreHeat),           0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.bPreHeat));        Offset += Marshal.SizeOf(CPDevMode.bPreHeat);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.bAutoLoading),       0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.bAutoLoading));        Offset += Marshal.SizeOf(CPDevMode.bAutoLoading);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.AutoLoading),        0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.AutoLoading));        Offset += Marshal.SizeOf(CPDevMode.AutoLoading);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.bErrorContinuation), 0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.bErrorContinuation));        Offset += Marshal.SizeOf(CPDevMode.bErrorContinuation);
                    Array.Copy(BitConverter.GetBytes(CPDevMode.bMarkerDetection),   0, ByteBuf, Offset, Marshal.SizeOf(CPDevMode.bMarkerDetection));        Offset += Marshal.SizeOf(CPDevMode.bMarkerDetection);
                }



                /// <summary>
                /// Puts cbSize in bytes 0–3, then encodes every char of DocName and then of Output
                /// as little-endian UTF-16. GetBytes returns the number of bytes it wrote, so with
                /// the default 33-char arrays Offset moves 4 → 70 → 136, exactly filling the
                /// buffer. If the two arrays together need more than the 132 bytes left after
                /// cbSize, GetBytes throws because the destination is too small.
                /// </summary>
                public static void CPDOCINFOToByteBuf(CPDOCINFO CPDocInfo, byte[] ByteBuf)
                {
                    int Offset = 0;

                    Array.Copy(BitConverter.GetBytes(CPDocInfo.cbSize), 0, ByteBuf, Offset, Marshal.SizeOf(CPDocInfo.cbSize));          Offset += Marshal.SizeOf(CPDocInfo.cbSize);
                    Offset += System.Text.Encoding.Unicode.GetBytes(CPDocInfo.DocName, 0, CPDocInfo.DocName.Length, ByteBuf, Offset);
                    Offset += System.Text.Encoding.Unicode.GetBytes(CPDocInfo.Output, 0, CPDocInfo.Output.Length, ByteBuf, Offset);
                }

                /// <summary>
                /// Reads 2 bytes per field at offsets 0 to 46, in the same order CPDEVMODEToByteBuf
                /// writes them, and overwrites every field of CPDevMode. The object is therefore
                /// only as meaningful as what the native call left in the buffer; a zeroed buffer
                /// sets every field to 0.
                /// </summary>
                public static void ByteBufToCPDEVMODE(byte[] ByteBuf, CPDEVMODE CPDevMode)
                {
                    int Offset = 0;

                    CPDevMode.dmDriverVersion = BitConverter.ToInt16(ByteBuf, Offset);    Offset += 2;
                    CPDevMode.dmSize = BitConverter.ToInt16(ByteBuf, Offset);             Offset += 2;
                    CPDevMode.dmDriverExtra = BitConverter.ToInt16(ByteBuf, Offset);   Offset += 2;
                    CPDevMode.dmOrientation = BitConverter.ToInt16(ByteBuf, Offset);   Offset += 2;
                    CPDevMode.dmPaperSize = BitConverter.ToInt16(ByteBuf, Offset);     Offset += 2;
                    CPDevMode.dmPaperLength = BitConverter.ToInt16(ByteBuf, Offset);   Offset += 2;
                    CPDevMode.dmPaperWidth = BitConverter.ToInt16(ByteBuf, Offset);    Offset += 2;
                    CPDevMode.dmCopies = BitConverter.ToInt16(ByteBuf, Offset);        Offset += 2;
                    CPDevMode.dmPrintQuality = BitConverter.ToInt16(ByteBuf, Offset);     Offset += 2;
                    CPDevMode.dmColor = BitConverter.ToInt16(ByteBuf, Offset);         Offset += 2;
                    CPDevMode.dmBitsPerPel = BitConverter.ToInt16(ByteBuf, Offset);    Offset += 2;
                    CPDevMode.dmLogmmPixelsX = BitConverter.ToInt16(ByteBuf, Offset);  Offset += 2;
                    CPDevMode.dmLogmmPixelsY = BitConverter.ToInt16(ByteBuf, Offset);  Offset += 2;
                    CPDevMode.dmCollate = BitConverter.ToInt16(ByteBuf, Offset);       Offset += 2;
                    CPDevMode.dmDitherType = BitConverter.ToInt16(ByteBuf, Offset);       Offset += 2;
                    CPDevMode.stSize = BitConverter.ToInt16(ByteBuf, Offset);          Offset += 2;
                    CPDevMode.PrintSpeed = BitConverter.ToInt16(ByteBuf, Offset);      Offset += 2;
                    CPDevMode.PrintDensity = BitConverter.ToInt16(ByteBuf, Offset);    Offset += 2;
                    CPDevMode.PaperKind = BitConverter.ToInt16(ByteBuf, Offset);       Offset += 2;
                    CPDevMode.bPreHeat = BitConverter.ToInt16(ByteBuf, Offset);        Offset += 2;
                    CPDevMode.bAutoLoading = BitConverter.ToInt16(ByteBuf, Offset);    Offset += 2;
                    CPDevMode.AutoLoading = BitConverter.ToInt16(ByteBuf, Offset);     Offset += 2;
                    CPDevMode.bErrorContinuation = BitConverter.ToInt16(ByteBuf, Offset);     Offset += 2;
                    CPDevMode.bMarkerDetection = BitConverter.ToInt16(ByteBuf, Offset);       Offset += 2;
                }
            }

            /// <summary>
            /// Raw declarations for Cp780Lib.dll, resolved the first time each function is called.
            /// A missing DLL or entry point shows up as an exception, which the Api wrappers catch.
            /// No CharSet or calling convention is given, so the runtime defaults apply, including
            /// marshalling each bool return as a 4-byte Win32 BOOL.
            /// </summary>
            private class dllApi
            {
                /// <summary>
                /// lphPrinter is passed by reference, so the native function writes the new handle
                /// straight into the caller's variable.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static bool CpOpenPrinter(
                    [MarshalAs(UnmanagedType.LPTStr)] string lpszPrinter,
                    [MarshalAs(UnmanagedType.LPTStr)] string lpszPort,
                    ref Int32 lphPrinter);

                [DllImport("Cp780Lib.dll")]
                public extern static bool CpClosePrinter(
                    Int32 hPrinter);

                /// <summary>
                /// Both arrays are marked In and Out, so bytes the native side writes into them are
                /// copied back into the managed arrays after the call returns.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static int CpDocumentProperties(
                    Int32 hwnd,
                    Int32 hPrinter,
                    [In, Out] byte[] lpdmOutput,
                    [In, Out] byte[] lpdmInput,
                    Int32 fMode);

                /// <summary>
                /// The same export is declared again with an IntPtr in place of the input array, so
                /// a raw pointer such as IntPtr.Zero can be passed instead of a buffer.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static int CpDocumentProperties(
                    Int32 hwnd,
                    Int32 hPrinter,
                    [In, Out] byte[] lpdmOutput,
                    IntPtr NullPtr,
                    Int32 fMode);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpCreateDC(
                    Int32 hPrinter,
                    [In, Out] byte[] lpInitData);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpResetDC(
                    Int32 hPrinter,
                    Int32 hdc,
                    [In, Out] byte[] lpInitData);

                [DllImport("Cp780Lib.dll")]
                public extern static Boolean CpDeleteDC(
                    Int32 hPrinter,
                    Int32 hdc);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpGetDeviceCaps(
                    Int32 hPrinter,
                    Int32 hdc,
                    Int32 nIndex);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpStartDoc(
                    Int32 hPrinter,
                    Int32 hdc,
                    [In, Out] byte[] lpdi);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpAbortDoc(
                    Int32 hPrinter,
                    Int32 hdc);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpStartPage(
                    Int32 hPrinter,
                    Int32 hdc);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpEndDoc(
                    Int32 hPrinter,
                    Int32 hdc);

                [DllImport("Cp780Lib.dll")]
                public extern static int CpEndPage(
                    Int32 hPrinter,
                    Int32 hdc);

                /// <summary>
                /// The string is passed as a pointer to UTF-16 text. cbCount travels separately and
                /// is not derived from the string, so its meaning and limit are set by the native
                /// function.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static int CpUnicodeOut(
                    Int32 hPrinter,
                    Int32 hdc,
                    [In, Out, MarshalAs(UnmanagedType.LPWStr)] string lpszString,
                    Int32 cbCount);

                /// <summary>
                /// Each ref byte passes the address of one byte. Passing ref to the first element
                /// of an array gives the native side the start of that array, and cbInput and
                /// cbOutput tell it how many bytes it may read or write there.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static int CpExtEscape(
                    Int32 hPrinter,
                    Int32 hdc,
                    Int32 nEscape,
                    Int32 cbInput,
                    [In, Out] ref byte lpvInData,
                    Int32 cbOutput,
                    [In, Out] ref byte lpvOutData);

                /// <summary>
                /// Returns a printer handle through lphPrinter and a settings buffer through
                /// lpdmOutput in one call, while the two strings go in only.
                /// </summary>
                [DllImport("Cp780Lib.dll")]
                public extern static int CpPrintDlg(
                    Int32 hwnd,
                    ref Int32 lphPrinter,
                    [In, Out] byte[] lpdmOutput,
                    [MarshalAs(UnmanagedType.LPTStr)] string lpszPrinter,
                    [MarshalAs(UnmanagedType.LPTStr)] string lpszPort);

            }

            /// <summary>
            /// On success lphPrinter holds the handle the other Api calls take as hPrinter. A false
            /// result covers both a native failure and an exception caught here.
            /// </summary>
            public static bool CpOpenPrinter(
                    string lpszPrinter,
                    string lpszPort,
                    ref Int32 lphPrinter)
            {
                // Starts false so that the exception path reports failure.
                bool blRet = false;
                try 
                { 
                    blRet = dllApi.CpOpenPrinter(lpszPrinter, lpszPort, ref lphPrinter); 
                }
                catch (Exception e) 
                {
                    // MessageBox.Show blocks the calling thread until the user closes the box, so
                    // the wrapper does not return until then.
                    MessageBox.Show(e.ToString(), "Info CpOpenPrinter()");
                }

                return blRet;
            }



            /// <summary>
            /// Forwards the handle and returns the native result, or false after a caught
            /// exception.
            /// </summary>
            public static bool CpClosePrinter(
                    int hPrinter)
            {
                bool blRet = false;
                try 
                { 
                    blRet = dllApi.CpClosePrinter(hPrinter);
                }
                catch (Exception e) 
                {
                    MessageBox.Show(e.ToString(), "Info CpClosePrinter()");
                }

                return blRet;
            }



            /// <summary>
            /// Packs lpdmInput into a 48-byte buffer and gives the native function a zeroed 48-byte
            /// output buffer. After the call returns, it decodes that output buffer into
            /// lpdmOutput. Both buffers are created before the try, so a null lpdmInput or
            /// lpdmOutput throws NullReferenceException out of this method rather than reaching the
            /// message box. lpdmOutput is overwritten even if the native side wrote nothing, and in
            /// that case every field becomes 0.
            /// </summary>
            public static int CpDocumentProperties(
                    int hwnd,
                    int hPrinter,
                    CPDEVMODE lpdmOutput,
                    CPDEVMODE lpdmInput,
                    int fMode)
            {
                // 0 is what an exception produces, and a native call that itself returns 0 looks
                // the same to the caller.
                int iRet = 0;
                byte[] ByteBuf_Input = new byte[lpdmInput.length];
                byte[] ByteBuf_Output = new byte[lpdmOutput.length];
                try 
                {
                    inCall.CPDEVMODEToByteBuf(lpdmInput, ByteBuf_Input);
                    iRet = dllApi.CpDocumentProperties(hwnd, hPrinter, ByteBuf_Output, ByteBuf_Input, fMode);
                    inCall.ByteBufToCPDEVMODE(ByteBuf_Output, lpdmOutput);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpDocumentProperties()");
                }

                return iRet;
            }

            
            /// <summary>
            /// Sends NullPtr in place of the input settings, unchanged, so nothing is packed. Only
            /// the output buffer is allocated and decoded into lpdmOutput, and null and exception
            /// handling work as in the other overload.
            /// </summary>
            public static int CpDocumentProperties(
                    int hwnd,
                    int hPrinter,
                    CPDEVMODE lpdmOutput,
                    IntPtr NullPtr,
                    int fMode)
            {
                int iRet = 0;
                byte[] ByteBuf_Output = new byte[lpdmOutput.length];
                try 
                {
                    iRet = dllApi.CpDocumentProperties(hwnd, hPrinter, ByteBuf_Output, NullPtr, fMode);
                    inCall.ByteBufToCPDEVMODE(ByteBuf_Output, lpdmOutput);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpDocumentProperties()");
                }

                return iRet;
            }

            
            /// <summary>
            /// Packs lpInitData into 48 bytes and returns the native int. The buffer is not decoded
            /// afterwards, so anything the native side writes into it does not reach lpInitData.
            /// </summary>
            public static int CpCreateDC(
                    int hPrinter,
                    CPDEVMODE lpInitData)
            {
                int iRet = 0;
                byte[] ByteBuf = new byte[lpInitData.length];
                try 
                {
                    inCall.CPDEVMODEToByteBuf(lpInitData, ByteBuf);
                    iRet = dllApi.CpCreateDC(hPrinter, ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpCreateDC()");
                }

                return iRet;
            }



            /// <summary>
            /// Works like CpCreateDC but also forwards hdc. The packed buffer is likewise sent
            /// without being read back.
            /// </summary>
            public static int CpResetDC(
                    int hPrinter,
                    int hdc,
                    CPDEVMODE lpInitData)
            {
                int iRet = 0;
                byte[] ByteBuf = new byte[lpInitData.length];
                try 
                {
                    inCall.CPDEVMODEToByteBuf(lpInitData, ByteBuf);
                    iRet = dllApi.CpResetDC(hPrinter, hdc, ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpResetDC()");
                }

                return iRet;
            }


            /// <summary>
            /// false comes back either from the native function or after a caught exception.
            /// </summary>
            public static bool CpDeleteDC(
                    int hPrinter,
                    int hdc)
            {
                bool blRet = false;
                try
                {
                    blRet = dllApi.CpDeleteDC(hPrinter, hdc);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpDeleteDC()");
                }

                return blRet;
            }


            /// <summary>
            /// nIndex is forwarded unchanged. A capability whose real value is 0 cannot be told
            /// apart here from a call that threw.
            /// </summary>
            public static int CpGetDeviceCaps(
                    int hPrinter,
                    int hdc,
                    int nIndex)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpGetDeviceCaps(hPrinter, hdc, nIndex);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpGetDeviceCaps()");
                }

                return iRet;
            }


            /// <summary>
            /// Packs lpdi into 136 bytes as cbSize plus the two encoded char arrays. If those
            /// arrays are too long for the buffer, the encoding throws inside the try, the native
            /// call is skipped and 0 is returned. A null lpdi throws before the try.
            /// </summary>
            public static int CpStartDoc(
                    int hPrinter,
                    int hdc,
                    CPDOCINFO lpdi)
            {
                int iRet = 0;
                byte[] ByteBuf = new byte[lpdi.length];
                try
                {
                    inCall.CPDOCINFOToByteBuf(lpdi, ByteBuf);
                    iRet = dllApi.CpStartDoc(hPrinter, hdc, ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpStartDoc()");
                }

                return iRet;
            }


            /// <summary>
            /// This wrapper and those for CpEndDoc, CpStartPage and CpEndPage only forward the two
            /// handles. Each returns the native int, or 0 after a caught exception.
            /// </summary>
            public static int CpAbortDoc(
                    int hPrinter,
                    int hdc)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpAbortDoc(hPrinter, hdc);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpAbortDoc()");
                }

                return iRet;
            }


            public static int CpEndDoc(
                    int hPrinter,
                    int hdc)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpEndDoc(hPrinter, hdc);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpEndDoc()");
                }

                return iRet;
            }


            public static int CpStartPage(
                    int hPrinter,
                    int hdc)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpStartPage(hPrinter, hdc);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpStartPage()");
                }

                return iRet;
            }


            public static int CpEndPage(
                    int hPrinter,
                    int hdc)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpEndPage(hPrinter, hdc);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpEndPage()");
                }

                return iRet;
            }


            /// <summary>
            /// The wrapper does not compare cbCount with lpszString.Length; both are passed through
            /// as given.
            /// </summary>
            public static int CpUnicodeOut(
                    int hPrinter,
                    int hdc,
                    string lpszString,
                    int cbCount)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpUnicodeOut(hPrinter, hdc, lpszString, cbCount);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpUnicodeOut()");
                }

                return iRet;
            }


            /// <summary>
            /// Because both byte arguments are ref, the native function reads from and writes into
            /// the caller's memory directly, and no copy or decoding happens here afterwards.
            /// </summary>
            public static int CpExtEscape(
                    int hPrinter, 
                    int hdc, 
                    int nEscape,
                    int cbInput,
                    ref byte lpvInData,
                    int cbOutput,
                    ref byte lpvOutData)
            {
                int iRet = 0;
                try
                {
                    iRet = dllApi.CpExtEscape(hPrinter, hdc, nEscape, cbInput, ref lpvInData, cbOutput, ref lpvOutData);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpExtEscape()");
                }

                return iRet;
            }

            /// <summary>
            /// Gives the native dialog a zeroed 48-byte buffer, then decodes what it wrote into
            /// lpdmOutput and leaves the handle in lphPrinter. lpszPrinter and lpszPort are input
            /// only, so a printer or port chosen in the dialog is not returned through them.
            /// </summary>
            public static int CpPrintDlg(
                    int hwnd,
                    ref Int32 lphPrinter,
                    CPDEVMODE lpdmOutput,
                    string lpszPrinter,
                    string lpszPort)
            {
                int iRet = 0;

                // Allocated before the try, so a null lpdmOutput throws out of the method instead
                // of showing the message box.
                byte[] ByteBuf_Output = new byte[lpdmOutput.length];
                try
                {
                    iRet = dllApi.CpPrintDlg(hwnd, ref lphPrinter, ByteBuf_Output, lpszPrinter, lpszPort);
                    inCall.ByteBufToCPDEVMODE(ByteBuf_Output, lpdmOutput);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info CpPrintDlg()");
                }

                return iRet;
            }

        }
        #endregion
    }
}
