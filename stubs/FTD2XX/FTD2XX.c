/*
 * Stand-in for the FTDI D2XX driver (FTD2XX.DLL) and the MFM meter behind it,
 * used under Mono on Linux.
 *
 * The meter is simulated from the text file named by $MFM_DEVICE_FILE, read
 * again on every open and every command:
 *   SERIAL <serial>                                     a device to list/open
 *   STORED <band>;<date>;<295 codes>                    a spectrum in memory
 *   READING <rms>;<high>;<Hz>;<second>;<Hz>;<codes>     next :MEAS:SPECT? answer
 * Commands and data replies are framed as STX payload ddd ETX, where ddd is
 * the sum of the payload bytes mod 256 in three decimal digits. A data reply
 * arrives in two parts: up to and with the space after its name at once, the
 * rest by the next FT_GetQueueStatus, as the meter sends its data when it has
 * them. Taking the open device's SERIAL line out of the file unplugs it:
 * reading fails until it is closed, and an open device can't be opened again.
 *
 * Build: gcc -shared -fPIC -o libFTD2XX.so FTD2XX.c
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define FT_OK 0
#define FT_INVALID_HANDLE 1
#define FT_DEVICE_NOT_FOUND 2
#define FT_DEVICE_NOT_OPENED 3
#define FT_IO_ERROR 4
#define FT_LIST_NUMBER_ONLY 0x80000000u
#define FT_LIST_BY_INDEX 0x40000000u
#define FT_PURGE_RX 1
#define FT_PURGE_TX 2
#define STX 2
#define ETX 3
#define ACK 6
#define NAK 21
#define BUFSZ 65536

static int cur, last;               /* open handle (0: none), last handle given */
static char opened[64];             /* serial of the open device */
static char cmd[BUFSZ];             /* command being received */
static int cmdlen, incmd;
static char q[BUFSZ];               /* reply bytes waiting to be read */
static int qlen, qready;            /* bytes queued, and how many of them have arrived */
static int nreading;                /* READING lines handed out so far */

/* Whole device file as a string, or NULL. The caller frees it. */
static char *load(void)
{
    const char *name = getenv("MFM_DEVICE_FILE");
    FILE *f = name ? fopen(name, "rb") : NULL;
    char *t;
    long n;

    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    t = malloc(n + 1);
    if (t) {
        n = (long)fread(t, 1, n, f);
        t[n] = 0;
    }
    fclose(f);
    return t;
}

/* Counts the lines starting with key; for the n-th (from 1) sets *val and *len
 * to the rest of the line (without CR/LF). */
static int find(const char *t, const char *key, int n, const char **val, int *len)
{
    int k = 0, kl = strlen(key);
    const char *p = t, *e;
    int l;

    while (p && *p) {
        e = strchr(p, '\n');
        l = e ? (int)(e - p) : (int)strlen(p);
        while (l > 0 && p[l - 1] == '\r')
            l--;
        if (l >= kl && !strncmp(p, key, kl) && ++k == n) {
            *val = p + kl;
            *len = l - kl;
        }
        p = e ? e + 1 : NULL;
    }
    return k;
}

static void put(const char *s, int n)
{
    if (qlen + n <= BUFSZ) {
        memcpy(q + qlen, s, n);
        qlen += n;
    }
}

static void put1(char c)
{
    put(&c, 1);
}

/* Queues ACK or NAK, which arrives at once. */
static void answer(char c)
{
    put1(c);
    qready = qlen;
}

/* Queues STX head rest checksum ETX. */
static void reply(const char *head, const char *rest, int restlen)
{
    unsigned sum = 0;
    char d[8];
    const char *sp = strchr(head, ' ');
    int i, hl = strlen(head), start = qlen;

    for (i = 0; i < hl; i++)
        sum += (unsigned char)head[i];
    for (i = 0; i < restlen; i++)
        sum += (unsigned char)rest[i];
    put1(STX);
    put(head, hl);
    put(rest, restlen);
    sprintf(d, "%03u", sum % 256);
    put(d, 3);
    put1(ETX);
    qready = sp ? start + 2 + (int)(sp - head) : qlen;
}

static void erase(const char *t)
{
    const char *name = getenv("MFM_DEVICE_FILE"), *p = t, *e;
    FILE *f = name ? fopen(name, "wb") : NULL;
    int l;

    if (!f)
        return;
    while (p && *p) {
        e = strchr(p, '\n');
        l = e ? (int)(e - p) + 1 : (int)strlen(p);
        if (strncmp(p, "STORED ", 7))
            fwrite(p, 1, l, f);
        p = e ? e + 1 : NULL;
    }
    fclose(f);
}

