/*
 * Stand-in for the card reader's library PelteNiaHID.dll (a device): not the real library.
 * Built as libPelteNiaHID.so, which Mono loads for "PelteNiaHID.dll". It exports the calls that
 * 001_WelbeNor/src/ReaderFuns.cs and 002_mifareonedemo/src/Module1.vb declare, with their
 * signatures, and keeps in memory, for the life of the process, one card of each kind the
 * callers address: a Mifare One 1K, an Ultralight/NTAG, an ST SRIX4K, an ISO 15693 tag, a CPU
 * card and SAM. The device's fixed identity is constant; everything else is state.
 * Device actions (beep, light, antenna, wait time, reader type) are written to stderr.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define EXPORT __attribute__((visibility("default")))
typedef unsigned char u8;

/* Result codes, named as in WelbeNor's Constants. */
#define MI_OK 0
#define MI_NOTAGERR (-1)
#define MI_EMPTY (-3)
#define MI_AUTHERR (-4)
#define MI_SERNRERR (-7)
#define MI_NOTAUTHERR (-8)
#define MI_WRITEERR (-11)
#define MI_INPUT_PARA_ERROR (-17)
#define MI_COM_ERR (-100)

#define CHECK_PORT() do { if (!port_open) return MI_COM_ERR; } while (0)

static int port_open;

/* The device's fixed identity. */
static const u8 MODEL[2] = {0x52, 0x31};
static const u8 DEVICE_SNR[8] = {0x31, 0x40, 0x22, 0x07, 0x19, 0x00, 0x00, 0x2A};
static const u8 M1_UID[4] = {0x8E, 0x3B, 0x5C, 0x12};
static const u8 UL_UID[7] = {0x04, 0x6F, 0x21, 0x8A, 0x32, 0x5E, 0x80};
static const u8 UL_VERSION[8] = {0x00, 0x04, 0x04, 0x02, 0x01, 0x00, 0x0F, 0x03};
static const u8 ST_UID[8] = {0xD0, 0x02, 0x1A, 0x4C, 0x77, 0x10, 0x93, 0x05};
static const u8 V_UID[8] = {0xE0, 0x04, 0x01, 0x00, 0x5B, 0x2C, 0x18, 0x66};
static const u8 EAS_SEQUENCE[8] = {0x5A, 0xC3, 0x96, 0x3C, 0x69, 0xA5, 0x0F, 0xF0};
static const u8 ATQB[12] = {0x50, 0x1D, 0x6A, 0x33, 0x08, 0x00, 0x00, 0x00, 0x00, 0x00, 0x71, 0x81};
static const u8 ATS[10] = {0x0A, 0x78, 0x80, 0x70, 0x02, 0x20, 0x90, 0x00, 0x00, 0x00};
static const u8 SAM_ATR[13] = {0x3B, 0x6A, 0x00, 0x00, 0x80, 0x65, 0xA2, 0x01, 0x01, 0x01, 0x3D, 0x72, 0xD6};
static const u8 FELICA_IDM[8] = {0x01, 0x2E, 0x4C, 0xD5, 0x0A, 0x09, 0x13, 0x77};

static void copy_out(u8 *dst, u8 *len, const u8 *src, int n)
{
    memcpy(dst, src, n);
    *len = (u8)n;
}

/* ---- Port and device ---- */

EXPORT int lib_ver(unsigned int *pVer)
{
    CHECK_PORT();
    *pVer = 0x0213;
    return MI_OK;
}

EXPORT int rf_init_com(short icdev, int port, int baud)
{
    if (port <= 0)
        return MI_COM_ERR;
    port_open = 1;
    return MI_OK;
}

EXPORT int rf_ClosePort(void)
{
    port_open = 0;
    return MI_OK;
}

EXPORT int rf_get_model(short icdev, u8 *pVersion)
{
    CHECK_PORT();
    memcpy(pVersion, MODEL, 2);
    return MI_OK;
}

EXPORT int rf_get_snr(short icdev, u8 *pSnr, u8 *pLen)
{
    CHECK_PORT();
    copy_out(pSnr, pLen, DEVICE_SNR, 8);
    return MI_OK;
}

