/*
 * Stand-in for the two calls of Windows' kernel32 that mHDC.vb makes to build the serial number
 * shown in the registration dialog: GetSystemInfo and GlobalMemoryStatus. They report this
 * machine's real processor count and physical memory. The profile calls of mHDC.vb are left out,
 * so they fall back through the code's own error handling.
 *
 * Built by src/Response11.vbproj with gcc as libkernel32.so beside Response11.exe, where Mono finds
 * Lib "kernel32".
 */
#include <stdint.h>
#include <string.h>
#include <unistd.h>

typedef struct {                /* SYSTEM_INFO of mHDC.vb: nine 32-bit fields */
    int32_t dwOemID, dwPageSize, lpMinimumApplicationAddress, lpMaximumApplicationAddress;
    int32_t dwActiveProcessorMask, dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity;
    int32_t dwProcessorLevelRevision;
} SYSTEM_INFO;

typedef struct {                /* MEMORYSTATUS of mHDC.vb: eight 32-bit fields */
    int32_t dwLength, dwMemoryLoad, dwTotalPhys, dwAvailPhys;
    int32_t dwTotalPageFile, dwAvailPageFile, dwTotalVirtual, dwAvailVirtual;
} MEMORYSTATUS;

/* A 32-bit field holds at most 4 GiB - 1 bytes; more reads as all ones, as on Windows. */
static int32_t clamp32(unsigned long long v) { return (int32_t)(uint32_t)(v > 0xFFFFFFFFull ? 0xFFFFFFFFull : v); }

void GetSystemInfo(SYSTEM_INFO *si)
{
    long n = sysconf(_SC_NPROCESSORS_ONLN);
    memset(si, 0, sizeof *si);
    si->dwPageSize = (int32_t)sysconf(_SC_PAGESIZE);
    si->dwNumberOfProcessors = (int32_t)(n > 0 ? n : 1);
    si->dwActiveProcessorMask = (int32_t)(si->dwNumberOfProcessors >= 32 ? -1 : (1 << si->dwNumberOfProcessors) - 1);
}

void GlobalMemoryStatus(MEMORYSTATUS *ms)
{
    unsigned long long page = (unsigned long long)sysconf(_SC_PAGESIZE);
    unsigned long long total = page * (unsigned long long)sysconf(_SC_PHYS_PAGES);
    unsigned long long avail = page * (unsigned long long)sysconf(_SC_AVPHYS_PAGES);
    memset(ms, 0, sizeof *ms);
    ms->dwLength = (int32_t)sizeof *ms;
    ms->dwTotalPhys = clamp32(total);
    ms->dwAvailPhys = clamp32(avail);
    ms->dwMemoryLoad = total ? (int32_t)(100 - avail * 100 / total) : 0;
}
