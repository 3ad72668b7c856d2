/* Stand-in for the handheld device's RF card reader (BBRFReader* and the controller calls of
   bbappapi.dll): one Mifare card of 64 blocks of 16 bytes is always in the field and keeps its
   memory while the library is loaded. */
#include "device.h"
#include <string.h>

#define SUCCESS 0
#define CARD_MISSING 0xFB
#define CARD_ERROR 0xE7
#define FAILED 0xFF
#define BLOCKS 64

typedef struct { int32_t card_type; uint8_t auth_state, block; } mifare;
typedef struct { uint8_t sw1, sw2; } status_word;
typedef struct { uint8_t constant, picc[4], app_data[4], pro_info[3]; } atqb_response;
typedef struct { int32_t reader_to_card, card_to_reader; } bit_rate;

static const uint8_t serial[4] = { 0x3A, 0x5C, 0x91, 0x07 };
static uint8_t card[BLOCKS][16], registers[256], timeout[4];
static int formatted, rf_on, selected, halted, sector = -1;
static int32_t value_register;
static uint32_t reader, mode_type, bit_rate_a, bit_rate_b;

#define CHECK(h) if (!reader || (h) != reader) return FAILED

static void format(void)
{
    int b;
    if (formatted++) return;
    memcpy(card[0], serial, 4);
    card[0][4] = serial[0] ^ serial[1] ^ serial[2] ^ serial[3];
    for (b = 3; b < BLOCKS; b += 4) {
        memset(card[b], 0xFF, 16);
        card[b][6] = 0xFF; card[b][7] = 0x07; card[b][8] = 0x80; card[b][9] = 0x69;
    }
}

static void rf_off(void) { rf_on = selected = halted = 0; sector = -1; }

uint32_t BBRFReaderOpen(void) { format(); rf_off(); return reader = dev_new_handle(); }
uint32_t BBRFReaderClose(uint32_t h) { CHECK(h); rf_off(); reader = 0; return SUCCESS; }
uint32_t BBRFReaderRF_On(uint32_t h) { CHECK(h); rf_on = 1; return SUCCESS; }
uint32_t BBRFReaderRF_Off(uint32_t h) { CHECK(h); rf_off(); return SUCCESS; }
uint32_t BBRFReaderRF_Reset(uint32_t h) { CHECK(h); rf_off(); rf_on = 1; return SUCCESS; }
uint32_t BBRFReaderChangeModeType(uint32_t h, uint32_t type) { CHECK(h); mode_type = type; return SUCCESS; }
uint32_t BBRFReaderReadModeType(uint32_t h, uint32_t *type) { CHECK(h); *type = mode_type; return SUCCESS; }
uint32_t BBRFReaderGetReaderParam(uint32_t h, uint32_t *a, uint32_t *b) { CHECK(h); *a = bit_rate_a; *b = bit_rate_b; return SUCCESS; }

/* ISO 14443 A: a halted card answers only the request for all */
static int request(uint32_t h, uint32_t *atqa, int all)
{
    CHECK(h);
    if (!rf_on || (halted && !all)) return CARD_MISSING;
    halted = 0;
    *atqa = 0x0004;
    return SUCCESS;
}
int BBRFReaderISO14443_A_RequestA(uint32_t h, uint32_t *atqa) { return request(h, atqa, 0); }
int BBRFReaderISO14443_A_RequestALL_A(uint32_t h, uint32_t *atqa) { return request(h, atqa, 1); }

int BBRFReaderISO14443_A_Anticollision(uint32_t h, uint32_t level, uint8_t *sn, uint32_t *collision)
{
    CHECK(h);
    if (!rf_on || halted || level != 1) return CARD_MISSING;
    memcpy(sn, serial, 4);
    *collision = 0;
    return SUCCESS;
}