EXPORT int rf_beep(short icdev, u8 msec)
{
    CHECK_PORT();
    fprintf(stderr, "PelteNiaHID: beep %d\n", msec);
    return MI_OK;
}

EXPORT int rf_light(short icdev, u8 color)
{
    CHECK_PORT();
    fprintf(stderr, "PelteNiaHID: light %d\n", color);
    return MI_OK;
}

EXPORT int rf_antenna_sta(short icdev, u8 mode)
{
    CHECK_PORT();
    fprintf(stderr, "PelteNiaHID: antenna %d\n", mode);
    return MI_OK;
}

EXPORT int rf_change_wait_time(short icdev, u8 *pData, u8 len)
{
    CHECK_PORT();
    fprintf(stderr, "PelteNiaHID: wait time");
    for (int i = 0; i < len; i++)
        fprintf(stderr, " %02X", pData[i]);
    fprintf(stderr, "\n");
    return MI_OK;
}

EXPORT int rf_init_type(short icdev, u8 type)
{
    CHECK_PORT();
    fprintf(stderr, "PelteNiaHID: reader type %d\n", type);
    return MI_OK;
}

/* ---- Type A field: a Mifare One 1K card and an Ultralight/NTAG card ---- */

enum { IDLE, READY, ACTIVE, HALTED };
enum { CARD_M1, CARD_UL };
static int ta_state = IDLE, ta_card = CARD_M1;

static u8 m1[64][16];
static int m1_auth_sector = -1;
static int m1_transfer_value, m1_transfer_loaded;

#define UL_PAGES 45
static u8 ul[UL_PAGES][4];
static unsigned int ul_counter;
static int ul_counted;

static int m1_active(void)
{
    return ta_state == ACTIVE && ta_card == CARD_M1;
}

static int ul_active(void)
{
    return ta_state == ACTIVE && ta_card == CARD_UL;
}

/* The cards' memory as it leaves the factory, laid out when the library loads. */
__attribute__((constructor)) static void cards_init(void)
{
    static const u8 trailer[16] = {0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0x07, 0x80, 0x69,
                                   0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF};
    memcpy(m1[0], M1_UID, 4);
    m1[0][4] = M1_UID[0] ^ M1_UID[1] ^ M1_UID[2] ^ M1_UID[3];
    m1[0][5] = 0x08;
    m1[0][6] = 0x04;
    for (int s = 0; s < 16; s++)
        memcpy(m1[s * 4 + 3], trailer, 16);

    memcpy(ul[0], UL_UID, 3);
    ul[0][3] = 0x88 ^ UL_UID[0] ^ UL_UID[1] ^ UL_UID[2];
    memcpy(ul[1], UL_UID + 3, 4);
    ul[2][0] = UL_UID[3] ^ UL_UID[4] ^ UL_UID[5] ^ UL_UID[6];
    ul[2][1] = 0x48;
    memcpy(ul[3], "\xE1\x10\x12\x00", 4);
    memset(ul[43], 0xFF, 4);
}

EXPORT int rf_request(short icdev, u8 mode, unsigned short *pTagType)
{
    CHECK_PORT();
    if (ta_state == HALTED && mode != 0x52)
        return MI_NOTAGERR;
    ta_state = READY;
    m1_auth_sector = -1;
    *pTagType = 0x0004;
    return MI_OK;
}

EXPORT int rf_anticoll(short icdev, u8 bcnt, u8 *pSnr, u8 *pLen)
{
    CHECK_PORT();
    if (ta_state != READY && ta_state != ACTIVE)
        return MI_NOTAGERR;
    copy_out(pSnr, pLen, M1_UID, 4);
    return MI_OK;
}

EXPORT int rf_select(short icdev, u8 *pSnr, u8 srcLen, signed char *Size)
{
    CHECK_PORT();
    if (ta_state != READY && ta_state != ACTIVE)
        return MI_NOTAGERR;
    if (srcLen != 4 || memcmp(pSnr, M1_UID, 4) != 0)
        return MI_SERNRERR;
    ta_state = ACTIVE;
    ta_card = CARD_M1;
    *Size = 0x08;
    return MI_OK;
}

