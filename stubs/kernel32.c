/* Stand-in for Windows' kernel32 (not to be had here): the three calls that R2Api declares,
   over dlopen, dlsym and dlclose. Built as libkernel32.so, which Mono loads for "kernel32". */
#include <dlfcn.h>

void *LoadLibrary(const char *name) { return dlopen(name, RTLD_NOW); }

void *GetProcAddress(void *module, const char *name) { return dlsym(module, name); }

int FreeLibrary(void *module) { return dlclose(module) == 0; }
