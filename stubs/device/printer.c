/* Stand-in for the handheld device's thermal printer (BBPrinter* of bbappapi.dll): it prints by
   appending to printer.txt in the device folder. */
#include "device.h"
#include <string.h>
#include <unistd.h>

#define ERROR_NONE 0
#define ERROR_NOT_OPENED 0xC9

static uint32_t printer;
static uint32_t density = 3, line_spacing = 24, font_type, font_set;

#define CHECK(h) if (!printer || (h) != printer) return ERROR_NOT_OPENED

uint32_t BBPrinterOpen(uint32_t reserved)
{
    char path[1024];
    FILE *f;
    (void)reserved;
    dev_file("printer.txt", path, sizeof path);
    if (!(f = fopen(path, "a"))) return 0;
    fclose(f);
    return printer = dev_new_handle();
}

uint32_t BBPrinterClose(uint32_t h) { CHECK(h); printer = 0; return ERROR_NONE; }
int BBPrinterInit(uint32_t h) { CHECK(h); return ERROR_NONE; }

uint32_t BBPrinterSetDensity(uint32_t h, uint32_t value) { CHECK(h); density = value; return ERROR_NONE; }
uint32_t BBPrinterGetDensity(uint32_t h, uint32_t *value) { CHECK(h); *value = density; return ERROR_NONE; }
uint32_t BBPrinterSetLineSpacing(uint32_t h, uint32_t value) { CHECK(h); line_spacing = value; return ERROR_NONE; }
uint32_t BBPrinterGetLineSpacing(uint32_t h, uint32_t *value) { CHECK(h); *value = line_spacing; return ERROR_NONE; }
uint32_t BBPrinterRegisterFontType(uint32_t h, uint32_t sub) { CHECK(h); font_type = sub; return ERROR_NONE; }
uint32_t BBPrinterRegisterFontFromSet(uint32_t h, uint32_t set, uint32_t sub)
{
    CHECK(h); font_set = set; font_type = sub; return ERROR_NONE;
}

int BBPrinterPrint(uint32_t h, const wchar16 *text, uint32_t option)
{
    static char buf[65536];
    size_t l;
    (void)option;
    CHECK(h);
    u16_to_u8(text, buf, sizeof buf);
    l = strlen(buf);
    if (l && buf[l - 1] == '\n') buf[l - 1] = 0;
    return dev_append("printer.txt", "%s", buf) ? ERROR_NONE : ERROR_NOT_OPENED;
}

int BBPrinterPrintBarcode(uint32_t h, const wchar16 *data, uint32_t height, uint32_t width, uint32_t system, uint32_t align)
{
    char buf[1024];
    (void)height; (void)width; (void)align;
    CHECK(h);
    u16_to_u8(data, buf, sizeof buf);
    return dev_append("printer.txt", "[barcode %u: %s]", system, buf) ? ERROR_NONE : ERROR_NOT_OPENED;
}

int BBPrinterPrintBitmap(uint32_t h, const wchar16 *file, uint32_t option)
{
    char path[1024], name[1024];
    (void)option;
    CHECK(h);
    dev_path16(file, path, sizeof path);
    if (access(path, R_OK) != 0) return 2;
    u16_to_u8(file, name, sizeof name);
    return dev_append("printer.txt", "[bitmap %s]", name) ? ERROR_NONE : ERROR_NOT_OPENED;
}

int BBPrinterWaitUntilPrintEnd(uint32_t h) { CHECK(h); return ERROR_NONE; }

int BBPrinterFeedUntilMark(uint32_t h)
{
    CHECK(h);
    return dev_append("printer.txt", "[feed until mark]") ? ERROR_NONE : ERROR_NOT_OPENED;
}