EXPORT int rf_halt(short icdev)
{
    CHECK_PORT();
    if (ta_state == ACTIVE)
        ta_state = HALTED;
    m1_auth_sector = -1;
    return MI_OK;
}

EXPORT int rf_M1_authentication2(short icdev, u8 mode, u8 block, u8 *key)
{
    CHECK_PORT();
    m1_auth_sector = -1;
    if (!m1_active())
        return MI_NOTAGERR;
    if (block >= 64 || (mode != 0x60 && mode != 0x61))
        return MI_INPUT_PARA_ERROR;
    const u8 *trailer = m1[block / 4 * 4 + 3];
    if (memcmp(key, mode == 0x60 ? trailer : trailer + 10, 6) != 0)
        return MI_AUTHERR;
    m1_auth_sector = block / 4;
    return MI_OK;
}

/* 0 when the block may be read or written now, else the error. */
static int m1_check(u8 block)
{
    CHECK_PORT();
    if (!m1_active())
        return MI_NOTAGERR;
    if (block >= 64 || m1_auth_sector != block / 4)
        return MI_NOTAUTHERR;
    return MI_OK;
}

EXPORT int rf_M1_read(short icdev, u8 adr, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (ul_active())
    {
        if (adr >= UL_PAGES)
            return MI_INPUT_PARA_ERROR;
        for (int i = 0; i < 4; i++)
            memcpy(pData + i * 4, ul[(adr + i) % UL_PAGES], 4);
        *pLen = 16;
        if (!ul_counted++)
            ul_counter++;
        return MI_OK;
    }
    int st = m1_check(adr);
    if (st)
        return st;
    copy_out(pData, pLen, m1[adr], 16);
    return MI_OK;
}

EXPORT int rf_M1_write(short icdev, u8 adr, u8 *pData)
{
    int st = m1_check(adr);
    if (st)
        return st;
    if (adr == 0)
        return MI_WRITEERR;
    memcpy(m1[adr], pData, 16);
    return MI_OK;
}

/* Mifare value block: value, its inverse, value, then the address, its inverse, twice. */
static int value_of(u8 block, int *value)
{
    const u8 *b = m1[block];
    for (int i = 0; i < 4; i++)
        if (b[i] != b[i + 8] || (u8)~b[i] != b[i + 4])
            return MI_EMPTY;
    if (b[12] != b[14] || b[13] != b[15] || (u8)~b[12] != b[13])
        return MI_EMPTY;
    memcpy(value, b, 4);
    return MI_OK;
}

static void write_value(u8 block, int value)
{
    u8 *b = m1[block];
    memcpy(b, &value, 4);
    for (int i = 0; i < 4; i++)
    {
        b[i + 4] = ~b[i];
        b[i + 8] = b[i];
    }
    b[12] = b[14] = block;
    b[13] = b[15] = ~block;
}

static int value_block_check(u8 adr)
{
    int st = m1_check(adr);
    if (st)
        return st;
    if (adr == 0 || adr % 4 == 3)
        return MI_WRITEERR;
    return MI_OK;
}

EXPORT int rf_M1_initval(short icdev, u8 adr, int value)
{
    int st = value_block_check(adr);
    if (st)
        return st;
    write_value(adr, value);
    return MI_OK;
}

EXPORT int rf_M1_readval(short icdev, u8 adr, int *pValue)
{
    int st = m1_check(adr);
    return st ? st : value_of(adr, pValue);
}

static int change_value(u8 adr, int delta)
{
    int value;
    int st = value_block_check(adr);
    if (st || (st = value_of(adr, &value)))
        return st;
    write_value(adr, value + delta);
    return MI_OK;
}

EXPORT int rf_M1_increment(short icdev, u8 adr, int value)
{
    return change_value(adr, value);
}

EXPORT int rf_M1_decrement(short icdev, u8 adr, int value)
{
    return change_value(adr, -value);
}

EXPORT int rf_M1_restore(short icdev, u8 adr)
{
    int st = m1_check(adr);
    if (st || (st = value_of(adr, &m1_transfer_value)))
        return st;
    m1_transfer_loaded = 1;
    return MI_OK;
}

