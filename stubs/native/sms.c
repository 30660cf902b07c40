/* Stand-in for the phone's sms.dll (a device): SmsSendMessage appends the message to outbox.txt as
   one line "number<TAB>text", decoded from the UTF-16 that it is given: the destination after its
   4-byte address type, up to its terminator, and the body of dwDataSize bytes. */
#include <iconv.h>
#include <stdint.h>
#include "phone.h"

#define SMS_MAX_ADDRESS_LENGTH 256
#define E_FAIL ((void *)0x80004005)

static void write_utf16(FILE *out, const char *text, size_t bytes)
{
    char utf8[8192], *in = (char *)text, *to = utf8;
    size_t left = sizeof utf8;
    iconv_t utf16 = iconv_open("UTF-8", "UTF-16LE");
    iconv(utf16, &in, &bytes, &to, &left);
    iconv_close(utf16);
    fwrite(utf8, 1, to - utf8, out);
}

void *SmsOpen(const char *ptsMessageProtocol, unsigned int dwMessageModes, void **psmshHandle, void *phMessageAvailableEvent)
{
    *psmshHandle = (void *)1;
    return NULL;
}

void *SmsSendMessage(void *smshHandle, int psmsaSMSCAddress, const char *psmsaDestinationAddress, int pstValidityPeriod,
                     const char *pbData, int dwDataSize, const unsigned char *pbProviderSpecificData,
                     int dwProviderSpecificDataSize, int smsdeDataEncoding, int dwOptions, int psmsmidMessageID)
{
    const uint16_t *number = (const uint16_t *)(psmsaDestinationAddress + 4);
    size_t length = 0;
    FILE *outbox = phone_open("outbox.txt", "a");
    if (!outbox)
        return E_FAIL;
    while (length < SMS_MAX_ADDRESS_LENGTH && number[length])
        length++;
    write_utf16(outbox, (const char *)number, 2 * length);
    fputc('\t', outbox);
    write_utf16(outbox, pbData, dwDataSize);
    fputc('\n', outbox);
    fclose(outbox);
    return NULL;
}

void *SmsClose(void *smshHandle)
{
    return NULL;
}
