/* Stand-in for Cp780Lib.dll, the driver library of the handheld's built-in
 * printer (built as libCp780Lib.so). There is no printer here: it keeps the
 * printer's settings, its device contexts and documents, and what the printer
 * would print goes out as readable lines (see cpout.h). Only the entry points
 * that CalibCs.Cp780LibCS imports are here. */
#include <stdint.h>
#include <string.h>
#include "cpout.h"

/* The one printer known: the built-in one, by the names the programs open it by. */
#define BUILTIN_PRINTER "BuiltIn"
#define BUILTIN_PORT "IT3000 BuiltIn"

#define CP_ERROR (-1)
#define CPDM_OUT_BUFFER 0x0002
#define CPDM_IN_BUFFER 0x0008
#define CPPASSTHROGH 0
#define CPDMPAPER_FREE 0
#define CP_DT_PAGE 0x0001
#define CP_DT_LINE 0x0002
#define CP_TC_DIRECT 0x0001
#define CP_TC_DC 0x0002

/* The settings record: 24 Int16 in the order of the CPDEVMODE fields. */
#define MODE_FIELDS 24
#define PAPER_SIZE 4
#define PAPER_LENGTH 5 /* 0.1 mm */
#define PAPER_WIDTH 6 /* 0.1 mm */
#define LOGMM_PIXELS_X 11
#define LOGMM_PIXELS_Y 12

#define MAX_PRINTER 8
#define FIRST_PRINTER 100
#define MAX_DC 16
#define FIRST_DC 200

/* The built-in printer's current settings, from plain defaults: version 1,
 * size 48, portrait, free paper 100 mm long and 48 mm wide, 1 copy,
 * monochrome, 1 bit per pixel, 8 pixels per mm, density level 5 and
 * auto-loading 10. */
static int16_t settings[MODE_FIELDS] = {
    1, 48, 0, 1, CPDMPAPER_FREE, 1000, 480, 1, 0, 1, 1, 8, 8,
    0, 0, 0, 0, 4, 0, 0, 0, 10, 0, 0
};
static int printer_open[MAX_PRINTER];
static int32_t jobs;

static struct dc {
    int in_use;
    int32_t printer;
    int16_t mode[MODE_FIELDS];
    int32_t doc;  /* job id of the started document, 0 when none */
    int pages;    /* pages started in the document */
    int page;     /* page in progress, 0 between pages */
} dcs[MAX_DC];

static int printer_ok(int32_t hPrinter)
{
    return hPrinter >= FIRST_PRINTER && hPrinter < FIRST_PRINTER + MAX_PRINTER
        && printer_open[hPrinter - FIRST_PRINTER];
}

static struct dc *find_dc(int32_t hPrinter, int32_t hdc)
{
    struct dc *dc;

    if (!printer_ok(hPrinter) || hdc < FIRST_DC || hdc >= FIRST_DC + MAX_DC)
        return NULL;
    dc = &dcs[hdc - FIRST_DC];
    return dc->in_use && dc->printer == hPrinter ? dc : NULL;
}

int32_t CpOpenPrinter(const char *lpszPrinter, const char *lpszPort, int32_t *lphPrinter)
{
    int i;

    if (!lpszPrinter || !lpszPort || strcmp(lpszPrinter, BUILTIN_PRINTER) || strcmp(lpszPort, BUILTIN_PORT))
        return 0;
    for (i = 0; i < MAX_PRINTER; i++) {
        if (!printer_open[i]) {
            printer_open[i] = 1;
            *lphPrinter = FIRST_PRINTER + i;
            return 1;
        }
    }
    return 0;
}

int32_t CpClosePrinter(int32_t hPrinter)
{
    if (!printer_ok(hPrinter))
        return 0;
    printer_open[hPrinter - FIRST_PRINTER] = 0;
    return 1;
}