int BBRFReaderISO14443_A_Select(uint32_t h, uint32_t level, const uint8_t *sn, uint32_t *sak)
{
    CHECK(h);
    if (!rf_on || halted || level != 1 || memcmp(sn, serial, 4)) return CARD_MISSING;
    selected = 1;
    *sak = 0x08;
    return SUCCESS;
}

int BBRFReaderISO14443_A_Halt(uint32_t h)
{
    CHECK(h);
    if (!selected) return CARD_MISSING;
    selected = 0; halted = 1; sector = -1;
    return SUCCESS;
}

int BBRFReaderISO14443_A_RequestForAnswerToSelect(uint32_t h, uint32_t cid, uint8_t *ats, uint32_t *size)
{
    static const uint8_t answer[] = { 0x05, 0x78, 0x80, 0x70, 0x02 };
    CHECK(h);
    if (!selected || cid > 14 || *size < sizeof answer) return CARD_MISSING;
    memcpy(ats, answer, sizeof answer);
    *size = sizeof answer;
    return SUCCESS;
}

int BBRFReaderISO14443_A_ProtocolParameterSelection(uint32_t h, uint32_t cid, uint32_t rate)
{
    CHECK(h);
    if (!selected || cid > 14) return CARD_MISSING;
    bit_rate_a = rate;
    return SUCCESS;
}

/* ISO 14443 B: the card answers with its serial number as its PUPI */
static int answer_b(uint32_t h, atqb_response *atqb)
{
    static const uint8_t pro_info[3] = { 0x00, 0x71, 0x85 };
    CHECK(h);
    if (!rf_on) return CARD_MISSING;
    atqb->constant = 0x50;
    memcpy(atqb->picc, serial, 4);
    memset(atqb->app_data, 0, 4);
    memcpy(atqb->pro_info, pro_info, 3);
    return SUCCESS;
}
int BBRFReaderISO14443_B_Request_B(uint32_t h, uint32_t afi, uint32_t slots, atqb_response *atqb) { (void)afi; (void)slots; return answer_b(h, atqb); }
int BBRFReaderISO14443_B_RequestALL_B(uint32_t h, uint32_t afi, uint32_t slots, atqb_response *atqb) { (void)afi; (void)slots; return answer_b(h, atqb); }
int BBRFReaderISO14443_B_SlotMarker(uint32_t h, uint32_t slot, atqb_response *atqb) { (void)slot; return answer_b(h, atqb); }

int BBRFReaderISO14443_B_Attrib(uint32_t h, const uint8_t *picc, const uint8_t *pro_info, uint32_t cid, const bit_rate *rate, uint32_t *response)
{
    (void)pro_info;
    CHECK(h);
    if (!rf_on || memcmp(picc, serial, 4)) return CARD_MISSING;
    bit_rate_b = rate->reader_to_card | rate->card_to_reader;
    *response = cid;
    return SUCCESS;
}

int BBRFReaderISO14443_B_Halt_B(uint32_t h, const uint8_t *picc)
{
    CHECK(h);
    return rf_on && !memcmp(picc, serial, 4) ? SUCCESS : CARD_MISSING;
}

/* Mifare: every block command needs the block's sector authenticated */
static int answer(int ok, status_word *sw)
{
    sw->sw1 = ok ? 0x90 : 0x63;
    sw->sw2 = 0x00;
    return ok ? SUCCESS : CARD_ERROR;
}
#define BLOCK(h, m, sw) CHECK(h); if ((m)->block >= BLOCKS || (m)->block / 4 != sector) return answer(0, sw)

static int32_t value_of(int block) { int32_t v; memcpy(&v, card[block], 4); return v; }

/* a value block: the value, its inverse, the value again, then the address the same way */
static void put_value(int block, int32_t v)
{
    int32_t inverse = ~v;
    memcpy(card[block], &v, 4); memcpy(card[block] + 4, &inverse, 4); memcpy(card[block] + 8, &v, 4);
    card[block][12] = card[block][14] = block;
    card[block][13] = card[block][15] = ~block;
}

