/*
 * Stands in for lib_s19tobin.dll, the vendor's native converter from Motorola S-records to a flat
 * binary image, as GallaNor's ECTCalibrationMethods.ConvertiDaSrecord calls it:
 *   s19tobin_doConversionEB(input file, output file, fill byte, &start, &end) -> 0 or an error code
 *   s19tobin_getErrorMsg(code, buffer, buffer length)
 * The image covers start..end (both included); bytes no record writes keep the fill byte, data
 * outside the range is left out. S1/S2/S3 data records (16/24/32-bit addresses) are read, S0 and
 * S5-S9 are checked and skipped; every record's checksum is verified.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

enum { S19_OK = 0, S19_OPEN_INPUT = 1, S19_BAD_RECORD = 2, S19_CHECKSUM = 3, S19_WRITE_OUTPUT = 4,
       S19_BAD_RANGE = 5 };

static int hexval(char c)
{
    if (c >= '0' && c <= '9') return c - '0';
    if (c >= 'A' && c <= 'F') return c - 'A' + 10;
    if (c >= 'a' && c <= 'f') return c - 'a' + 10;
    return -1;
}

static int hexbyte(const char *p)
{
    int h = hexval(p[0]), l = hexval(p[1]);
    return (h < 0 || l < 0) ? -1 : h * 16 + l;
}

/* Reads one record line into the image; returns S19_OK or an error code. */
static int convert_line(const char *line, unsigned char *image, uint32_t start, uint32_t end)
{
    size_t len = strlen(line);
    while (len > 0 && (line[len - 1] == '\r' || line[len - 1] == '\n' || line[len - 1] == ' ')) len--;
    if (len == 0) return S19_OK;
    if (len < 4 || line[0] != 'S' || line[1] < '0' || line[1] > '9') return S19_BAD_RECORD;

    int count = hexbyte(line + 2);
    if (count < 0 || len != (size_t)(4 + 2 * count)) return S19_BAD_RECORD;
    unsigned char bytes[256];
    unsigned sum = (unsigned)count;
    for (int i = 0; i < count; i++) {
        int b = hexbyte(line + 4 + 2 * i);
        if (b < 0) return S19_BAD_RECORD;
        bytes[i] = (unsigned char)b;
        if (i < count - 1) sum += (unsigned)b;
    }
    if ((unsigned char)(~sum & 0xFF) != bytes[count - 1]) return S19_CHECKSUM;

    int addrlen;
    switch (line[1]) {
    case '1': addrlen = 2; break;
    case '2': addrlen = 3; break;
    case '3': addrlen = 4; break;
    case '4': return S19_BAD_RECORD;
    default: return S19_OK; /* header, count and start-address records carry no data */
    }
    if (count < addrlen + 1) return S19_BAD_RECORD;
    uint64_t address = 0;
    for (int i = 0; i < addrlen; i++) address = address * 256 + bytes[i];
    for (int i = addrlen; i < count - 1; i++, address++)
        if (address >= start && address <= end) image[address - start] = bytes[i];
    return S19_OK;
}

int s19tobin_doConversionEB(char *inputFile, char *outputFile, unsigned char fill, uint32_t *start, uint32_t *end)
{
    if (start == NULL || end == NULL || *end < *start) return S19_BAD_RANGE;
    FILE *in = fopen(inputFile, "r");
    if (in == NULL) return S19_OPEN_INPUT;

    size_t size = (size_t)(*end - *start) + 1;
    unsigned char *image = malloc(size);
    if (image == NULL) { fclose(in); return S19_BAD_RANGE; }
    memset(image, fill, size);

    char line[1024];
    int rc = S19_OK;
    while (rc == S19_OK && fgets(line, sizeof line, in) != NULL)
        rc = convert_line(line, image, *start, *end);
    fclose(in);

    if (rc == S19_OK) {
        FILE *out = fopen(outputFile, "wb");
        if (out == NULL || fwrite(image, 1, size, out) != size) rc = S19_WRITE_OUTPUT;
        if (out != NULL) fclose(out);
    }
    free(image);
    return rc;
}

int s19tobin_getErrorMsg(int code, char *buffer, int length)
{
    static const char *messages[] = { "No error", "Cannot open the S-record file",
        "Malformed S-record", "S-record checksum error", "Cannot write the binary file",
        "Invalid memory range" };
    const char *text = (code >= 0 && code <= S19_BAD_RANGE) ? messages[code] : "Unknown error";
    if (buffer == NULL || length <= 0) return 0;
    int n = (int)strlen(text);
    if (n > length - 1) n = length - 1;
    memcpy(buffer, text, (size_t)n);
    buffer[n] = '\0';
    return n;
}
