/* Stand-in for the handheld device's thermal printer (BBPrinter* of bbappapi.dll): it prints by
   appending to printer.txt in the device folder. */
#include "device.h"
#include <string.h>
#include <unistd.h>

#define ERROR_NONE 0
#define ERROR_NOT_OPENED 0xC9
#define ERROR_INVALID_PARAMETER 0x57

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

/* a bitmap file's name as given, where the file is there to print; 0 where it is missing */
static int bitmap(const wchar16 *file, char *name, size_t n)
{
    char path[1024];
    dev_path16(file, path, sizeof path);
    if (access(path, R_OK) != 0) return 0;
    u16_to_u8(file, name, n);
    return 1;
}

int BBPrinterPrintBitmap(uint32_t h, const wchar16 *file, uint32_t option)
{
    char name[1024];
    (void)option;
    CHECK(h);
    if (!bitmap(file, name, sizeof name)) return 2;
    return dev_append("printer.txt", "[bitmap %s]", name) ? ERROR_NONE : ERROR_NOT_OPENED;
}

int BBPrinterWaitUntilPrintEnd(uint32_t h) { CHECK(h); return ERROR_NONE; }

int BBPrinterFeedUntilMark(uint32_t h)
{
    CHECK(h);
    return dev_append("printer.txt", "[feed until mark]") ? ERROR_NONE : ERROR_NOT_OPENED;
}

/* the memory DC: a canvas of the given size that gathers the text and bitmaps drawn on it */
typedef struct {
    int32_t height, width, escapement, orientation, weight;
    uint8_t italic, underline, strike_out, char_set, out_precision, clip_precision, quality, pitch_and_family;
    wchar16 face_name[32];
} font_info;

static uint32_t dc_width, dc_height;
static char dc_font[128], dc_text[4096], dc_bitmaps[4096];

#define CHECK_DC(h) CHECK(h); if (!dc_width) return ERROR_INVALID_PARAMETER

int BBPrinterCreateDC(uint32_t h, uint32_t width, uint32_t height)
{
    CHECK(h);
    if (!width || !height) return ERROR_INVALID_PARAMETER;
    dc_width = width; dc_height = height;
    dc_font[0] = dc_text[0] = dc_bitmaps[0] = 0;
    return ERROR_NONE;
}

int BBPrinterSetFont(uint32_t h, const font_info *font)
{
    CHECK_DC(h);
    u16_to_u8(font->face_name, dc_font, sizeof dc_font);
    return ERROR_NONE;
}

int BBPrinterBitBlt(uint32_t h, const wchar16 *file, int32_t x, int32_t y, int32_t width, int32_t height,
                    int32_t src_x, int32_t src_y, uint32_t rop)
{
    char name[1024];
    size_t l = strlen(dc_bitmaps);
    (void)width; (void)height; (void)src_x; (void)src_y; (void)rop;
    CHECK_DC(h);
    if (!bitmap(file, name, sizeof name)) return 2;
    snprintf(dc_bitmaps + l, sizeof dc_bitmaps - l, " %s@%d,%d", name, x, y);
    return ERROR_NONE;
}

int BBPrinterDrawText(uint32_t h, const wchar16 *text, int32_t count, int32_t left, int32_t top,
                      int32_t right, int32_t bottom, uint32_t format)
{
    wchar16 part[1024];
    char drawn[2048];
    int32_t i;
    size_t l = strlen(dc_text);
    (void)left; (void)top; (void)right; (void)bottom; (void)format;
    CHECK_DC(h);
    for (i = 0; text[i] && (count < 0 || i < count) && i < 1023; i++) part[i] = text[i];
    part[i] = 0;
    u16_to_u8(part, drawn, sizeof drawn);
    snprintf(dc_text + l, sizeof dc_text - l, "%s%s", l ? " " : "", drawn);
    return ERROR_NONE;
}

int BBPrinterPrintDC(uint32_t h)
{
    CHECK_DC(h);
    return dev_append("printer.txt", "[dc %ux%u font %s text \"%s\" bitmaps%s]", dc_width, dc_height,
                      dc_font, dc_text, dc_bitmaps) ? ERROR_NONE : ERROR_NOT_OPENED;
}

int BBPrinterDeleteDC(uint32_t h) { CHECK_DC(h); dc_width = dc_height = 0; return ERROR_NONE; }
