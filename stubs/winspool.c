/* Stand-in for the Windows print spooler (winspool.drv), so that RenteNix runs off Windows.
   A printer is a folder named by the printer name; a document is written, raw, to
   <folder>/<document name>.prn (documento.prn where the name is empty);
   what a document that is not ended holds is lost. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

typedef struct { char *nombre; FILE *documento; } Impresora;
typedef struct { const char *pDocName, *pOutputFile, *pDatatype; } DOC_INFO_1;

int OpenPrinterA(const char *nombre, Impresora **impresora, void *predeterminado)
{
    struct stat st;
    *impresora = NULL;
    if (nombre == NULL || stat(nombre, &st) != 0 || !S_ISDIR(st.st_mode))
        return 0;
    *impresora = calloc(1, sizeof **impresora);
    (*impresora)->nombre = strdup(nombre);
    return 1;
}

int StartDocPrinterA(Impresora *impresora, int nivel, const DOC_INFO_1 *info)
{
    char ruta[4096];
    const char *documento = info->pDocName && *info->pDocName ? info->pDocName : "documento";
    if (impresora == NULL || impresora->documento != NULL)
        return 0;
    snprintf(ruta, sizeof ruta, "%s/%s.prn", impresora->nombre, documento);
    impresora->documento = fopen(ruta, "wb");
    return impresora->documento != NULL;
}

int WritePrinter(Impresora *impresora, const void *datos, int largo, int *escritos)
{
    if (impresora == NULL || impresora->documento == NULL)
        return 0;
    *escritos = (int)fwrite(datos, 1, largo, impresora->documento);
    return *escritos == largo;
}

int EndDocPrinter(Impresora *impresora)
{
    if (impresora == NULL || impresora->documento == NULL)
        return 0;
    fclose(impresora->documento);
    impresora->documento = NULL;
    return 1;
}

int ClosePrinter(Impresora *impresora)
{
    if (impresora == NULL)
        return 0;
    free(impresora->nombre);
    free(impresora);
    return 1;
}