EXPORT int rf_M1_transfer(short icdev, u8 adr)
{
    int st = value_block_check(adr);
    if (st)
        return st;
    if (!m1_transfer_loaded)
        return MI_EMPTY;
    write_value(adr, m1_transfer_value);
    return MI_OK;
}

EXPORT int rf_get_namecard_uid(short icdev, u8 cSamNo, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    copy_out(pData, pLen, M1_UID, 4);
    return MI_OK;
}

/* ---- Ultralight/NTAG: 45 pages of 4 bytes; page 43 the password, page 44 the PACK ---- */

EXPORT int rf_ul_select(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (ta_state != READY && ta_state != ACTIVE)
        return MI_NOTAGERR;
    ta_state = ACTIVE;
    ta_card = CARD_UL;
    ul_counted = 0;
    copy_out(pData, pLen, UL_UID, 7);
    return MI_OK;
}

EXPORT int rf_ul_write(short icdev, u8 page, u8 *pData)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    if (page < 2 || page >= UL_PAGES)
        return MI_WRITEERR;
    memcpy(ul[page], pData, 4);
    return MI_OK;
}

EXPORT int rf_Ntag_Get_Version(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    copy_out(pData, pLen, UL_VERSION, 8);
    return MI_OK;
}

EXPORT int rf_Ntag_Fast_Read(short icdev, u8 cStartAdr, u8 cEndAdr, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    if (cStartAdr > cEndAdr || cEndAdr >= UL_PAGES)
        return MI_INPUT_PARA_ERROR;
    copy_out(pData, pLen, ul[cStartAdr], (cEndAdr - cStartAdr + 1) * 4);
    if (!ul_counted++)
        ul_counter++;
    return MI_OK;
}

EXPORT int rf_Ntag_Read_CNT(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    pData[0] = ul_counter;
    pData[1] = ul_counter >> 8;
    pData[2] = ul_counter >> 16;
    *pLen = 3;
    return MI_OK;
}

EXPORT int rf_Ntag_Password_Auth(short icdev, u8 *cPassword, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    if (memcmp(cPassword, ul[43], 4) != 0)
        return MI_AUTHERR;
    copy_out(pData, pLen, ul[44], 2);
    return MI_OK;
}

EXPORT int rf_Ntag_Read_Signature(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    for (int i = 0; i < 32; i++) /* the tag's fixed signature */
        pData[i] = UL_UID[i % 7] ^ (u8)(i * 37);
    *pLen = 32;
    return MI_OK;
}

EXPORT int rf_NFC_Select_Sector(short icdev, u8 cSectorNo)
{
    CHECK_PORT();
    if (!ul_active())
        return MI_NOTAGERR;
    return cSectorNo == 0 ? MI_OK : MI_INPUT_PARA_ERROR;
}

/* ---- ST SRIX4K: 128 blocks of 4 bytes, locked through the lock register ---- */

static u8 st[128][4];
static u8 st_locked[128];
static int st_selected;

EXPORT int rf_st_select(short icdev, u8 *pData)
{
    CHECK_PORT();
    st_selected = 1;
    pData[0] = (u8)rand();
    return MI_OK;
}

EXPORT int rf_st_completion(short icdev)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    st_selected = 0;
    return MI_OK;
}

EXPORT int rf_srix4k_getuid(short icdev, u8 *Puid, u8 *pLen)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    copy_out(Puid, pLen, ST_UID, 8);
    return MI_OK;
}

EXPORT int rf_srix4k_readblock(short icdev, u8 block, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    if (block >= 128)
        return MI_INPUT_PARA_ERROR;
    copy_out(pData, pLen, st[block], 4);
    return MI_OK;
}

EXPORT int rf_srix4k_writeblock(short icdev, u8 block, u8 *pData)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    if (block >= 128)
        return MI_INPUT_PARA_ERROR;
    if (st_locked[block])
        return MI_WRITEERR;
    memcpy(st[block], pData, 4);
    return MI_OK;
}

/* SRI512 form: a 32-bit register, least significant byte first; bit n locks block n. */
EXPORT int rf_sri512_writelockreg(short icdev, u8 *lockreg)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    for (int n = 0; n < 32; n++)
        if (lockreg[n / 8] & (1 << (n % 8)))
            st_locked[n] = 1;
    return MI_OK;
}

