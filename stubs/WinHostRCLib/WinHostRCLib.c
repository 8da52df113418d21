/*
 * Stand-in for WinHostRCLib.dll, the native remote-control library of a payment terminal host
 * that 004_WinHostRCDemo calls through DllImport. The real library and its terminal can't be had
 * here. This plain stand-in holds only the ten functions the demo declares and keeps the state
 * that the calls imply (connection, serial thread, one transaction, last ticket, allowed
 * transactions); no terminal, serial port, printer or host is reached.
 *
 * Built as libWinHostRCLib.so, which Mono finds for the name "WinHostRCLib.dll".
 * Strings are the char buffers Mono passes for StringBuilder arguments; each write stays within
 * the capacity the demo gives that buffer (the *_MAX sizes below, terminating NUL included).
 */
#include <ctype.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define TEXT_MAX 256     /* connect / version / start / query responses, thread status text */
#define HUGE_MAX 4096    /* detailed result text of QueryTrans */
#define TABLE_MAX 16324  /* ticket stream and allowed transactions text table */

typedef struct {
    int SerialThreadStatus; /* 1 running, 0 stopped */
    int PrinterStatus;      /* 1 reachable through the running serial thread, 0 not */
    int CommLoop;           /* loops the serial thread has made */
} ThreadStatus;

enum { T_NONE, T_PENDING, T_APPROVED, T_CANCELLED };

static const struct { const char *id; const char *name; } allowed[] = {
    { "8810", "Sale" },
};
#define ALLOWED_COUNT ((int)(sizeof allowed / sizeof allowed[0]))

static int connected;
static char host[TEXT_MAX];
static int serial_running;
static int comm_loop;
static int trans_state = T_NONE;
static int trans_no;
static char trans_type[16], trans_amount[16], trans_gsm[32], trans_ref[128];
static char ticket[TABLE_MAX];
static int ticket_len;

/* Formats into dst, cut to cap bytes (NUL included) at a UTF-8 character boundary. */
static void put(char *dst, size_t cap, const char *fmt, ...)
{
    va_list ap, ap2;
    if (dst == NULL || cap == 0)
        return;
    va_start(ap, fmt);
    va_copy(ap2, ap);
    int n = vsnprintf(NULL, 0, fmt, ap);
    va_end(ap);
    char *text = malloc((size_t)n + 1);
    if (text == NULL) {
        va_end(ap2);
        dst[0] = '\0';
        return;
    }
    vsnprintf(text, (size_t)n + 1, fmt, ap2);
    va_end(ap2);
    size_t end = (size_t)n;
    if (end > cap - 1) {
        end = cap - 1;
        while (end > 0 && ((unsigned char)text[end] & 0xC0) == 0x80)
            end--;
    }
    memcpy(dst, text, end);
    dst[end] = '\0';
    free(text);
}

static int all_digits(const char *s)
{
    if (s == NULL || *s == '\0')
        return 0;
    for (; *s; s++)
        if (!isdigit((unsigned char)*s))
            return 0;
    return 1;
}

static const char *allowed_name(const char *id)
{
    for (int i = 0; i < ALLOWED_COUNT; i++)
        if (id != NULL && strcmp(allowed[i].id, id) == 0)
            return allowed[i].name;
    return NULL;
}

/* One loop of the serial thread: a pending transaction gets the terminal's answer. */
static void serial_loop(void)
{
    if (!serial_running)
        return;
    comm_loop++;
    if (trans_state == T_PENDING) {
        long cents = atol(trans_amount);
        trans_state = T_APPROVED;
        put(ticket, sizeof ticket,
            "TRANSACTION %d\n%s %s\nAMOUNT %ld,%02ld\nGSM %s\nREF %s\nAPPROVED",
            trans_no, trans_type, allowed_name(trans_type), cents / 100, cents % 100,
            trans_gsm, trans_ref);
        ticket_len = (int)strlen(ticket);
    }
}

/* Stopping the thread drops the transaction it was carrying to the terminal. */
static void stop_serial(void)
{
    serial_running = 0;
    if (trans_state == T_PENDING)
        trans_state = T_CANCELLED;
}

int WinHostRC_Version(char *version)
{
    put(version, TEXT_MAX, "WinHostRCLib stand-in 1.0");
    return 0;
}

int WinHostRC_Connect(char *url, char *response_text)
{
    if (url == NULL || *url == '\0') {
        put(response_text, TEXT_MAX, "no host given");
        return -1;
    }
    put(host, sizeof host, "%s", url);
    connected = 1;
    serial_running = 1;
    put(response_text, TEXT_MAX, "connected to %s, serial thread started", host);
    return 0;
}

int WinHostRC_Disconnect(void)
{
    if (!connected)
        return -1;
    stop_serial();
    connected = 0;
    return 0;
}

