/* Stand-in for Windows CE's coredll.dll and the board's "WDT1:" watchdog driver, for running the
 * program on Linux under Mono (loaded as libcoredll.so). It is not the real device: it only keeps
 * the watchdog's state, and never times out or resets anything.
 * The board: WDT_CHIPTYPE is the chip code that the driver reports (unset: no watchdog);
 * WDT_REBOOTED=1 means that the board last came up from a watchdog reset. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_HANDLES 16
#define INVALID_HANDLE_VALUE ((intptr_t)-1)

static int open_handles[MAX_HANDLES + 1];
static int enabled, timeout;

static int env_int(const char *name)
{
    const char *value = getenv(name);
    return value ? atoi(value) : 0;
}

static int is_open(intptr_t handle)
{
    return handle >= 1 && handle <= MAX_HANDLES && open_handles[handle];
}

intptr_t CreateFileW(const char *lpFileName, uint32_t dwDesiredAccess, uint32_t dwShareMode,
                     void *lpSecurityAttributes, uint32_t dwCreationDisposition,
                     uint32_t dwFlagsAndAttributes, void *hTemplateFile)
{
    if (lpFileName && strcmp(lpFileName, "WDT1:") == 0 && env_int("WDT_CHIPTYPE") != 0)
        for (intptr_t h = 1; h <= MAX_HANDLES; h++)
            if (!open_handles[h]) {
                open_handles[h] = 1;
                return h;
            }
    return INVALID_HANDLE_VALUE;
}

int CloseHandle(intptr_t hObject)
{
    if (!is_open(hObject))
        return 0;
    open_handles[hObject] = 0;
    return 1;
}

/* The IOCTL codes of WDTCTL.cs: CTL_CODE(FILE_DEVICE_UNKNOWN, 0x900 + n, METHOD_BUFFERED, FILE_ANY_ACCESS). */
enum { WDT_ENABLE, WDT_DISABLE, WDT_STROBE, WDT_GET_TIMEOUT, WDT_SET_TIMEOUT, WDT_REBOOT,
       WDT_GET_CHIPSET_TYPE, WDT_GET_ENABLE_STATUS, WDT_GET_REBOOT_STATUS };
static const char *const read_names[] = { [WDT_GET_TIMEOUT] = "timeout", [WDT_GET_CHIPSET_TYPE] = "chip type",
    [WDT_GET_ENABLE_STATUS] = "enable status", [WDT_GET_REBOOT_STATUS] = "reboot status" };

int DeviceIoControl(intptr_t hDevice, uint32_t dwIoControlCode, void *lpInBuffer, uint32_t nInBufferSize,
                    void *lpOutBuffer, uint32_t nOutBufferSize, uint32_t *lpBytesReturned, void *lpOverlapped)
{
    uint32_t request = (dwIoControlCode - ((0x22u << 16) | (0x900u << 2))) >> 2;
    int32_t result;
    if (!is_open(hDevice) || (dwIoControlCode & 3) || request > WDT_GET_REBOOT_STATUS)
        return 0;
    switch (request) {
    case WDT_ENABLE: enabled = 1; fprintf(stderr, "WDT1: enabled\n"); return 1;
    case WDT_DISABLE: enabled = 0; fprintf(stderr, "WDT1: disabled\n"); return 1;
    case WDT_STROBE: fprintf(stderr, "WDT1: strobed\n"); return 1;
    case WDT_REBOOT: fprintf(stderr, "WDT1: reboot (test) requested\n"); return 1;
    case WDT_SET_TIMEOUT:
        if (!lpInBuffer || nInBufferSize < 4)
            return 0;
        memcpy(&timeout, lpInBuffer, 4);
        fprintf(stderr, "WDT1: timeout set to %d\n", timeout);
        return 1;
    case WDT_GET_TIMEOUT: result = timeout; break;
    case WDT_GET_CHIPSET_TYPE: result = env_int("WDT_CHIPTYPE"); break;
    case WDT_GET_ENABLE_STATUS: result = enabled; break;
    default: result = env_int("WDT_REBOOTED") == 1; break;
    }
    if (!lpOutBuffer || nOutBufferSize < 4 || !lpBytesReturned)
        return 0;
    memcpy(lpOutBuffer, &result, 4);
    *lpBytesReturned = 4;
    fprintf(stderr, "WDT1: read %s = %d\n", read_names[request], result);
    return 1;
}