/* SRIX4K form: one byte; bit n locks blocks 16n to 16n+15. */
EXPORT int rf_srix4k_writelockreg(short icdev, u8 lockreg)
{
    CHECK_PORT();
    if (!st_selected)
        return MI_NOTAGERR;
    for (int n = 0; n < 128; n++)
        if (lockreg & (1 << (n / 16)))
            st_locked[n] = 1;
    return MI_OK;
}

/* ---- ISO 15693 tag: 28 blocks of 4 bytes ---- */

#define V_BLOCKS 28
static u8 v[V_BLOCKS][4];
static u8 v_locked[V_BLOCKS];
static u8 v_afi, v_dsfid, v_afi_locked, v_dsfid_locked, v_eas, v_eas_locked;
static int v_quiet;

#define CHECK_UID(uid) do { CHECK_PORT(); if (memcmp(uid, V_UID, 8) != 0) return MI_NOTAGERR; } while (0)

EXPORT int ISO15693_Inventory(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (v_quiet)
        return MI_NOTAGERR;
    pData[0] = v_dsfid;
    memcpy(pData + 1, V_UID, 8);
    *pLen = 9;
    return MI_OK;
}

EXPORT int ISO15693_Stay_Quiet(short icdev, u8 *pUID)
{
    CHECK_UID(pUID);
    v_quiet = 1;
    return MI_OK;
}

EXPORT int ISO15693_Select(short icdev, u8 *pUID)
{
    CHECK_UID(pUID);
    v_quiet = 0;
    return MI_OK;
}

EXPORT int ISO15693_Reset_To_Ready(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    v_quiet = 0;
    return MI_OK;
}

EXPORT int ISO15693_Read(short icdev, u8 model, u8 *pUID, u8 block, u8 number, u8 *pData, u8 *plen)
{
    CHECK_UID(pUID);
    if (block + number > V_BLOCKS)
        return MI_INPUT_PARA_ERROR;
    copy_out(pData, plen, v[block], number * 4);
    return MI_OK;
}

EXPORT int ISO15693_Write(short icdev, u8 model, u8 *pUID, u8 block, u8 *pData)
{
    CHECK_UID(pUID);
    if (block >= V_BLOCKS)
        return MI_INPUT_PARA_ERROR;
    if (v_locked[block])
        return MI_WRITEERR;
    memcpy(v[block], pData, 4);
    return MI_OK;
}

EXPORT int ISO15693_Lock_Block(short icdev, u8 model, u8 *pUID, u8 block)
{
    CHECK_UID(pUID);
    if (block >= V_BLOCKS)
        return MI_INPUT_PARA_ERROR;
    v_locked[block] = 1;
    return MI_OK;
}

/* Writes a byte that its lock flag protects. */
static int write_locked(u8 *field, u8 locked, u8 value)
{
    if (locked)
        return MI_WRITEERR;
    *field = value;
    return MI_OK;
}

EXPORT int ISO15693_Write_AFI(short icdev, u8 model, u8 *pUID, u8 AFI)
{
    CHECK_UID(pUID);
    return write_locked(&v_afi, v_afi_locked, AFI);
}

EXPORT int ISO15693_Lock_AFI(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    return write_locked(&v_afi_locked, v_afi_locked, 1);
}

EXPORT int ISO15693_Write_DSFID(short icdev, u8 model, u8 *pUID, u8 DSFID)
{
    CHECK_UID(pUID);
    return write_locked(&v_dsfid, v_dsfid_locked, DSFID);
}

EXPORT int ISO15693_Lock_DSFID(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    return write_locked(&v_dsfid_locked, v_dsfid_locked, 1);
}

/* Information flags (DSFID, AFI and memory size present), UID, DSFID, AFI, then the block count
 * and block size, each less one. */
EXPORT int ISO15693_Get_System_Information(short icdev, u8 model, u8 *pUID, u8 *pData, u8 *pLen)
{
    CHECK_UID(pUID);
    pData[0] = 0x07;
    memcpy(pData + 1, V_UID, 8);
    pData[9] = v_dsfid;
    pData[10] = v_afi;
    pData[11] = V_BLOCKS - 1;
    pData[12] = 4 - 1;
    *pLen = 13;
    return MI_OK;
}

