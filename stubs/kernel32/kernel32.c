/*
 * Stands in for the Windows kernel32.dll entry points VallaLin and the 32-bit agent declare, which
 * Mono lacks. LoadLibraryA finds a Windows library among the native stand-ins next to this one
 * (the Bin folder): "EcbClientDLL.dll" is EcbClientDLL.so there, names compared without case as
 * Windows does; a library that is not there is not found (NULL). GetProcAddress and FreeLibrary
 * look up and release through the system loader; GetLocalTime gives the local time.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <libgen.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <sys/time.h>
#include <time.h>

void *LoadLibraryA(const char *name)
{
    Dl_info self;
    char own[1024], base[256], wanted[300], path[1400];
    if (name == NULL || !dladdr((void *)LoadLibraryA, &self) || self.dli_fname == NULL) return NULL;
    snprintf(own, sizeof own, "%s", self.dli_fname);
    snprintf(base, sizeof base, "%s", name);
    char *file = strrchr(base, '\\') ? strrchr(base, '\\') + 1 : base;
    size_t n = strlen(file);
    if (n > 4 && strcasecmp(file + n - 4, ".dll") == 0) file[n - 4] = '\0';
    snprintf(wanted, sizeof wanted, "%s.so", file);
    const char *dir = dirname(own);
    DIR *d = opendir(dir);
    if (d == NULL) return NULL;
    void *handle = NULL;
    for (struct dirent *e; handle == NULL && (e = readdir(d)) != NULL;)
        if (strcasecmp(e->d_name, wanted) == 0) {
            snprintf(path, sizeof path, "%s/%s", dir, e->d_name);
            handle = dlopen(path, RTLD_NOW | RTLD_LOCAL);
        }
    closedir(d);
    return handle;
}

void *GetProcAddress(void *module, const char *name)
{
    return module == NULL || name == NULL ? NULL : dlsym(module, name);
}

int32_t FreeLibrary(void *module)
{
    return module != NULL && dlclose(module) == 0;
}

struct system_time { int16_t year, month, day_of_week, day, hour, minute, second, milliseconds; };

void GetLocalTime(struct system_time *t)
{
    struct timeval now;
    struct tm local;
    gettimeofday(&now, NULL);
    localtime_r(&now.tv_sec, &local);
    t->year = local.tm_year + 1900;
    t->month = local.tm_mon + 1;
    t->day_of_week = local.tm_wday;
    t->day = local.tm_mday;
    t->hour = local.tm_hour;
    t->minute = local.tm_min;
    t->second = local.tm_sec;
    t->milliseconds = now.tv_usec / 1000;
}