/* CPDM_IN_PROMPT shows nothing: there is no screen to ask on. */
int32_t CpDocumentProperties(int32_t hwnd, int32_t hPrinter, uint8_t *lpdmOutput,
                             const uint8_t *lpdmInput, int32_t fMode)
{
    if (!printer_ok(hPrinter))
        return CP_ERROR;
    if (fMode & CPDM_IN_BUFFER)
        memcpy(settings, lpdmInput, sizeof settings);
    if (fMode & CPDM_OUT_BUFFER)
        memcpy(lpdmOutput, settings, sizeof settings);
    return 1;
}

int32_t CpCreateDC(int32_t hPrinter, const uint8_t *lpInitData)
{
    int i;

    if (!printer_ok(hPrinter))
        return CP_ERROR;
    for (i = 0; i < MAX_DC && dcs[i].in_use; i++)
        ;
    if (i == MAX_DC)
        return CP_ERROR;
    memset(&dcs[i], 0, sizeof dcs[i]);
    dcs[i].in_use = 1;
    dcs[i].printer = hPrinter;
    memcpy(dcs[i].mode, lpInitData, sizeof dcs[i].mode);
    return FIRST_DC + i;
}

/* The new settings apply from the next page started. */
int32_t CpResetDC(int32_t hPrinter, int32_t hdc, const uint8_t *lpInitData)
{
    struct dc *dc = find_dc(hPrinter, hdc);

    if (!dc)
        return CP_ERROR;
    memcpy(dc->mode, lpInitData, sizeof dc->mode);
    return hdc;
}

int32_t CpDeleteDC(int32_t hPrinter, int32_t hdc)
{
    struct dc *dc = find_dc(hPrinter, hdc);

    if (!dc)
        return 0;
    dc->in_use = 0;
    return 1;
}

int32_t CpGetDeviceCaps(int32_t hPrinter, int32_t hdc, int32_t nIndex)
{
    struct dc *dc = find_dc(hPrinter, hdc);
    const int16_t *m;

    if (!dc)
        return CP_ERROR;
    m = dc->mode;
    switch (nIndex) {
    case 0: /* CP_HORZRES: pixels across */
        return m[PAPER_WIDTH] * m[LOGMM_PIXELS_X] / 10;
    case 1: /* CP_VERTRES: pixels down */
        return m[PAPER_LENGTH] * m[LOGMM_PIXELS_Y] / 10;
    case 2: /* CP_HORZSIZE: mm */
        return m[PAPER_WIDTH] / 10;
    case 3: /* CP_VERTSIZE: mm */
        return m[PAPER_LENGTH] / 10;
    case 4: /* CP_LOGPIXELSX: pixels per inch */
        return m[LOGMM_PIXELS_X] * 254 / 10;
    case 5: /* CP_LOGPIXELSY */
        return m[LOGMM_PIXELS_Y] * 254 / 10;
    case 6: /* CP_LOGMMPIXELSX */
        return m[LOGMM_PIXELS_X];
    case 7: /* CP_LOGMMPIXELSY */
        return m[LOGMM_PIXELS_Y];
    case 8: /* CP_PRINTER: free paper runs line by line */
        return m[PAPER_SIZE] == CPDMPAPER_FREE ? CP_DT_LINE : CP_DT_PAGE;
    case 9: /* CP_TEXTCAPS */
        return CP_TC_DIRECT | CP_TC_DC;
    default:
        return CP_ERROR;
    }
}

/* Writes up to count UTF-16LE units from units, ending at a 0 unit, into out
 * as a UTF-8 string; out holds 4 bytes a unit, plus 1. */
