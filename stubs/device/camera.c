/* Stand-in for the handheld device's camera (BBCamera*CS of bbcfdll.dll): it keeps the preview
   state and the settings, and a capture writes a blank white bitmap under the name it is given. */
#include "device.h"
#include <string.h>

#define SUCCESS 0
#define ERR_UNKNOWN 1
#define ERR_INVALID_HANDLE 2

enum { STOPPED, RUNNING, PAUSED };

static uint32_t camera;
static int preview, raw_preview, captured;
static uint32_t zoom, raw_zoom, flip, effect, white_balance, brightness, saturation, contrast, strobe, night;
static uint32_t capture_w, capture_h;
static char capture_file[1024];

#define CHECK(h) if (!camera || (h) != camera) return ERR_INVALID_HANDLE
#define SETTING(name, var) uint32_t name(uint32_t h, uint32_t value) { CHECK(h); var = value; return SUCCESS; }

uint32_t BBCameraOpenCS(void *window) { (void)window; preview = raw_preview = STOPPED; captured = 0; return camera = dev_new_handle(); }
uint32_t BBCameraCloseCS(uint32_t h) { CHECK(h); camera = 0; return SUCCESS; }

static uint32_t start(uint32_t h, int *state, uint32_t *zoom_of, uint32_t fl, uint32_t ef, uint32_t wb,
                      uint32_t br, uint32_t sa, uint32_t co, uint32_t zo)
{
    CHECK(h);
    flip = fl; effect = ef; white_balance = wb; brightness = br; saturation = sa; contrast = co; *zoom_of = zo;
    *state = RUNNING;
    return SUCCESS;
}

/* from -1: any state but stopped */
static uint32_t move(uint32_t h, int *state, int from, int to)
{
    CHECK(h);
    if (from != -1 ? *state != from : *state == STOPPED) return ERR_UNKNOWN;
    *state = to;
    return SUCCESS;
}

/* a preview, shown or handing over raw data: start, stop, pause, resume and zoom */
#define PREVIEW(name, state, zoom_of) \
uint32_t name##StartCS(uint32_t h, uint32_t x, uint32_t y, uint32_t w, uint32_t hh, uint32_t fl, uint32_t ef, \
                       uint32_t wb, uint32_t br, uint32_t sa, uint32_t co, uint32_t zo) \
{ \
    (void)x; (void)y; (void)w; (void)hh; \
    return start(h, &state, &zoom_of, fl, ef, wb, br, sa, co, zo); \
} \
uint32_t name##StopCS(uint32_t h) { return move(h, &state, -1, STOPPED); } \
uint32_t name##PauseCS(uint32_t h) { return move(h, &state, RUNNING, PAUSED); } \
uint32_t name##ResumeCS(uint32_t h) { return move(h, &state, PAUSED, RUNNING); } \
uint32_t name##ZoomCS(uint32_t h, uint32_t value) \
{ \
    uint32_t r = move(h, &state, -1, state); \
    if (r == SUCCESS) zoom_of = value; \
    return r; \
}

PREVIEW(BBCameraPreview, preview, zoom)
PREVIEW(BBCameraGetRawData, raw_preview, raw_zoom)

SETTING(BBCameraSetWhiteBalanceCS, white_balance)
SETTING(BBCameraSetContrastCS, contrast)
SETTING(BBCameraSetSaturationCS, saturation)
SETTING(BBCameraSetBrightnessCS, brightness)
SETTING(BBCameraSetEffectCS, effect)
SETTING(BBCameraSetFlipCS, flip)
SETTING(BBCameraSetStrobeCS, strobe)
SETTING(BBCameraNightModeCS, night)

/* a blank white 24-bit bitmap of the captured size */
static uint32_t save(void)
{
    uint32_t row = (capture_w * 3 + 3) & ~3u, size = 54 + row * capture_h, y;
    uint8_t head[54] = { 'B', 'M' }, line[4 * 8192];
    FILE *f;
    if (!(f = fopen(capture_file, "wb"))) return ERR_UNKNOWN;
    memcpy(head + 2, &size, 4);
    head[10] = 54; head[14] = 40;
    memcpy(head + 18, &capture_w, 4);
    memcpy(head + 22, &capture_h, 4);
    head[26] = 1; head[28] = 24;
    fwrite(head, 1, sizeof head, f);
    memset(line, 0xFF, row);
    for (y = 0; y < capture_h; y++) fwrite(line, 1, row, f);
    fclose(f);
    return SUCCESS;
}

uint32_t BBCameraCaptureCS(uint32_t h, uint32_t w, uint32_t hh, uint32_t quality, const wchar16 *file,
                           uint32_t rotate, uint32_t strobe_on, uint32_t save_mode, uint32_t save_file)
{
    (void)quality; (void)rotate; (void)strobe_on; (void)save_mode;
    CHECK(h);
    if (!file || w == 0 || hh == 0 || w > 8192) return ERR_UNKNOWN;
    dev_path16(file, capture_file, sizeof capture_file);
    capture_w = w; capture_h = hh;
    captured = 1;
    preview = STOPPED;
    return save_file ? save() : SUCCESS;
}

uint32_t BBCameraStoreCaptureImageCS(uint32_t h, uint32_t save_file)
{
    CHECK(h);
    if (!captured) return ERR_UNKNOWN;
    return save_file ? save() : SUCCESS;
}

uint32_t BBCameraRestartPreviewFromCaptureCS(uint32_t h) { CHECK(h); preview = RUNNING; return SUCCESS; }

uint32_t BBCameraGetAppPreviewBufferCS(uint8_t *buffer) { return camera && buffer ? SUCCESS : ERR_INVALID_HANDLE; }
