/*
 * Stands in for the pseudo-programmer (registry ECUCommProg: FileName, Class, WinName, Version), the vendor's
 * program that TalvaLor's Programming runs to program a programmer binary into the ECU, as its callers run it:
 *   ecucommprog "binary file" [client IP]       (the IP only when it is not 127.0.0.1)
 * and whose exit code is the programming result (0: programmed). It is registered with no Version: the callers
 * then hand it the file unprotected (from version 0.6.6.4 on they write it encrypted, which it does not read). The binary is an HDR as the binary generator
 * writes it (stubs/bingen): a 64-byte header ("HDR", the generator parameters, 32-bit little-endian: the kernel
 * bit rate at 4 + 4*3, the flash code size and start at 4 + 4*5 and 4 + 4*6, the application answer CAN id at
 * 4 + 4*10), then the image. The simulated ECU of the client stand-in has no bootloader and answers memory
 * requests only: the image is written at the flash code start through memory requests (8 bytes each), on the
 * application answer id at the kernel bit rate, then read back.
 * Exit codes: 1 no file named, 2 file unreadable or not an HDR (a CPT is encrypted: not here), 3 server not
 * reached or busy, 4 the ECU does not answer, 5 the image read back differs.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define SERVER_PORT 55162
#define HEADER_SIZE 64

uint8_t ecbObj_openCommunication(const char *ip_address, uint16_t port);
uint8_t ecbObj_closeCommunication(void);
uint8_t ecbObj_GetID(const char *client_name, int16_t *id);
uint8_t ecbObj_SetLock(void);
uint8_t ecbObj_SetUnlock(void);
uint8_t ecbObj_setCANInterfaceParameters(int32_t id_can_base, int32_t id_can_mask, int32_t baudrate, uint8_t *baudrate_changed);
uint8_t ecbObj_Set1_8BytesArrayToRealAddress(uint8_t id_device, uint32_t address, const uint8_t *data, uint8_t n_bytes,
                                             int16_t cp_version);
uint8_t ecbObj_letturaBloccoMemoriaECU(uint8_t id_device, uint32_t address, int32_t length, int32_t standard_block,
                                       uint8_t *buffer);

static int32_t get32(const unsigned char *p)
{
    return (int32_t)((uint32_t)p[0] | (uint32_t)p[1] << 8 | (uint32_t)p[2] << 16 | (uint32_t)p[3] << 24);
}

static int program(const unsigned char *image, long size, uint32_t start, int32_t answer_id, int32_t bitrate)
{
    uint8_t changed;
    if (!ecbObj_setCANInterfaceParameters(answer_id, 0x7FF, bitrate, &changed)) return 4;
    for (long at = 0; at < size; at += 8) {
        uint8_t n = (uint8_t)(size - at < 8 ? size - at : 8);
        if (!ecbObj_Set1_8BytesArrayToRealAddress(0, start + (uint32_t)at, image + at, n, 0)) return 4;
    }
    unsigned char *back = malloc((size_t)size);
    if (back == NULL) return 4;
    int result = ecbObj_letturaBloccoMemoriaECU(0, start, (int32_t)size, 0, back) ? (memcmp(back, image, (size_t)size) ? 5 : 0) : 4;
    free(back);
    return result;
}

int main(int argc, char **argv)
{
    if (argc < 2) return 1;
    FILE *f = fopen(argv[1], "rb");
    if (f == NULL) return 2;
    fseek(f, 0, SEEK_END);
    long length = ftell(f);
    fseek(f, 0, SEEK_SET);
    unsigned char *data = malloc(length > 0 ? (size_t)length : 1);
    long got = data ? (long)fread(data, 1, (size_t)length, f) : 0;
    fclose(f);
    if (got != length || length <= HEADER_SIZE || memcmp(data, "HDR", 4) != 0) return 2;

    int16_t id;
    if (!ecbObj_openCommunication(argc > 2 ? argv[2] : "127.0.0.1", SERVER_PORT)) return 3;
    int result = 3;
    if (ecbObj_GetID("ECUCommProg", &id) && ecbObj_SetLock()) {
        result = program(data + HEADER_SIZE, length - HEADER_SIZE, (uint32_t)get32(data + 4 + 4 * 6), get32(data + 4 + 4 * 10),
                         get32(data + 4 + 4 * 3));
        ecbObj_SetUnlock();
    }
    ecbObj_closeCommunication();
    free(data);
    return result;
}
