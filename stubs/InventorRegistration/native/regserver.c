/* Stands in for a COM server library's registration entry points (InventorVault, IVComponent, TSVaultLib):
   built once per library name (LIBNAME); each call reports itself and returns S_OK. */
#include <stdio.h>

#ifndef LIBNAME
#define LIBNAME "library"
#endif

int DllRegisterServer(void)
{
    printf("%s: DllRegisterServer\n", LIBNAME);
    fflush(stdout);
    return 0;
}

int DllUnregisterServer(void)
{
    printf("%s: DllUnregisterServer\n", LIBNAME);
    fflush(stdout);
    return 0;
}
