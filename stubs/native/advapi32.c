/*
 * STAND-IN de advapi32.dll de Windows (inicio de sesión de Windows), que no existe fuera de Windows.
 * Solo las funciones que declara src/wsmmonitoreo.asmx.vb. LogonUserA siempre inicia la sesión y da
 * como token el id de usuario del proceso: en Linux, WindowsIdentity de Mono toma el token como id de
 * usuario, así que Impersonate conserva el mismo usuario.
 */
#include <stdint.h>
#include <unistd.h>

int64_t RevertToSelf(void) { return 1; }

int LogonUserA(const char *usuario, const char *dominio, const char *contrasena,
               int tipo, int proveedor, intptr_t *token)
{
    *token = (intptr_t)getuid();
    return 1;
}

int DuplicateToken(intptr_t token, int nivel, intptr_t *duplicado)
{
    *duplicado = token;
    return 1;
}
