/*
 * Stands in for lib_data2s19.dll, the vendor's native converter from a flat binary image to
 * Motorola S-records, as TalvaLor's CalibrationModule.SalvaBuffer calls it:
 *   data2s19_bin2SRecord(binary file, S-record file, address bytes, start address, 0, 0) -> 0 or an error code
 *   data2s19_getError(code, buffer, buffer length)
 * Address bytes 2, 3 and 4 give S1/S9, S2/S8 and S3/S7 records; the image's first byte sits at
 * the start address. Data records carry 16 bytes each; an S0 header (the output file's name) comes
 * first, the end record last. The two trailing arguments are passed as 0 by the caller and unused.
 * File names come as the caller builds them, Windows separators included.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

enum { D2S_OK = 0, D2S_OPEN_INPUT = 1, D2S_OPEN_OUTPUT = 2, D2S_ADDRESS_SIZE = 3, D2S_RANGE = 4,
       D2S_WRITE = 5 };

static void local_path(const char *in, char *out, size_t size)
{
    size_t i;
    for (i = 0; in[i] != '\0' && i < size - 1; i++) out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = '\0';
}

static int write_record(FILE *out, char type, int addrlen, uint32_t address, const unsigned char *data, int n)
{
    int count = addrlen + n + 1;
    unsigned sum = (unsigned)count;
    if (fprintf(out, "S%c%02X", type, count) < 0) return D2S_WRITE;
    for (int i = addrlen - 1; i >= 0; i--) {
        unsigned b = (address >> (8 * i)) & 0xFF;
        sum += b;
        fprintf(out, "%02X", b);
    }
    for (int i = 0; i < n; i++) { sum += data[i]; fprintf(out, "%02X", data[i]); }
    return fprintf(out, "%02X\r\n", ~sum & 0xFF) < 0 ? D2S_WRITE : D2S_OK;
}

int data2s19_bin2SRecord(const char *binFile, const char *s19File, uint32_t addressBytes, uint32_t startAddress,
                         uint32_t unused1, uint32_t unused2)
{
    char inPath[1024], outPath[1024];
    char dataType, endType;
    switch (addressBytes) {
    case 2: dataType = '1'; endType = '9'; break;
    case 3: dataType = '2'; endType = '8'; break;
    case 4: dataType = '3'; endType = '7'; break;
    default: return D2S_ADDRESS_SIZE;
    }
    if (binFile == NULL || s19File == NULL) return D2S_OPEN_INPUT;
    local_path(binFile, inPath, sizeof inPath);
    local_path(s19File, outPath, sizeof outPath);

    FILE *in = fopen(inPath, "rb");
    if (in == NULL) return D2S_OPEN_INPUT;
    fseek(in, 0, SEEK_END);
    long size = ftell(in);
    fseek(in, 0, SEEK_SET);
    uint64_t limit = (uint64_t)1 << (8 * addressBytes);
    if (size < 0 || (uint64_t)startAddress + (uint64_t)size > limit) { fclose(in); return D2S_RANGE; }

    FILE *out = fopen(outPath, "wb");
    if (out == NULL) { fclose(in); return D2S_OPEN_OUTPUT; }
    const char *name = strrchr(outPath, '/');
    name = name ? name + 1 : outPath;
    int rc = write_record(out, '0', 2, 0, (const unsigned char *)name, (int)(strlen(name) > 64 ? 64 : strlen(name)));

    unsigned char data[16];
    uint32_t address = startAddress;
    size_t n;
    while (rc == D2S_OK && (n = fread(data, 1, sizeof data, in)) > 0) {
        rc = write_record(out, dataType, (int)addressBytes, address, data, (int)n);
        address += (uint32_t)n;
    }
    if (rc == D2S_OK) rc = write_record(out, endType, (int)addressBytes, startAddress, NULL, 0);
    fclose(in);
    if (fclose(out) != 0 && rc == D2S_OK) rc = D2S_WRITE;
    return rc;
}

void data2s19_getError(int code, char *buffer, int length)
{
    static const char *messages[] = { "No error", "Cannot open the binary file",
        "Cannot create the S-record file", "Unsupported address size", "Data beyond the address space",
        "Cannot write the S-record file" };
    const char *text = (code >= 0 && code <= D2S_WRITE) ? messages[code] : "Unknown error";
    if (buffer == NULL || length <= 0) return;
    int n = (int)strlen(text);
    if (n > length - 1) n = length - 1;
    memcpy(buffer, text, (size_t)n);
    buffer[n] = '\0';
}
