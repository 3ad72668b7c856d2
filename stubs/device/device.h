/* Stand-in for the handheld device: helpers shared by the stand-in libraries that replace
   bbappapi.dll, bbsysapi.dll and bbcfdll.dll here. The outside world is files in the device
   folder ($SELVEMEX_DEVICE, else the current directory); strings arrive as UTF-16. */
#ifndef DEVICE_H
#define DEVICE_H
#include <stdint.h>
#include <stdio.h>

typedef uint16_t wchar16;

/* out = device folder + "/" + name */
void dev_file(const char *name, char *out, size_t n);
/* a Windows CE path such as \1.bmp names 1.bmp in the device folder */
void dev_path16(const wchar16 *path, char *out, size_t n);
/* UTF-16 to UTF-8, at most n bytes with the ending 0 */
void u16_to_u8(const wchar16 *s, char *out, size_t n);
/* UTF-8 to UTF-16, at most n units with the ending 0; gives the units written before the 0 */
size_t u8_to_u16(const char *s, wchar16 *out, size_t n);
/* append one line to a file of the device folder; 0 where it can't be written */
int dev_append(const char *name, const char *fmt, ...);
/* a file of the device folder opened for reading, its path in out; 0 where it is missing or
   still empty (its writer has not finished) */
FILE *dev_open_filled(const char *name, char *out, size_t n);
/* the next line of f, its line end cut; 0 where there is none */
int dev_readline(FILE *f, char *out, size_t n);
/* a fresh nonzero handle */
uint32_t dev_new_handle(void);
#endif
