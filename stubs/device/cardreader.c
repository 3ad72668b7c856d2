/* Stand-in for the handheld device's magnetic card reader (BBCardReader* of bbappapi.dll): a
   swipe is card.txt in the device folder, one line a track (tracks 1, 2, 3). */
#include "device.h"
#include <string.h>

static uint32_t reader;
static char tracks[3][512];

#define CHECK(h) if (!reader || (h) != reader) return 1

uint32_t BBCardReaderOpen(uint32_t reserved) { (void)reserved; return reader = dev_new_handle(); }
int32_t BBCardReaderClose(uint32_t h) { CHECK(h); reader = 0; return 0; }
uint32_t BBCardReaderStopAsyncReadData(uint32_t h) { CHECK(h); return 0; }

/* reports a swipe: takes card.txt away, once it holds something, and hands over all its
   tracks, one a line */
uint32_t BBCardReaderReadString(uint32_t h, uint32_t track, wchar16 *data)
{
    char path[1024], all[sizeof tracks + 3] = "";
    FILE *f;
    int i;
    (void)track;
    CHECK(h);
    if (!(f = dev_open_filled("card.txt", path, sizeof path))) return 1;
    for (i = 0; i < 3; i++)
        if (!dev_readline(f, tracks[i], sizeof tracks[i])) tracks[i][0] = 0;
    fclose(f);
    remove(path);
    for (i = 0; i < 3; i++)
        if (tracks[i][0]) strcat(strcat(all, *all ? "\n" : ""), tracks[i]);
    u8_to_u16(all, data, 1024);
    return 0;
}

/* the tracks of the last swipe: bit 0 for track 1, bit 1 for track 2, bit 2 for track 3 */
int32_t BBCardReaderGetReadTrack(uint32_t h, uint32_t *read)
{
    int i;
    CHECK(h);
    for (*read = 0, i = 0; i < 3; i++)
        if (tracks[i][0]) *read |= 1u << i;
    return 0;
}

uint32_t BBCardReaderReadCardData(uint32_t h, uint32_t track, wchar16 *buffer, int32_t *size)
{
    CHECK(h);
    if (track < 1 || track > 3 || !tracks[track - 1][0] || *size <= 0) return 1;
    *size = (int32_t)u8_to_u16(tracks[track - 1], buffer, *size);
    return 0;
}
