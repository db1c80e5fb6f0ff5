/*
 * Stand-in for kernel32.dll's GetModuleHandle under Mono on Linux (the memory calls of
 * kernel32 are routed into Mono itself by /etc/mono/config).
 *
 * A module is a shared object already loaded into the process: NULL names the program itself.
 * The handle is the dynamic linker's handle; NULL when no such module is loaded.
 */
#include <dlfcn.h>

void *GetModuleHandle(const char *lpModuleName)
{
    return dlopen(lpModuleName, RTLD_LAZY | RTLD_NOLOAD);
}
