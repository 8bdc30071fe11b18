/*
 * STAND-IN de advapi32.dll de Windows (inicio de sesión de Windows), que no existe fuera de Windows.
 * Solo las funciones que declara src/wsmmonitoreo.asmx.vb. LogonUserA solo inicia la sesión de las
 * cuentas del archivo CUENTAS (stubs/native/cuentas, una por línea: "dominio|usuario|contraseña";
 * start.sh compila su ruta) y da como token el id de usuario del proceso: en Linux, WindowsIdentity
 * de Mono toma el token como id de usuario, así que Impersonate conserva el mismo usuario.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

int64_t RevertToSelf(void) { return 1; }

int LogonUserA(const char *usuario, const char *dominio, const char *contrasena,
               int tipo, int proveedor, intptr_t *token)
{
    char buscada[512], linea[512];
    int valida = 0;
    FILE *cuentas = fopen(CUENTAS, "r");
    snprintf(buscada, sizeof buscada, "%s|%s|%s", dominio ? dominio : "", usuario ? usuario : "",
             contrasena ? contrasena : "");
    while (cuentas && !valida && fgets(linea, sizeof linea, cuentas)) {
        linea[strcspn(linea, "\r\n")] = 0;
        valida = strcmp(linea, buscada) == 0;
    }
    if (cuentas) fclose(cuentas);
    if (!valida) return 0;
    *token = (intptr_t)getuid();
    return 1;
}

int DuplicateToken(intptr_t token, int nivel, intptr_t *duplicado)
{
    *duplicado = token;
    return 1;
}
