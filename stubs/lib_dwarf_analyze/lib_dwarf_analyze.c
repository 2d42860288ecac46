/*
 * Stands in for lib_dwarf_analyze.dll, the native ELF debug-information analysis the 32-bit agent
 * calls. Plain: it analyses nothing. Every analysis reports status 1 (not analysed) with no
 * variables and no result array, so callers take their "not found" path; the suite's own analysis
 * is 011 TALDARIO (RalvaNo.exe).
 */
#include <stdint.h>
#include <stddef.h>

static void *not_analysed(int32_t *array_size, int32_t *address, int32_t *status)
{
    *array_size = 0;
    *address = 0;
    *status = 1;
    return NULL;
}

void *dwarf_doAnalysis(const char *file_name, int32_t *version, int32_t *array_size, const char *name,
                       uint8_t *buffer, int32_t buffer_size, int32_t *address, int32_t *status)
{
    (void)file_name; (void)name; (void)buffer; (void)buffer_size;
    (void)version;
    return not_analysed(array_size, address, status);
}

void *dwarf_doAnalysisAllVars(const char *file_name, int32_t *version, int32_t *array_size, const char *name,
                              uint8_t *buffer, int32_t buffer_size, int32_t *address, int32_t *status)
{
    (void)file_name; (void)name; (void)buffer; (void)buffer_size;
    (void)version;
    return not_analysed(array_size, address, status);
}

void dwarf_clearAnalysisResult(void)
{
}