/* Handles one received frame body: payload followed by three checksum digits. */
static void command(char *s, int len)
{
    unsigned sum = 0;
    char *t, head[32];
    const char *v;
    int i, n, vl, pos = -1, cnt;

    if (len < 3)
        goto nak;
    for (i = 0; i < len - 3; i++)
        sum += (unsigned char)s[i];
    for (n = 0, i = len - 3; i < len; i++) {
        if (s[i] < '0' || s[i] > '9')
            goto nak;
        n = n * 10 + s[i] - '0';
    }
    if (n != (int)(sum % 256))
        goto nak;
    len -= 3;
    s[len] = 0;
    t = load();
    if (!strcmp(s, ":STAT:SYST?")) {
        sprintf(head, ":STAT:SYST %d", t ? find(t, "STORED ", 0, &v, &vl) : 0);
        reply(head, "", 0);
    } else if (sscanf(s, ":FETC:SPECT:STOR?%d;%n", &n, &pos) == 1 && pos == len
               && t && n >= 1 && n <= find(t, "STORED ", 0, &v, &vl)) {
        find(t, "STORED ", n, &v, &vl);
        sprintf(head, ":FETC:SPECT:STOR %d;", n);
        reply(head, v, vl);
    } else if (!strcmp(s, ":SYST:ERASE;")) {
        if (t)
            erase(t);
        answer(ACK);
    } else if (!strcmp(s, ":MEAS:SPECT?") && t && (cnt = find(t, "READING ", 0, &v, &vl)) > 0) {
        nreading = nreading < cnt ? nreading + 1 : cnt;
        find(t, "READING ", nreading, &v, &vl);
        reply(":MEAS:SPECT ", v, vl);
    } else {
        answer(NAK);
    }
    free(t);
    return;
nak:
    answer(NAK);
}

int FT_ListDevices(void *arg1, char *buf, unsigned flags)
{
    char *t = load();
    const char *v;
    int n = 0, vl, r = FT_OK;

    if (flags & FT_LIST_NUMBER_ONLY) {
        *(int *)arg1 = t ? find(t, "SERIAL ", 0, &v, &vl) : 0;
    } else if (flags & FT_LIST_BY_INDEX) {
        n = (int)(intptr_t)arg1;
        if (t && n >= 0 && n < find(t, "SERIAL ", 0, &v, &vl)) {
            find(t, "SERIAL ", n + 1, &v, &vl);
            if (vl > 63)
                vl = 63;
            memcpy(buf, v, vl);
            buf[vl] = 0;
        } else {
            r = FT_DEVICE_NOT_FOUND;
        }
    } else {
        r = FT_IO_ERROR;
    }
    free(t);
    return r;
}

/* Whether the file has a SERIAL line for the serial. */
static int listed(const char *serial)
{
    char *t = load();
    const char *v;
    int i, vl, r = 0;

    for (i = 1; t && serial && i <= find(t, "SERIAL ", 0, &v, &vl); i++) {
        find(t, "SERIAL ", i, &v, &vl);
        if ((int)strlen(serial) == vl && !strncmp(serial, v, vl))
            r = 1;
    }
    free(t);
    return r;
}

int FT_OpenEx(const char *serial, int flags, int *handle)
{
    if (!listed(serial))
        return FT_DEVICE_NOT_FOUND;
    if (cur && !strcmp(serial, opened))
        return FT_DEVICE_NOT_OPENED;
    cur = last = last % 1000000 + 1;
    cmdlen = incmd = qlen = qready = 0;
    snprintf(opened, sizeof opened, "%s", serial);
    *handle = cur;
    return FT_OK;
}

#define CHECK(h) if ((h) == 0 || (h) != cur) return FT_INVALID_HANDLE

int FT_Close(int h)
{
    CHECK(h);
    cur = 0;
    return FT_OK;
}

int FT_ResetDevice(int h) { CHECK(h); return FT_OK; }
int FT_SetBaudRate(int h, int baud) { CHECK(h); return FT_OK; }
int FT_SetRts(int h) { CHECK(h); return FT_OK; }
int FT_SetDtr(int h) { CHECK(h); return FT_OK; }

int FT_SetDataCharacteristics(int h, unsigned char bits, unsigned char stop, unsigned char parity)
{
    CHECK(h);
    return FT_OK;
}

int FT_SetFlowControl(int h, unsigned short flow, unsigned char xon, unsigned char xoff)
{
    CHECK(h);
    return FT_OK;
}

int FT_Purge(int h, int mask)
{
    CHECK(h);
    if (mask & FT_PURGE_RX)
        qlen = qready = 0;
    if (mask & FT_PURGE_TX)
        cmdlen = incmd = 0;
    return FT_OK;
}

int FT_Write(int h, const char *buf, int len, int *written)
{
    int i;

    CHECK(h);
    for (i = 0; i < len; i++) {
        if (buf[i] == STX) {
            incmd = 1;
            cmdlen = 0;
        } else if (buf[i] == ETX && incmd) {
            incmd = 0;
            command(cmd, cmdlen);
        } else if (incmd && cmdlen < BUFSZ - 1) {
            cmd[cmdlen++] = buf[i];
        }
    }
    *written = len;
    return FT_OK;
}

int FT_Read(int h, char *buf, int n, int *got)
{
    CHECK(h);
    if (!listed(opened))
        return FT_IO_ERROR;
    if (n > qready)
        n = qready;
    if (n < 0)
        n = 0;
    memcpy(buf, q, n);
    memmove(q, q + n, qlen - n);
    qlen -= n;
    qready -= n;
    *got = n;
    return FT_OK;
}

/* Reports the bytes that have arrived; the rest of the queue arrives by the next call. */
int FT_GetQueueStatus(int h, int *rx)
{
    CHECK(h);
    if (!listed(opened))
        return FT_IO_ERROR;
    *rx = qready;
    qready = qlen;
    return FT_OK;
}