static void to_utf8(const uint8_t *units, int count, char *out)
{
    int i, n = 0;

    for (i = 0; i < count; i++) {
        uint32_t c = units[2 * i] | units[2 * i + 1] << 8;

        if (!c)
            break;
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < count) {
            uint32_t low = units[2 * i + 2] | units[2 * i + 3] << 8;

            if (low >= 0xDC00 && low < 0xE000) {
                c = 0x10000 + ((c - 0xD800) << 10) + (low - 0xDC00);
                i++;
            }
        }
        if (c < 0x80) {
            out[n++] = (char)c;
        } else if (c < 0x800) {
            out[n++] = (char)(0xC0 | c >> 6);
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            out[n++] = (char)(0xE0 | c >> 12);
            out[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else {
            out[n++] = (char)(0xF0 | c >> 18);
            out[n++] = (char)(0x80 | (c >> 12 & 0x3F));
            out[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        }
    }
    out[n] = '\0';
}

/* lpdi: cbSize (4 bytes), DocName (33 UTF-16 units), Output (33 UTF-16 units). */
int32_t CpStartDoc(int32_t hPrinter, int32_t hdc, const uint8_t *lpdi)
{
    struct dc *dc = find_dc(hPrinter, hdc);
    char name[33 * 4 + 1];

    if (!dc || dc->doc)
        return CP_ERROR;
    to_utf8(lpdi + 4, 33, name);
    dc->doc = ++jobs;
    dc->pages = 0;
    cp_print("start document \"%s\"", name);
    return dc->doc;
}

int32_t CpStartPage(int32_t hPrinter, int32_t hdc)
{
    struct dc *dc = find_dc(hPrinter, hdc);

    if (!dc || !dc->doc || dc->page)
        return CP_ERROR;
    dc->page = ++dc->pages;
    cp_print("start page %d, length %d", dc->page, dc->mode[PAPER_LENGTH]);
    return 1;
}

int32_t CpEndPage(int32_t hPrinter, int32_t hdc)
{
    struct dc *dc = find_dc(hPrinter, hdc);

    if (!dc || !dc->page)
        return CP_ERROR;
    cp_print("end page %d", dc->page);
    dc->page = 0;
    return 1;
}

/* Ends the document with its last line: "end document", or "abort document"
 * where it and all its pages are dropped unprinted. */
static int32_t close_doc(int32_t hPrinter, int32_t hdc, const char *line)
{
    struct dc *dc = find_dc(hPrinter, hdc);

    if (!dc || !dc->doc)
        return CP_ERROR;
    cp_print("%s", line);
    dc->doc = 0;
    dc->page = 0;
    return 1;
}

int32_t CpEndDoc(int32_t hPrinter, int32_t hdc)
{
    return close_doc(hPrinter, hdc, "end document");
}

int32_t CpAbortDoc(int32_t hPrinter, int32_t hdc)
{
    return close_doc(hPrinter, hdc, "abort document");
}

/* lpszString arrives as UTF-16LE: cbCount counts its units, not bytes. */
int32_t CpUnicodeOut(int32_t hPrinter, int32_t hdc, const uint8_t *lpszString, int32_t cbCount)
{
    struct dc *dc = find_dc(hPrinter, hdc);
    char text[4 * (cbCount > 0 ? cbCount : 0) + 1];

    if (!dc || !dc->page)
        return CP_ERROR;
    to_utf8(lpszString, cbCount, text);
    cp_print("text \"%s\"", text);
    return 1;
}

/* Only CPPASSTHROGH is known: cbInput bytes go to the printer as they are. */
int32_t CpExtEscape(int32_t hPrinter, int32_t hdc, int32_t nEscape, int32_t cbInput,
                    const uint8_t *lpvInData, int32_t cbOutput, uint8_t *lpvOutData)
{
    struct dc *dc = find_dc(hPrinter, hdc);
    char hex[3 * 256 + 1] = "";
    int i;

    if (!dc || !dc->doc)
        return CP_ERROR;
    if (nEscape != CPPASSTHROGH)
        return 0;
    for (i = 0; i < cbInput && i < 256; i++)
        sprintf(hex + 3 * i, " %02X", lpvInData[i]);
    cp_print("escape%s", hex);
    return cbInput;
}

/* No dialog is shown: the user is taken to pick the built-in printer and press OK. */
int32_t CpPrintDlg(int32_t hwnd, int32_t *lphPrinter, uint8_t *lpdmOutput,
                   const char *lpszPrinter, const char *lpszPort)
{
    if (!CpOpenPrinter(BUILTIN_PRINTER, BUILTIN_PORT, lphPrinter))
        return 0;
    memcpy(lpdmOutput, settings, sizeof settings);
    return 1;
}
