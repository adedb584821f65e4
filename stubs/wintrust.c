/*
 * Stand-in for WinVerifyTrust (wintrust.dll, Windows only), built into libwintrust.so beside the
 * program, where Mono finds it for wintrust.dll.
 * Authenticode cannot be checked here, so every file is answered as unsigned:
 * TRUST_E_NOSIGNATURE (0x800B0100), never 0. The signature check stays in force.
 */
#include <stdint.h>

#define TRUST_E_NOSIGNATURE ((int32_t)0x800B0100u)

int32_t WinVerifyTrust(void *hwnd, void *pgActionID, void *pWVTData)
{
    (void)hwnd;
    (void)pgActionID;
    (void)pWVTData;
    return TRUST_E_NOSIGNATURE;
}
