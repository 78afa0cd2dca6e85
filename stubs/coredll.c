/* Stand-in for coredll.dll, the Windows CE system library the program calls.
 * Written for this project; built by gcc into libcoredll.so, which the program's
 * .config maps coredll.dll, CoreDll.dll and Coredll to.
 * CryptGenRandom gives real random bytes; KernelIoControl gives a device id that
 * stays the same on this machine (derived from /etc/machine-id); the rest answer
 * as a device with nothing to show (no other window, no cursor, no sound, no SIP). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

int LoadCursor(int zero, int id) { return 0; }
int SetCursor(int handle) { return 0; }
int FindWindow(void *cls, void *name) { return 0; }
int FindWindowW(void *cls, void *name) { return 0; }
int SetForegroundWindow(int hwnd) { return 1; }
int PlaySound(void *sound, void *hmod, int flags) { return 1; }
int SipShowIM(int flags) { return 1; }
void *LocalAlloc(int flags, int bytes) { return calloc(1, bytes > 0 ? bytes : 1); }
void *LocalFree(void *mem) { free(mem); return NULL; }

int CryptAcquireContext(void **prov, void *container, void *provider, int type, int flags) {
    *prov = (void *)1;
    return 1;
}
int CryptReleaseContext(void *prov, int flags) { return 1; }
int CryptGenRandom(void *prov, int len, unsigned char *buf) {
    FILE *f = fopen("/dev/urandom", "rb");
    if (!f) return 0;
    size_t n = fread(buf, 1, len, f);
    fclose(f);
    return n == (size_t)len;
}

/* IOCTL_HAL_GET_DEVICEID: a DEVICE_ID (size, preset id offset/bytes, platform id offset/bytes)
 * followed by an 8-byte preset id and a 16-byte platform id */
int KernelIoControl(int code, void *in, int insize, unsigned char *out, int outsize, int *returned) {
    unsigned char id[24];
    char hex[64] = {0};
    uint64_t h = 1469598103934665603ULL;
    int i;
    FILE *f;
    if (code != 0x1010054 || outsize < 20 + 24) return 0;
    f = fopen("/etc/machine-id", "r");
    if (f) { if (!fgets(hex, sizeof hex, f)) hex[0] = 0; fclose(f); }
    for (i = 0; i < 24; i++) {
        h ^= (unsigned char)(hex[i % 32] + i);
        h *= 1099511628211ULL;
        id[i] = (unsigned char)(h >> 24);
    }
    int32_t hdr[5] = {20 + 24, 20, 8, 28, 16};
    memcpy(out, hdr, sizeof hdr);
    memcpy(out + 20, id, 24);
    if (returned) *returned = 20 + 24;
    return 1;
}
