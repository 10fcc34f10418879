/* Stand-in for Coredll.dll, the handheld's system library (built as
 * libCoredll.so and libcoredll.so): only LineTo and GetForegroundWindow, the
 * members the test programs call. There is no screen behind it: a line drawn
 * on a device context goes out as a line of the printer's output. */
#include <stdint.h>
#include "cpout.h"

#define MAX_DC 16

/* Current position of each device context drawn on, starting at (0, 0). */
static struct { int32_t hdc, x, y; } positions[MAX_DC];
static int used;

int32_t LineTo(int32_t hdc, int32_t x, int32_t y)
{
    int i;

    for (i = 0; i < used && positions[i].hdc != hdc; i++)
        ;
    if (i == used) {
        if (used == MAX_DC)
            return 0;
        positions[used].hdc = hdc;
        positions[used].x = positions[used].y = 0;
        used++;
    }
    cp_print("line (%d,%d)-(%d,%d)", positions[i].x, positions[i].y, x, y);
    positions[i].x = x;
    positions[i].y = y;
    return 1;
}

/* No window of this process is in the foreground here. */
int32_t GetForegroundWindow(void)
{
    return 0;
}
