/*
 * STAND-IN de kernel32.dll de Windows: solo CloseHandle, que declara src/wsmmonitoreo.asmx.vb.
 * Los tokens del stand-in de advapi32 son ids de usuario: no hay nada que cerrar.
 */
#include <stdint.h>

int64_t CloseHandle(intptr_t handle) { return 1; }
