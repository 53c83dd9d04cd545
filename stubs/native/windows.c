/* Stand-in for the Windows DLLs that the client's Declare statements call: user32 (GetDC,
   ReleaseDC), kernel32 (CreateFileA, CloseHandle) and winspool (the raw printing calls). Each
   calling assembly maps those DLLs here with a Mono <dllmap>. A port or a printer is a file named
   after it, in the folder $BIOSIGN_PUERTOS (the current folder when unset); what is sent to it is
   appended there. CreateFileA opens the file through the runtime (Mono's embedding API), because
   the caller wraps the handle in a FileStream, which takes only handles the runtime knows. */
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <unistd.h>

extern void *mono_domain_get(void);
extern void *mono_get_corlib(void);
extern void *mono_class_from_name(void *imagen, const char *espacio, const char *nombre);
extern void *mono_class_get_method_from_name(void *clase, const char *nombre, int parametros);
extern void *mono_string_new(void *dominio, const char *texto);
extern void *mono_runtime_invoke(void *metodo, void *objeto, void **argumentos, void **excepcion);
extern void *mono_object_unbox(void *objeto);
extern unsigned int mono_gchandle_new(void *objeto, int fijo);
extern void *mono_gchandle_get_target(unsigned int referencia);
extern void mono_gchandle_free(unsigned int referencia);

int GetDC(int hwnd) { return 1; }
int ReleaseDC(int hwnd, int hdc) { return 1; }

static void ruta_de(const char *nombre, char *ruta, size_t largo) {
    const char *carpeta = getenv("BIOSIGN_PUERTOS");
    snprintf(ruta, largo, "%s/%s", carpeta && *carpeta ? carpeta : ".", nombre);
}

static void *metodo(const char *clase, const char *nombre, int parametros) {
    return mono_class_get_method_from_name(mono_class_from_name(mono_get_corlib(), "System.IO", clase), nombre, parametros);
}

static unsigned int flujos[1024];

int CreateFileA(const char *nombre, int acceso, int compartir, void *seguridad, int disposicion, int atributos, int plantilla) {
    char ruta[4096];
    int modo = 6; /* FileMode.Append */
    void *excepcion = NULL;
    ruta_de(nombre, ruta, sizeof ruta);
    void *argumentos[] = { mono_string_new(mono_domain_get(), ruta), &modo };
    void *flujo = mono_runtime_invoke(metodo("File", "Open", 2), NULL, argumentos, &excepcion);
    if (excepcion || !flujo) return -1;
    long handle = *(long *) mono_object_unbox(mono_runtime_invoke(metodo("FileStream", "get_Handle", 0), flujo, NULL, NULL));
    flujos[handle % 1024] = mono_gchandle_new(flujo, 0);
    return (int) handle;
}

int CloseHandle(int handle) {
    unsigned int referencia = flujos[handle % 1024];
    if (!referencia) return 0;
    mono_runtime_invoke(metodo("Stream", "Dispose", 0), mono_gchandle_get_target(referencia), NULL, NULL);
    mono_gchandle_free(referencia);
    flujos[handle % 1024] = 0;
    return 1;
}

int OpenPrinterA(const char *nombre, long *handle, void *defecto) {
    char ruta[4096];
    ruta_de(nombre, ruta, sizeof ruta);
    *handle = open(ruta, O_WRONLY | O_CREAT | O_APPEND, 0644);
    return *handle >= 0;
}
int ClosePrinter(long handle) { return close((int) handle) == 0; }
int StartDocPrinterA(long handle, int nivel, void *documento) { return 1; }
int EndDocPrinter(long handle) { return 1; }
int StartPagePrinter(long handle) { return 1; }
int EndPagePrinter(long handle) { return 1; }
int WritePrinter(long handle, const void *datos, int cuenta, int *escritos) {
    *escritos = (int) write((int) handle, datos, cuenta);
    return *escritos == cuenta;
}
