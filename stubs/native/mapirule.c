/* Stand-in for the phone's mapirule.dll (a device): after CaptureSMSMessages, every line
   "number<TAB>text" appended to inbox.txt is handed out once by SMSMessageAvailable, which waits
   for it; once TerminateSMSMessagePassing is called, it returns with empty buffers. */
#include <string.h>
#include <unistd.h>
#include "phone.h"

/* The callers' buffers hold 255 characters and their terminator. */
#define BUFFER_SIZE 256

static volatile int terminated;
static long read_from;

void DllRegisterServer(void)
{
}

void DllUnregisterServer(void)
{
}

void CaptureSMSMessages(void)
{
    FILE *inbox = phone_open("inbox.txt", "r");
    read_from = 0;
    if (inbox) {
        fseek(inbox, 0, SEEK_END);
        read_from = ftell(inbox);
        fclose(inbox);
    }
    terminated = 0;
}

void TerminateSMSMessagePassing(void)
{
    terminated = 1;
}

/* Copies what fits in a caller's buffer, without cutting a UTF-8 character. */
static void copy_text(char *to, const char *from)
{
    size_t n = strlen(from);
    if (n >= BUFFER_SIZE) {
        n = BUFFER_SIZE - 1;
        while (n > 0 && (from[n] & 0xC0) == 0x80)
            n--;
    }
    memcpy(to, from, n);
    to[n] = 0;
}

int SMSMessageAvailable(char *message, char *phoneNumber)
{
    char line[4096], *text;
    message[0] = phoneNumber[0] = 0;
    while (!terminated) {
        FILE *inbox = phone_open("inbox.txt", "r");
        if (inbox && fseek(inbox, read_from, SEEK_SET) == 0 && fgets(line, sizeof line, inbox) && strchr(line, '\n')) {
            read_from = ftell(inbox);
            fclose(inbox);
            *strchr(line, '\n') = 0;
            text = strchr(line, '\t');
            if (text)
                *text++ = 0;
            else
                text = "";
            copy_text(phoneNumber, line);
            copy_text(message, text);
            return 1;
        }
        if (inbox)
            fclose(inbox);
        usleep(50000);
    }
    return 0;
}