int BBRFReaderMifare_Authenticate(uint32_t h, mifare *m, status_word *sw)
{
    CHECK(h);
    if (!selected || m->block >= BLOCKS) return answer(0, sw);
    sector = m->block / 4;
    return answer(1, sw);
}
int BBRFReaderMifare_Read(uint32_t h, mifare *m, uint8_t *data, status_word *sw) { BLOCK(h, m, sw); memcpy(data, card[m->block], 16); return answer(1, sw); }
int BBRFReaderMifare_Write(uint32_t h, mifare *m, const uint8_t *data, status_word *sw) { BLOCK(h, m, sw); memcpy(card[m->block], data, 16); return answer(1, sw); }
int BBRFReaderMifare_Add_Value(uint32_t h, mifare *m, const uint8_t *v, status_word *sw)
{
    int32_t amount; BLOCK(h, m, sw); memcpy(&amount, v, 4); value_register = value_of(m->block) + amount; return answer(1, sw);
}
int BBRFReaderMifare_Subtract_Value(uint32_t h, mifare *m, const uint8_t *v, status_word *sw)
{
    int32_t amount; BLOCK(h, m, sw); memcpy(&amount, v, 4); value_register = value_of(m->block) - amount; return answer(1, sw);
}
int BBRFReaderMifare_Restore(uint32_t h, mifare *m, status_word *sw) { BLOCK(h, m, sw); value_register = value_of(m->block); return answer(1, sw); }
int BBRFReaderMifare_Transfer(uint32_t h, mifare *m, status_word *sw) { BLOCK(h, m, sw); put_value(m->block, value_register); return answer(1, sw); }

/* purse: a value block that is never debited below zero */
int BBRFReaderMifare_Create(uint32_t h, mifare *m, const uint8_t *v, status_word *sw)
{
    int32_t value; BLOCK(h, m, sw); memcpy(&value, v, 4); if (value < 0) return answer(0, sw); put_value(m->block, value); return answer(1, sw);
}
int BBRFReaderMifarePurse_Read(uint32_t h, mifare *m, uint8_t *v, status_word *sw) { BLOCK(h, m, sw); memcpy(v, card[m->block], 4); return answer(1, sw); }
int BBRFReaderMifarePurse_Debit(uint32_t h, mifare *m, const uint8_t *v, status_word *sw)
{
    int32_t amount; BLOCK(h, m, sw); memcpy(&amount, v, 4);
    if (amount < 0 || amount > value_of(m->block)) return answer(0, sw);
    put_value(m->block, value_of(m->block) - amount);
    return answer(1, sw);
}
int BBRFReaderMifarePurse_Credit(uint32_t h, mifare *m, const uint8_t *v, status_word *sw)
{
    int32_t amount; BLOCK(h, m, sw); memcpy(&amount, v, 4);
    if (amount < 0) return answer(0, sw);
    put_value(m->block, value_of(m->block) + amount);
    return answer(1, sw);
}

int BBReadControllerReg(uint32_t h, const uint8_t *address, uint8_t *data) { CHECK(h); *data = registers[*address]; return SUCCESS; }
int BBWriteControllerReg(uint32_t h, const uint8_t *address, const uint8_t *data) { CHECK(h); registers[*address] = *data; return SUCCESS; }
int BBControllerTimeOut(uint32_t h, const uint8_t *value) { CHECK(h); memcpy(timeout, value, sizeof timeout); return SUCCESS; }

/* a raw exchange with the card: it answers the Mifare read command (0x30, block) */
int BBTransExchange(uint32_t h, const uint8_t *command, uint32_t length, uint8_t *data, uint32_t *size)
{
    CHECK(h);
    if (length != 2 || command[0] != 0x30 || command[1] >= BLOCKS || command[1] / 4 != sector || *size < 16) return CARD_ERROR;
    memcpy(data, card[command[1]], 16);
    *size = 16;
    return SUCCESS;
}
