/*
 * Stands in for bingen.dll, the vendor's binary generator that wraps a firmware or map image into
 * a programming file for the ECU, as TalvaLor's Programming.RunBinaryGenerator calls it. Plain:
 * no dongle is connected here (dongleIsConnected and dongleContainKeys answer 0) and the interface
 * carries no key (isGoodInterface, the memory interface's key check, answers 0), so nothing is
 * encrypted and the output is always the unprotected HDR form (flagCrypt 0):
 *   bytes 0-3    "HDR" and a zero byte
 *   bytes 4-59   the first 14 generator parameters (application id, protocol, kernel id, kernel
 *                bit rate, frame delay, flash code size and start, first and last serial number,
 *                the four CAN ids, CRP flag), 32-bit little-endian
 *   bytes 60-61  zero
 *   bytes 62-63  CRC-16 CCITT (0x1021, start 0xFFFF) of bytes 0-61, little-endian, the check
 *                Programming.HDR_Or_CPT_IsWellFormed makes through TorriRix.Crc.Hdr_cpt_checksum
 *   then the image as given.
 */
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

enum { BG_OK = 0, BG_PARAMETERS = 1, BG_EMPTY_IMAGE = 2, BG_TOO_LARGE = 3, BG_MEMORY = 4 };
#define HEADER_SIZE 64
#define HEADER_PARAMETERS 14

static unsigned char *lastOutput;

static unsigned crc16_ccitt(const unsigned char *data, int length)
{
    unsigned crc = 0xFFFF;
    for (int i = 0; i < length; i++) {
        crc ^= (unsigned)data[i] << 8;
        for (int bit = 0; bit < 8; bit++) crc = (crc & 0x8000) ? ((crc << 1) ^ 0x1021) & 0xFFFF : (crc << 1) & 0xFFFF;
    }
    return crc;
}

static void put32(unsigned char *p, int32_t v)
{
    for (int i = 0; i < 4; i++) p[i] = (unsigned char)(((uint32_t)v >> (8 * i)) & 0xFF);
}

short dongleIsConnected(void) { return 0; }
short dongleContainKeys(void) { return 0; }
short isGoodInterface(void) { return 0; }

short binaryGeneratorBufferV4(int parIniSize, const int32_t *parIni, char *ecuInfo, const unsigned char *bufferIn,
                              int lenBufferIn, unsigned char **bufferOut, int *lenBufferOut, unsigned char *flagCrypt)
{
    if (bufferOut == NULL || lenBufferOut == NULL || flagCrypt == NULL) return BG_PARAMETERS;
    *bufferOut = NULL;
    *lenBufferOut = 0;
    *flagCrypt = 0;
    if (parIni == NULL || parIniSize < HEADER_PARAMETERS) return BG_PARAMETERS;
    if (bufferIn == NULL || lenBufferIn <= 0) return BG_EMPTY_IMAGE;
    if (parIni[5] > 0 && lenBufferIn > parIni[5]) return BG_TOO_LARGE;

    unsigned char *out = malloc((size_t)HEADER_SIZE + (size_t)lenBufferIn);
    if (out == NULL) return BG_MEMORY;
    memset(out, 0, HEADER_SIZE);
    memcpy(out, "HDR", 3);
    for (int i = 0; i < HEADER_PARAMETERS; i++) put32(out + 4 + 4 * i, parIni[i]);
    unsigned crc = crc16_ccitt(out, 62);
    out[62] = (unsigned char)(crc & 0xFF);
    out[63] = (unsigned char)(crc >> 8);
    memcpy(out + HEADER_SIZE, bufferIn, (size_t)lenBufferIn);

    free(lastOutput); /* the caller copies the output before the next call */
    lastOutput = out;
    *bufferOut = out;
    *lenBufferOut = HEADER_SIZE + lenBufferIn;
    return BG_OK;
}

void binaryGenerator_getErrorMsg(short errorCode, char *errorMsg, short errorMsgLength)
{
    static const char *messages[] = { "No error", "Missing generator parameters", "Empty image",
        "Image larger than the flash code area", "Out of memory" };
    const char *text = (errorCode >= 0 && errorCode <= BG_MEMORY) ? messages[errorCode] : "Unknown error";
    if (errorMsg == NULL || errorMsgLength <= 0) return;
    int n = (int)strlen(text);
    if (n > errorMsgLength - 1) n = errorMsgLength - 1;
    memcpy(errorMsg, text, (size_t)n);
    errorMsg[n] = '\0';
}

/* The library's file-based entry point: the programs only check that it is there (VallaLin's
 * DllVerify at the main menu's start) and generate from buffers (binaryGeneratorBufferV4). */
short binaryGenerator(void)
{
    return BG_PARAMETERS;
}