EXPORT int ISO15693_Get_Block_Security(short icdev, u8 model, u8 *pUID, u8 cStartBlockNo, u8 cReadNo, u8 *pData, u8 *pLen)
{
    CHECK_UID(pUID);
    if (cStartBlockNo + cReadNo > V_BLOCKS)
        return MI_INPUT_PARA_ERROR;
    copy_out(pData, pLen, v_locked + cStartBlockNo, cReadNo);
    return MI_OK;
}

EXPORT int ISO15693_SET_EAS_ICODE(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    return write_locked(&v_eas, v_eas_locked, 1);
}

EXPORT int ISO15693_RESET_EAS_ICODE(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    return write_locked(&v_eas, v_eas_locked, 0);
}

EXPORT int ISO15693_LOCK_EAS_ICODE(short icdev, u8 model, u8 *pUID)
{
    CHECK_UID(pUID);
    v_eas_locked = 1;
    return MI_OK;
}

EXPORT int ISO15693_EAS_ALARM_ICODE(short icdev, u8 model, u8 *pUID, u8 *pData, u8 *pLen)
{
    CHECK_UID(pUID);
    if (!v_eas)
        return MI_NOTAGERR;
    copy_out(pData, pLen, EAS_SEQUENCE, 8);
    return MI_OK;
}

/* ---- CPU cards and SAM ---- */

/* A minimal card OS: GET CHALLENGE, SELECT, and 6D 00 for anything else. */
static void card_os(const u8 *cmd, int len, u8 *pData, u8 *pLen)
{
    int n = 0;
    if (len == 5 && cmd[0] == 0x00 && cmd[1] == 0x84 && cmd[2] == 0x00 && cmd[3] == 0x00 && cmd[4] > 0 && cmd[4] <= 250)
    {
        for (; n < cmd[4]; n++)
            pData[n] = (u8)rand();
        pData[n++] = 0x90;
        pData[n++] = 0x00;
    }
    else if (len >= 2 && cmd[0] == 0x00 && cmd[1] == 0xA4)
    {
        pData[n++] = 0x90;
        pData[n++] = 0x00;
    }
    else
    {
        pData[n++] = 0x6D;
        pData[n++] = 0x00;
    }
    *pLen = (u8)n;
}

EXPORT int rf_atqb(short icdev, u8 model, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    copy_out(pData, pMsgLg, ATQB, sizeof ATQB);
    return MI_OK;
}

EXPORT int rf_typea_rst(short icdev, u8 model, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    copy_out(pData, pMsgLg, ATS, sizeof ATS);
    return MI_OK;
}

EXPORT int rf_cos_command(short icdev, u8 *pCommand, int cmdLen, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    card_os(pCommand, cmdLen, pData, pMsgLg);
    return MI_OK;
}

EXPORT int rf_init_sam(short icdev, u8 bound)
{
    CHECK_PORT();
    return MI_OK;
}

EXPORT int rf_sam_rst(short icdev, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    copy_out(pData, pLen, SAM_ATR, sizeof SAM_ATR);
    return MI_OK;
}

EXPORT int rf_sam_cos(short icdev, u8 *pCommand, u8 cmdLen, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    card_os(pCommand, cmdLen, pData, pMsgLg);
    return MI_OK;
}

EXPORT int rf_sam_rst2(short icdev, u8 cSetting, u8 *pData, u8 *pLen)
{
    CHECK_PORT();
    if (cSetting > 3)
        return MI_INPUT_PARA_ERROR;
    copy_out(pData, pLen, SAM_ATR, sizeof SAM_ATR);
    return MI_OK;
}

EXPORT int rf_sam_cos2(short icdev, u8 cSamNo, u8 *pCommand, u8 cmdLen, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    if (cSamNo > 3)
        return MI_INPUT_PARA_ERROR;
    card_os(pCommand, cmdLen, pData, pMsgLg);
    return MI_OK;
}

EXPORT int rf_felica_get_uid(short icdev, u8 *pData, u8 *pMsgLg)
{
    CHECK_PORT();
    copy_out(pData, pMsgLg, FELICA_IDM, 8);
    return MI_OK;
}
