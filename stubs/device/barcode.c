/* Stand-in for the handheld device's barcode scanner (BBBarcode* of bbappapi.dll): a scan is
   barcode.txt in the device folder, its data on the first line and its symbology code on the
   second. */
#include "device.h"
#include <stdlib.h>
#include <string.h>

#define SC_ERR_NORMAL 1
#define SC_ERR_NOBUFFER 15

static int32_t scanner;
static int client_handle;
static uint8_t params[256], params_ex[256][256];

#define CHECK(h) if (!scanner || (h) != scanner) return SC_ERR_NORMAL
#define ACCEPT(name, type) int32_t name(int32_t h, type value) { (void)value; CHECK(h); return 0; }

int32_t BBBarcodeOpen(int32_t enable_trigger) { (void)enable_trigger; return scanner = (int32_t)dev_new_handle(); }
int32_t BBBarcodeClose(int32_t h) { CHECK(h); scanner = 0; client_handle = 0; return 0; }

/* a scan waits for the thread's fetch while no client window takes it */
int32_t BBBarcodeWaitReading(int32_t h)
{
    char path[1024];
    FILE *f;
    CHECK(h);
    if (client_handle || !(f = dev_open_filled("barcode.txt", path, sizeof path))) return SC_ERR_NOBUFFER;
    fclose(f);
    return 0;
}

int32_t BBBarcodeGetDecodeDataNType(int32_t h, wchar16 *buffer, uint8_t *type, int32_t size, int32_t *read)
{
    char path[1024], data[1024], code[16] = "0";
    FILE *f;
    CHECK(h);
    if (!(f = dev_open_filled("barcode.txt", path, sizeof path))) return SC_ERR_NOBUFFER;
    if (!dev_readline(f, data, sizeof data)) data[0] = 0;
    dev_readline(f, code, sizeof code);
    fclose(f);
    remove(path);
    *type = (uint8_t)atoi(code);
    *read = (int32_t)u8_to_u16(data, buffer, size);
    return 0;
}

int32_t BBBarcodeGetDecodeData(int32_t h, wchar16 *buffer, int32_t size, int32_t *read)
{
    uint8_t type;
    return BBBarcodeGetDecodeDataNType(h, buffer, &type, size, read);
}

int32_t BBBarcodeGetParameter(int32_t h, uint8_t code, uint8_t *value) { CHECK(h); *value = params[code]; return 0; }
int32_t BBBarcodeSetParameter(int32_t h, uint8_t code, uint8_t value, int32_t permanent)
{
    (void)permanent; CHECK(h); params[code] = value; return 0;
}
int32_t BBBarcodeGetParameterEx(int32_t h, uint8_t code, uint8_t extra, uint8_t *value)
{
    CHECK(h); *value = params_ex[code][extra]; return 0;
}
int32_t BBBarcodeSetParameterEx(int32_t h, uint8_t code, uint8_t extra, uint8_t value, int32_t permanent)
{
    (void)permanent; CHECK(h); params_ex[code][extra] = value; return 0;
}
int32_t BBBarcodeSetDefault(int32_t h)
{
    CHECK(h); memset(params, 0, sizeof params); memset(params_ex, 0, sizeof params_ex); return 0;
}

int32_t BBBarcodeSetClientHandle(int32_t h, void *window) { CHECK(h); client_handle = window != 0; return 0; }
int32_t BBBarcodeReleaseClientHandle(int32_t h) { CHECK(h); client_handle = 0; return 0; }
int32_t BBBarcodeGetTriggerState(int32_t h) { CHECK(h); return 0; }
int32_t BBBarcodeSetBeep(int32_t h, int32_t duration, int32_t high, int32_t count)
{
    (void)duration; (void)high; (void)count; CHECK(h); return 0;
}
ACCEPT(BBBarcodeSetLED, int32_t)
ACCEPT(BBBarcodeScanEnable, int32_t)
ACCEPT(BBBarcodeSetMode, int32_t)
ACCEPT(BBBarcodeSetTrigger, int32_t)
ACCEPT(BBBarcodeSetLaserOnTime, int32_t)
ACCEPT(BBBarcodeSetPreamble, const wchar16 *)
ACCEPT(BBBarcodeSetPostamble, const wchar16 *)
ACCEPT(BBBarcodeSetPrefix, const wchar16 *)
ACCEPT(BBBarcodeSetSuffix, const wchar16 *)
ACCEPT(BBBarcodeSetOutputMode, int32_t)
ACCEPT(BBBarcodeSetVolume, int32_t)
ACCEPT(BBBarcodeSetVirtualWedge, int32_t)
