/* Stand-in for the handheld device's system library (bbsysapi.dll): the vibration motor and the
   keypad's button mappings. */
#include "device.h"
#include <string.h>

#define BUTTONS 16
#define TEXT 256

static struct { uint32_t kind, func; int32_t key; wchar16 path[TEXT], cmd[TEXT]; } buttons[BUTTONS];

int32_t BBCDMAMotor(int32_t on) { (void)on; return 0; }

uint32_t BBButtonGetMappingCount(void) { return BUTTONS; }

static void copy16(wchar16 *to, const wchar16 *from)
{
    size_t i = 0;
    for (; from && from[i] && i < TEXT - 1; i++) to[i] = from[i];
    to[i] = 0;
}

uint32_t BBButtonSetMappingCS(uint32_t i, uint32_t kind, int32_t key, uint32_t func, const wchar16 *path, const wchar16 *cmd)
{
    if (i >= BUTTONS) return 1;
    buttons[i].kind = kind; buttons[i].key = key; buttons[i].func = func;
    copy16(buttons[i].path, path);
    copy16(buttons[i].cmd, cmd);
    return 0;
}

uint32_t BBButtonGetMappingCS(uint32_t i, uint32_t *kind, int32_t *key, uint32_t *func, wchar16 *path, wchar16 *cmd)
{
    if (i >= BUTTONS) return 1;
    *kind = buttons[i].kind; *key = buttons[i].key; *func = buttons[i].func;
    copy16(path, buttons[i].path);
    copy16(cmd, buttons[i].cmd);
    return 0;
}
