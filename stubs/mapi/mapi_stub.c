/*
 * stubs/mapi/mapi_stub.c - STAND-IN for the mail client behind MAPI32.DLL (Simple MAPI).
 *
 * This is not a mail client. It is a test double for MelreDex.SendFileTo.MAPI, which calls
 * MAPISendMail from MAPI32.DLL on Windows. Built as libMAPI32.so, it exports MAPISendMail with
 * the standard Simple MAPI structure layout (ULONG = 32 bits, pointers native size, natural
 * alignment) and, instead of opening a compose window, writes each message (recipients,
 * subject, text, attachment paths) as a text file into an outbox folder:
 *   $MAPI_OUTBOX, or /tmp/mapi_outbox when the variable is not set (created when missing).
 * It returns SUCCESS_SUCCESS (0), or MAPI_E_FAILURE (2) when the message or the file cannot
 * be written.
 *
 * Build: make -C stubs/mapi   (gives stubs/mapi/libMAPI32.so and the link libMAPI32.DLL.so)
 * Mono finds it for DllImport("MAPI32.DLL") through LD_LIBRARY_PATH=<repo>/stubs/mapi: Mono 6.8
 * tries MAPI32.DLL, libMAPI32.DLL.so and libMAPI32.DLL (it drops only a lower-case ".dll"), so
 * the link libMAPI32.DLL.so is the name it finds. A <dllmap dll="MAPI32.DLL"
 * target="libMAPI32.so"/> in MelreDex.exe.config would work as well.
 */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <unistd.h>

typedef uint32_t ULONG;
typedef uint32_t FLAGS;
typedef uintptr_t ULONG_PTR;
typedef ULONG_PTR LHANDLE;
typedef char *LPSTR;
typedef void *LPVOID;

#define SUCCESS_SUCCESS 0
#define MAPI_E_FAILURE 2

#define MAPI_ORIG 0
#define MAPI_TO 1
#define MAPI_CC 2
#define MAPI_BCC 3

typedef struct {
    ULONG ulReserved;
    ULONG ulRecipClass;
    LPSTR lpszName;
    LPSTR lpszAddress;
    ULONG ulEIDSize;
    LPVOID lpEntryID;
} MapiRecipDesc;

typedef struct {
    ULONG ulReserved;
    ULONG flFlags;
    ULONG nPosition;
    LPSTR lpszPathName;
    LPSTR lpszFileName;
    LPVOID lpFileType;
} MapiFileDesc;

typedef struct {
    ULONG ulReserved;
    LPSTR lpszSubject;
    LPSTR lpszNoteText;
    LPSTR lpszMessageType;
    LPSTR lpszDateReceived;
    LPSTR lpszConversationID;
    FLAGS flFlags;
    MapiRecipDesc *lpOriginator;
    ULONG nRecipCount;
    MapiRecipDesc *lpRecips;
    ULONG nFileCount;
    MapiFileDesc *lpFiles;
} MapiMessage;

static const char *text_or_empty(const char *s) { return s ? s : ""; }

static const char *recip_class_name(ULONG c)
{
    switch (c) {
    case MAPI_ORIG: return "From";
    case MAPI_TO: return "To";
    case MAPI_CC: return "Cc";
    case MAPI_BCC: return "Bcc";
    default: return "Recipient";
    }
}

/* Creates dir and its parents (like mkdir -p); returns 0 when the folder exists afterwards. */
static int make_dirs(const char *dir)
{
    char buf[4096];
    size_t n = strlen(dir);
    if (n == 0 || n >= sizeof(buf)) return -1;
    memcpy(buf, dir, n + 1);
    for (size_t i = 1; i < n; i++) {
        if (buf[i] == '/') {
            buf[i] = '\0';
            if (mkdir(buf, 0777) != 0 && errno != EEXIST) return -1;
            buf[i] = '/';
        }
    }
    if (mkdir(buf, 0777) != 0 && errno != EEXIST) return -1;
    return 0;
}

ULONG MAPISendMail(LHANDLE lhSession, ULONG_PTR ulUIParam, MapiMessage *lpMessage, FLAGS flFlags, ULONG ulReserved)
{
    (void)lhSession; (void)ulUIParam; (void)ulReserved;
    if (lpMessage == NULL) return MAPI_E_FAILURE;

    const char *outbox = getenv("MAPI_OUTBOX");
    if (outbox == NULL || outbox[0] == '\0') outbox = "/tmp/mapi_outbox";
    if (make_dirs(outbox) != 0) return MAPI_E_FAILURE;

    /* One file per message: time stamp, process id and a counter keep the names apart. */
    static unsigned counter = 0;
    struct timeval tv;
    gettimeofday(&tv, NULL);
    char path[4352];
    snprintf(path, sizeof(path), "%s/mail_%ld_%06ld_%d_%u.txt", outbox, (long)tv.tv_sec, (long)tv.tv_usec,
             (int)getpid(), counter++);

    FILE *f = fopen(path, "w");
    if (f == NULL) return MAPI_E_FAILURE;

    fprintf(f, "Flags: %u\n", (unsigned)flFlags);
    if (lpMessage->lpOriginator != NULL)
        fprintf(f, "From: %s <%s>\n", text_or_empty(lpMessage->lpOriginator->lpszName),
                text_or_empty(lpMessage->lpOriginator->lpszAddress));
    for (ULONG i = 0; i < lpMessage->nRecipCount && lpMessage->lpRecips != NULL; i++) {
        const MapiRecipDesc *r = &lpMessage->lpRecips[i];
        fprintf(f, "%s: %s <%s>\n", recip_class_name(r->ulRecipClass), text_or_empty(r->lpszName),
                text_or_empty(r->lpszAddress));
    }
    fprintf(f, "Subject: %s\n", text_or_empty(lpMessage->lpszSubject));
    for (ULONG i = 0; i < lpMessage->nFileCount && lpMessage->lpFiles != NULL; i++) {
        const MapiFileDesc *a = &lpMessage->lpFiles[i];
        fprintf(f, "Attachment: %s", text_or_empty(a->lpszPathName));
        if (a->lpszFileName != NULL && a->lpszFileName[0] != '\0') fprintf(f, " (%s)", a->lpszFileName);
        fprintf(f, "\n");
    }
    fprintf(f, "\n%s\n", text_or_empty(lpMessage->lpszNoteText));

    if (fclose(f) != 0) return MAPI_E_FAILURE;
    return SUCCESS_SUCCESS;
}
