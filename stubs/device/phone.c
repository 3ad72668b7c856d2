/* Stand-in for the handheld device's CDMA phone modem (BBPhone* and the CDMA program calls of
   bbappapi.dll): received messages come from sms-in.txt in the device folder, one a line as
   number<TAB>text, and sent ones are appended to sms-out.txt in the same form. */
#include "device.h"
#include <string.h>
#include <sys/stat.h>
#include <time.h>

#define TRUE 1
#define FALSE 0
#define NAMS 4
#define TEXT 256

typedef struct { uint16_t year, month, day_of_week, day, hour, minute, second, milliseconds; } systemtime;

static uint32_t phone, traffic, wakeup;
static char call_number[TEXT], sender[TEXT], timt[TEXT], prgm_path[TEXT], prgm_mutex[TEXT];
static uint32_t mute, volume = 3, sms_volume = 3, ring_volume = 3, auto_answer, vocoder, nam;
static uint32_t accolc, use_prl, channel_fix, channel, dtmf_on = 95, dtmf_off = 60, messages_read;
static struct { char info[TEXT], mdn[TEXT], msin[TEXT], mcc[TEXT], mnc[TEXT]; } nams[NAMS];

#define CHECK(h) if (!phone || (h) != phone) return FALSE
#define SET(name, var) int32_t name(uint32_t h, uint32_t v) { CHECK(h); var = v; return TRUE; }
#define GET(name, var) int32_t name(uint32_t h, uint32_t *v) { CHECK(h); *v = var; return TRUE; }
#define SET_NAM(name, field) int32_t name(uint32_t h, const wchar16 *s, uint32_t n) \
    { CHECK(h); if (n >= NAMS) return FALSE; u16_to_u8(s, nams[n].field, TEXT); return TRUE; }
#define GET_NAM(name, field) int32_t name(uint32_t h, wchar16 *d, uint32_t size, uint32_t n) \
    { CHECK(h); return n < NAMS && put(d, size, nams[n].field); }
#define ACCEPT(name) int32_t name(uint32_t h, const wchar16 *s) { (void)s; CHECK(h); return TRUE; }

/* writes a getter's answer into the caller's buffer, at most size units with the ending 0 */
static int put(wchar16 *dest, uint32_t size, const char *text)
{
    if (!dest || !size) return FALSE;
    u8_to_u16(text, dest, size);
    return TRUE;
}

static void to_systemtime(time_t t, systemtime *st)
{
    struct tm tm;
    localtime_r(&t, &tm);
    st->year = tm.tm_year + 1900; st->month = tm.tm_mon + 1; st->day_of_week = tm.tm_wday;
    st->day = tm.tm_mday; st->hour = tm.tm_hour; st->minute = tm.tm_min; st->second = tm.tm_sec;
    st->milliseconds = 0;
}

/* message i of sms-in.txt, or with i -1 their count */
static int message(int i, char *number, char *text, systemtime *st)
{
    char path[1024], line[2 * TEXT], *tab;
    struct stat sb;
    int n = 0;
    FILE *f;
    dev_file("sms-in.txt", path, sizeof path);
    if (!(f = fopen(path, "r"))) return i < 0 ? 0 : FALSE;
    while (dev_readline(f, line, sizeof line) && n++ != i) ;
    fclose(f);
    if (i < 0) return n;
    if (n <= i) return FALSE;
    tab = strchr(line, '\t');
    if (tab) *tab++ = 0;
    snprintf(number, TEXT, "%.255s", line);
    snprintf(text, 2 * TEXT, "%s", tab ? tab : "");
    stat(path, &sb);
    to_systemtime(sb.st_mtime, st);
    return TRUE;
}

static int read_sms(int i, systemtime *st, wchar16 *callback, uint32_t callback_size, wchar16 *msg, uint32_t msg_size)
{
    char number[TEXT], text[2 * TEXT];
    if (!message(i, number, text, st)) return FALSE;
    strcpy(sender, number);
    return put(callback, callback_size, number) && put(msg, msg_size, text);
}

uint32_t BBPhoneOpen(uint32_t window, uint32_t code, uint32_t wait, uint32_t *result, uint32_t reserved)
{
    (void)window; (void)code; (void)wait; (void)reserved;
    *result = 0;
    messages_read = 0; /* each session reads sms-in.txt from its first message */
    sender[0] = 0;
    return phone = dev_new_handle();
}
uint32_t BBPhoneClose(uint32_t h) { CHECK(h); phone = traffic = 0; return TRUE; }

int32_t BBPhoneSetNotify(uint32_t h, uint32_t index, uint32_t value) { (void)index; (void)value; CHECK(h); return TRUE; }
int32_t BBPhoneUILoad(uint32_t h, int32_t load) { (void)load; CHECK(h); return TRUE; }
int32_t BBPhoneGetModemState(uint32_t h, uint32_t *state) { CHECK(h); *state = traffic ? 2 : 1; return TRUE; }
int32_t BBPhoneGetRfSts(uint32_t h, wchar16 *d, uint32_t size) { CHECK(h); return put(d, size, "ON"); }
int32_t BBPhoneGetPrev(uint32_t h, uint32_t *prev) { CHECK(h); *prev = 0; return TRUE; }

