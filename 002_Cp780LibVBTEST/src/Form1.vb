' Prints a two-page test job through the Cp780 printer API. Both buttons run the same sequence:
' Button1 opens a fixed built-in printer by name, and Button2 lets the user pick one in a print
' dialog. The sequence reads the device settings, creates a DC with paper length 200 and draws
' lines. It then runs the first page, resets the DC to paper length 100 for a second page with
' Unicode text and raw escape bytes, and finally ends the document, deletes the DC and closes the
' printer.
Imports CalibCs.Cp780LibCS
Public Class Form1
    Inherits System.Windows.Forms.Form

    'VB.NET 上ではDllImportAttributeを使用
    <System.Runtime.InteropServices.DllImportAttribute("Coredll.dll" _
    , CharSet:=System.Runtime.InteropServices.CharSet.Ansi _
    , ExactSpelling:=True _
    , SetLastError:=True _
    , EntryPoint:="LineTo")> _
    Public Shared Function LineTo(ByVal hDC As Integer _
                            , ByVal nXEnd As Integer _
                            , ByVal nYEnd As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Supplies the owner window handle that Button2 passes to the print dialog.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("coredll" _
    , CharSet:=System.Runtime.InteropServices.CharSet.Ansi _
    , ExactSpelling:=True _
    , SetLastError:=True _
    , EntryPoint:="GetForegroundWindow")> _
    Public Shared Function GetForegroundWindow() As Integer
    End Function

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Entry point: runs the form's message loop until the form closes.
    ''' </summary>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim Ret As Integer
        Dim hDc As Integer
        Dim hPrinter As Integer

        Dim pPrinterName As String
        Dim pPortName As String

        Dim Esc(2) As Byte
        Dim Esc_Out(0) As Byte

        pPrinterName = StrDup(Def.MAX_PRINTERNAME, " ")
        pPortName = StrDup(Def.MAX_PORTNAME, " ")

        Dim cpdev As New CPDEVMODE
        Dim cpdocin As New CPDOCINFO

        ' The hPrinter set here is passed, together with the DC, to every later Cp call in this
        ' handler.
        Ret = Api.CpOpenPrinter("BuiltIn", "IT3000 BuiltIn", hPrinter)

        ' With IntPtr.Zero as input and the out-buffer mode, the current settings are read into
        ' cpdev, so only the paper length is overridden afterwards.
        Ret = Api.CpDocumentProperties(0, hPrinter, cpdev, System.IntPtr.Zero, Def.CPDM_OUT_BUFFER)
        cpdev.dmPaperLength = 200

        ' The DC is built from the modified cpdev, so the first page uses paper length 200.
        hDc = Api.CpCreateDC(hPrinter, cpdev)

        '-----------------------------------
        'ユーザーデータ

        LineTo(hDc, 100, 100)
        ' Starting from the DC's current position, these draw to (100,100), then (100,0), then
        ' back to (0,0).
        LineTo(hDc, 100, 0)
        LineTo(hDc, 0, 0)

        Ret = Api.CpStartDoc(hPrinter, hDc, cpdocin)
        Ret = Api.CpStartPage(hPrinter, hDc)

        Ret = Api.CpEndPage(hPrinter, hDc)

        cpdev.dmPaperLength = 100

        ' CpResetDC is called between EndPage and the next StartPage and returns the DC to use
        ' from now on, so hDc is replaced with paper length 100.
        hDc = Api.CpResetDC(hPrinter, hDc, cpdev)

        Ret = Api.CpStartPage(hPrinter, hDc)

        ' 10 is the character count of "UnicodeOUT".
        Ret = Api.CpUnicodeOut(hPrinter, hDc, "UnicodeOUT", 10)

        Esc(0) = 27 : Esc(1) = &H45
        ' Passing Esc(0) ByRef hands over the start of the array; the count 2 sends bytes 27 and
        ' &H45, and output length 0 requests no reply.
        Ret = Api.CpExtEscape(hPrinter, hDc, Def.CPPASSTHROGH, 2, Esc(0), 0, Esc_Out(0))

        Ret = Api.CpEndPage(hPrinter, hDc)
        '-----------------------------------
        Ret = Api.CpEndDoc(hPrinter, hDc)

        ' Teardown runs in reverse order of setup: document, then DC, then printer handle.
        Ret = Api.CpDeleteDC(hPrinter, hDc)
        Ret = Api.CpClosePrinter(hPrinter)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Ret As Integer
        Dim hDc As Integer
        Dim hPrinter As Integer
        Dim hWnd As Long

        Dim pPrinterName As String
        Dim pPortName As String

        Dim Esc(2) As Byte
        Dim Esc_Out(0) As Byte

        ' Buffers are pre-sized with spaces so the dialog has room to write the chosen names.
        pPrinterName = StrDup(Def.MAX_PRINTERNAME, " ")
        pPortName = StrDup(Def.MAX_PORTNAME, " ")

        Dim cpdev As New CPDEVMODE
        Dim cpdocin As New CPDOCINFO

        ' The handle is stored as Long and narrowed with CInt for the dialog call.
        hWnd = GetForegroundWindow()

        ' The dialog fills hPrinter, cpdev and the two 32-character name buffers; it returns 0 when
        ' cancelled or failed, and then nothing is printed.
        If Api.CpPrintDlg(CInt(hWnd), hPrinter, cpdev, pPrinterName, pPortName) = 0 Then Exit Sub

        cpdev.dmPaperLength = 200

        hDc = Api.CpCreateDC(hPrinter, cpdev)

        '-----------------------------------
        'ユーザーデータ

        LineTo(hDc, 100, 100)
        LineTo(hDc, 100, 0)
        LineTo(hDc, 0, 0)

        Ret = Api.CpStartDoc(hPrinter, hDc, cpdocin)
        Ret = Api.CpStartPage(hPrinter, hDc)

        Ret = Api.CpEndPage(hPrinter, hDc)

        cpdev.dmPaperLength = 100

        hDc = Api.CpResetDC(hPrinter, hDc, cpdev)

        Ret = Api.CpStartPage(hPrinter, hDc)

        Ret = Api.CpUnicodeOut(hPrinter, hDc, "UnicodeOUT", 10)

        Esc(0) = 27 : Esc(1) = &H45

        Ret = Api.CpExtEscape(hPrinter, hDc, Def.CPPASSTHROGH, 2, Esc(0), 0, Esc_Out(0))

        Ret = Api.CpEndPage(hPrinter, hDc)
        '-----------------------------------
        Ret = Api.CpEndDoc(hPrinter, hDc)

        Ret = Api.CpDeleteDC(hPrinter, hDc)
        Ret = Api.CpClosePrinter(hPrinter)

    End Sub
End Class