int WinHostRC_StartTrans(char *trans_id, char *amount, char *gsm, char *merchant_ref, char *response)
{
    if (!connected) {
        put(response, TEXT_MAX, "not connected");
        return -1;
    }
    if (trans_state == T_PENDING) {
        put(response, TEXT_MAX, "transaction %d still in progress", trans_no);
        return -2;
    }
    if (allowed_name(trans_id) == NULL) {
        put(response, TEXT_MAX, "transaction type %s not allowed", trans_id ? trans_id : "");
        return -3;
    }
    if (!all_digits(amount) || strlen(amount) > 9 || atol(amount) == 0) {
        put(response, TEXT_MAX, "amount %s is not a whole number of cents above 0", amount ? amount : "");
        return -4;
    }
    if (!all_digits(gsm) || gsm[0] == '0' || strlen(gsm) >= sizeof trans_gsm) {
        put(response, TEXT_MAX, "GSM number %s is not digits without + and 0", gsm ? gsm : "");
        return -5;
    }
    put(trans_type, sizeof trans_type, "%s", trans_id);
    put(trans_amount, sizeof trans_amount, "%s", amount);
    put(trans_gsm, sizeof trans_gsm, "%s", gsm);
    put(trans_ref, sizeof trans_ref, "%s", merchant_ref ? merchant_ref : "");
    trans_no++;
    trans_state = T_PENDING;
    put(response, TEXT_MAX, "transaction %d: %s %s of %s cents for %s, ref %s%s", trans_no,
        trans_type, allowed_name(trans_type), trans_amount, trans_gsm, trans_ref,
        serial_running ? "" : " (waiting for the serial thread)");
    return 0;
}

int WinHostRC_QueryTrans(char *response, char *huge_text)
{
    if (!connected) {
        put(response, TEXT_MAX, "not connected");
        return 3;
    }
    serial_loop();
    switch (trans_state) {
    case T_NONE:
        put(response, TEXT_MAX, "no transaction started");
        return 3;
    case T_PENDING:
        put(response, TEXT_MAX, "transaction %d waiting for the serial thread", trans_no);
        return 1;
    case T_APPROVED:
        put(response, TEXT_MAX, "transaction %d approved", trans_no);
        put(huge_text, HUGE_MAX, "%s", ticket);
        return 0;
    default:
        put(response, TEXT_MAX, "transaction %d cancelled", trans_no);
        put(huge_text, HUGE_MAX,
            "TRANSACTION %d\n%s AMOUNT %s cents GSM %s REF %s\nCANCELLED: serial thread stopped before the terminal answered",
            trans_no, trans_type, trans_amount, trans_gsm, trans_ref);
        return 2;
    }
}

int WinHostRC_QuerySerialThread(ThreadStatus *status)
{
    if (!connected || status == NULL)
        return -1;
    serial_loop();
    status->SerialThreadStatus = serial_running;
    status->PrinterStatus = serial_running;
    status->CommLoop = comm_loop;
    return 0;
}

int WinHostRC_StopSerialThread(char *status)
{
    if (!connected) {
        put(status, TEXT_MAX, "not connected");
        return -1;
    }
    if (!serial_running) {
        put(status, TEXT_MAX, "serial thread already stopped");
        return 1;
    }
    stop_serial();
    put(status, TEXT_MAX, "serial thread stopped");
    return 0;
}

int WinHostRC_StartSerialThread(char *status)
{
    if (!connected) {
        put(status, TEXT_MAX, "not connected");
        return -1;
    }
    if (serial_running) {
        put(status, TEXT_MAX, "serial thread already running");
        return 1;
    }
    serial_running = 1;
    put(status, TEXT_MAX, "serial thread started");
    return 0;
}

int WinHostRC_GetLastTicketStream(char *out, int *size)
{
    if (size != NULL)
        *size = 0;
    if (!connected)
        return -1;
    if (ticket_len == 0)
        return 1;
    put(out, TABLE_MAX, "%s", ticket);
    if (size != NULL)
        *size = (int)strlen(out);
    return 0;
}

/* The third buffer has no size the caller states (the demo passes null): it is left untouched. */
int WinHostRC_AllowedTransTab(char *text_table, int *num_of_trans, char *table)
{
    (void)table;
    if (num_of_trans != NULL)
        *num_of_trans = 0;
    if (!connected)
        return -1;
    size_t used = 0;
    if (text_table != NULL)
        text_table[0] = '\0';
    for (int i = 0; i < ALLOWED_COUNT && text_table != NULL && used < TABLE_MAX - 1; i++) {
        put(text_table + used, TABLE_MAX - used, "%s%s %s", i ? "\n" : "", allowed[i].id, allowed[i].name);
        used = strlen(text_table);
    }
    if (num_of_trans != NULL)
        *num_of_trans = ALLOWED_COUNT;
    return 0;
}