int32_t BBPhoneCallUp(uint32_t h, const wchar16 *number)
{
    CHECK(h);
    if (traffic || !number || !*number) return FALSE;
    u16_to_u8(number, call_number, TEXT);
    return traffic = TRUE;
}
int32_t BBPhonePickUp(uint32_t h) { CHECK(h); return traffic = TRUE; }
int32_t BBPhoneHangUp(uint32_t h) { CHECK(h); traffic = 0; call_number[0] = 0; return TRUE; }
int32_t BBPhoneIsTraffic(uint32_t h, uint32_t *rssi_grade, int32_t *is_traffic)
{
    CHECK(h); *rssi_grade = 4; *is_traffic = traffic; return TRUE;
}
int32_t BBPhoneAnotherCall(uint32_t h, const wchar16 *number) { CHECK(h); return traffic && number && *number; }
int32_t BBPhoneConferenceCall(uint32_t h, const wchar16 *number) { CHECK(h); return traffic && number && *number; }
ACCEPT(BBPhoneSendDTMF)
int32_t BBPhoneSetDTMFTIME(uint32_t h, uint32_t on, uint32_t off) { CHECK(h); dtmf_on = on; dtmf_off = off; return TRUE; }
int32_t BBPhoneSetTIMT(uint32_t h, const wchar16 *s) { CHECK(h); u16_to_u8(s, timt, TEXT); return TRUE; }

int32_t BBPhoneSendSMS(uint32_t h, const wchar16 *number, const wchar16 *callback, const wchar16 *msg, uint32_t priority)
{
    char to[TEXT], text[4 * TEXT];
    (void)callback; (void)priority;
    CHECK(h);
    u16_to_u8(number, to, sizeof to);
    u16_to_u8(msg, text, sizeof text);
    return *to && dev_append("sms-out.txt", "%s\t%s", to, text);
}
int32_t BBPhoneReadNewSMS(uint32_t h, systemtime *st, wchar16 *callback, uint32_t callback_size, wchar16 *msg, uint32_t msg_size)
{
    CHECK(h);
    if (!read_sms(messages_read, st, callback, callback_size, msg, msg_size)) return FALSE;
    messages_read++;
    return TRUE;
}
int32_t BBPhoneReadOldSMS(uint32_t h, uint32_t i, systemtime *st, wchar16 *callback, uint32_t callback_size, wchar16 *msg, uint32_t msg_size)
{
    CHECK(h);
    return i < messages_read && read_sms(i, st, callback, callback_size, msg, msg_size);
}
int32_t BBPhoneReadVoiceSMS(uint32_t h, systemtime *st, wchar16 *callback, uint32_t n, wchar16 *msg, uint32_t m, uint32_t *ti)
{
    (void)st; (void)callback; (void)n; (void)msg; (void)m; (void)ti;
    CHECK(h);
    return FALSE;
}
int32_t BBPhoneGetRcvMsgCount(uint32_t h, uint32_t *count, uint32_t *unread)
{
    CHECK(h);
    *count = message(-1, 0, 0, 0);
    *unread = *count > messages_read ? *count - messages_read : 0;
    return TRUE;
}
int32_t BBPhoneGetSender(uint32_t h, wchar16 *d, uint32_t size) { CHECK(h); return put(d, size, sender); }
int32_t BBPhoneGetCallbackNumber(uint32_t h, wchar16 *d, uint32_t size) { CHECK(h); return put(d, size, sender); }

SET(BBPhoneSetMikeMute, mute)
GET(BBPhoneGetMikeMute, mute)
SET(BBPhoneSetVolume, volume)
GET(BBPhoneGetVolume, volume)
SET(BBPhoneSetSMSVolume, sms_volume)
GET(BBPhoneGetSMSVolume, sms_volume)
SET(BBPhoneSetRingVolume, ring_volume)
GET(BBPhoneGetRingVolume, ring_volume)
SET(BBPhoneSetAutoAnswer, auto_answer)
GET(BBPhoneGetAutoAnswer, auto_answer)
SET(BBPhoneSetVocoderMode, vocoder)
GET(BBPhoneGetVocoderMode, vocoder)
SET(BBPhoneSetACCOLC, accolc)
GET(BBPhoneGetACCOLC, accolc)
SET(BBPhoneSetUsePRL, use_prl)
GET(BBPhoneGetUsePRL, use_prl)
SET(BBPhoneSetChannelFixEnable, channel_fix)
GET(BBPhoneGetChannelFixEnable, channel_fix)
SET(BBPhoneChannelFixSet, channel)
GET(BBPhoneGetNAM, nam)
int32_t BBPhoneSetNAM(uint32_t h, uint32_t n) { CHECK(h); if (n >= NAMS) return FALSE; nam = n; return TRUE; }

int32_t BBPhoneGetNamName(uint32_t h, wchar16 *d, uint32_t size)
{
    char name[8];
    CHECK(h);
    snprintf(name, sizeof name, "NAM%u", nam + 1);
    return put(d, size, name);
}
int32_t BBPhoneSetNamInfo(uint32_t h, uint32_t n, const wchar16 *s)
{
    CHECK(h); if (n >= NAMS) return FALSE; u16_to_u8(s, nams[n].info, TEXT); return TRUE;
}
int32_t BBPhoneGetNamInfo(uint32_t h, uint32_t n, wchar16 *d, uint32_t size) { CHECK(h); return n < NAMS && put(d, size, nams[n].info); }
SET_NAM(BBPhoneSetMDN, mdn)
GET_NAM(BBPhoneGetMDN, mdn)
SET_NAM(BBPhoneSetMSIN, msin)
GET_NAM(BBPhoneGetMSIN, msin)
SET_NAM(BBPhoneSetMCC, mcc)
GET_NAM(BBPhoneGetMCC, mcc)
SET_NAM(BBPhoneSetMNC, mnc)
GET_NAM(BBPhoneGetMNC, mnc)

/* the IMSI is that of the selected NAM */
int32_t BBPhoneSetIMSI(uint32_t h, const wchar16 *mdn, const wchar16 *msin, const wchar16 *mcc, const wchar16 *mnc)
{
    CHECK(h);
    u16_to_u8(mdn, nams[nam].mdn, TEXT); u16_to_u8(msin, nams[nam].msin, TEXT);
    u16_to_u8(mcc, nams[nam].mcc, TEXT); u16_to_u8(mnc, nams[nam].mnc, TEXT);
    return TRUE;
}
int32_t BBPhoneGetIMSI(uint32_t h, wchar16 *mdn, uint32_t mdn_size, wchar16 *msin, uint32_t msin_size,
                       wchar16 *mcc, uint32_t mcc_size, wchar16 *mnc, uint32_t mnc_size)
{
    CHECK(h);
    return put(mdn, mdn_size, nams[nam].mdn) && put(msin, msin_size, nams[nam].msin)
        && put(mcc, mcc_size, nams[nam].mcc) && put(mnc, mnc_size, nams[nam].mnc);
}
int32_t BBPhoneGetPhoneNumber(uint32_t h, wchar16 *d, uint32_t size) { CHECK(h); return put(d, size, nams[nam].mdn); }

int32_t BBPhoneGetModemVersion(uint32_t h, wchar16 *d, uint32_t size) { CHECK(h); return put(d, size, "device stand-in 1.0"); }
int32_t BBPhoneGetTime(uint32_t h, systemtime *st) { CHECK(h); to_systemtime(time(0), st); return TRUE; }
int32_t BBPhoneIsRegistered(uint32_t h, uint32_t *registered) { CHECK(h); *registered = 1; return TRUE; }
int32_t BBPhoneGetStateInfo(uint32_t h, wchar16 *d, uint32_t size)
{
    char info[2 * TEXT];
    CHECK(h);
    snprintf(info, sizeof info, traffic ? "TRAFFIC %s" : "IDLE", call_number);
    return put(d, size, info);
}
int32_t BBPhoneGetRSSI(uint32_t h, uint32_t *rssi) { CHECK(h); *rssi = 75; return TRUE; }
uint32_t BBPhoneGetServiceProvider(uint32_t h) { CHECK(h); return 1; }
ACCEPT(BBPhoneSimpleNaming)
int32_t BBPhoneNamingEnter(uint32_t h) { CHECK(h); return TRUE; }
int32_t BBPhoneNamingExit(uint32_t h) { CHECK(h); return TRUE; }
int32_t BBPhoneModemInitial(uint32_t h) { CHECK(h); traffic = 0; call_number[0] = 0; return TRUE; }
int32_t BBPhoneWakeUpMonitoringStart(uint32_t h, uint32_t window, uint32_t code) { (void)window; (void)code; CHECK(h); return wakeup = TRUE; }
int32_t BBPhoneWakeUpMonitoringStop(uint32_t h) { CHECK(h); if (!wakeup) return FALSE; wakeup = FALSE; return TRUE; }

int32_t BBGetCdmaPrgmMutex(wchar16 *d, uint32_t size) { return put(d, size, prgm_mutex); }
int32_t BBGetCdmaPrgmPath(wchar16 *d, uint32_t size) { return put(d, size, prgm_path); }
int32_t BBSetCdmaPrgmPath(const wchar16 *s) { u16_to_u8(s, prgm_path, TEXT); return TRUE; }
int32_t BBSetCdmaPrgmMutex(const wchar16 *s, uint32_t size) { (void)size; u16_to_u8(s, prgm_mutex, TEXT); return TRUE; }
