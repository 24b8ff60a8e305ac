/*
 * Stand-in for the PIN pad library dllTpvpcLatente.dll, a vendor's Windows DLL that drives the
 * device and talks to the card host. Built as libdllTpvpcLatente.so beside the service, where
 * Mono finds it for [DllImport("dllTpvpcLatente.dll")]. It drives no device and reaches no host:
 * it answers from its inputs and from what the card holder does at the PIN pad, which is set by
 * the environment of the process:
 *   TPVPC_PINPAD           AUTORIZADA | DENEGADA[:codigo] | P | T | G | A | ERROR:codigo
 *                          | TIMEOUT[:one of the others, which the host recorded]
 *                          unset or anything else: DENEGADA
 *   TPVPC_PINPAD_SEGUNDOS  seconds the card holder takes at the PIN pad (0 when unset)
 * Build: gcc -shared -fPIC -o libdllTpvpcLatente.so dllTpvpcLatente.c
 */
#include <pthread.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define MAX_OPS 256

typedef struct {
    char factura[128], importe[32], pedido[16], estado[2], resultado[16], codigo[8], fecha[20];
} operacion;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int iniciada = 0;
static char comercio[64], terminal[16];
static operacion ops[MAX_OPS];
static int nops = 0, npedido = 0;

static int vacio(const char *s) { return s == NULL || *s == '\0'; }

/* Copies s into d, escaped for XML text. */
static void xml_text(char *d, size_t n, const char *s)
{
    size_t used = 0;
    d[0] = '\0';
    for (; s != NULL && *s && used + 7 < n; s++) {
        const char *e = *s == '&' ? "&amp;" : *s == '<' ? "&lt;" : *s == '>' ? "&gt;" : NULL;
        if (e) { strcpy(d + used, e); used += strlen(e); }
        else d[used++] = *s;
        d[used] = '\0';
    }
}

int fnDllIniTpvpcLatente(const char *cComercio, const char *cTerminal, const char *cClaveFirma,
                         const char *cConfPuerto, const char *cVersion)
{
    if (vacio(cComercio)) return -3;
    if (vacio(cTerminal)) return -4;
    if (vacio(cClaveFirma)) return -5;
    if (vacio(cConfPuerto)) return -10;
    if (vacio(cVersion)) return -11;
    pthread_mutex_lock(&lock);
    xml_text(comercio, sizeof comercio, cComercio);
    xml_text(terminal, sizeof terminal, cTerminal);
    iniciada = 1;
    pthread_mutex_unlock(&lock);
    return 0;
}

int fnDllParaTpvpcLatente(void)
{
    iniciada = 0;
    return 0;
}

/* Fills op with the outcome named by what (see the top of this file). */
static void resultado_de(const char *what, operacion *op)
{
    const char *cod = strchr(what, ':');
    strcpy(op->codigo, "");
    if (strncmp(what, "AUTORIZADA", 10) == 0) {
        strcpy(op->estado, "F"); strcpy(op->resultado, "Autorizada"); strcpy(op->codigo, "000");
    } else if (strcmp(what, "P") == 0) {
        strcpy(op->estado, "P"); strcpy(op->resultado, "Pendiente");
    } else if (strcmp(what, "T") == 0) {
        strcpy(op->estado, "T"); strcpy(op->resultado, "Fallo tecnico");
    } else if (strcmp(what, "G") == 0) {
        strcpy(op->estado, "G"); strcpy(op->resultado, "Denegada");
    } else if (strcmp(what, "A") == 0) {
        strcpy(op->estado, "A"); strcpy(op->resultado, "Anulada");
    } else {
        strcpy(op->estado, "F"); strcpy(op->resultado, "Denegada");
        snprintf(op->codigo, sizeof op->codigo, "%s", cod != NULL && strncmp(what, "DENEGADA:", 9) == 0 ? cod + 1 : "190");
    }
}

/* Appends to out (size n) at *len; *len keeps the length the text would have untruncated. */
static void anadir(char *out, int n, int *len, const char *fmt, ...)
{
    va_list args;
    va_start(args, fmt);
    *len += vsnprintf(out + (*len < n ? *len : 0), *len < n ? (size_t)(n - *len) : 0, fmt, args);
    va_end(args);
}

static void escribir_operacion(char *out, int n, int *len, const char *tipo, const operacion *op)
{
    anadir(out, n, len,
        "<%s><tipoPago>PAGO</tipoPago><importe>%s</importe><moneda>978</moneda>"
        "<tarjetaComercioRecibo>************0000</tarjetaComercioRecibo><tarjetaClienteRecibo>************0000</tarjetaClienteRecibo>"
        "<tarjeta>************0000</tarjeta><comercio>%s</comercio><terminal>%s</terminal><pedido>%s</pedido>"
        "<identificadorRTS>RTS%s</identificadorRTS><factura>%s</factura><fechaOperacion>%s</fechaOperacion>"
        "<estado>%s</estado><resultado>%s</resultado><codigoRespuesta>%s</codigoRespuesta>"
        "<numAutorizacion>%s</numAutorizacion></%s>",
        tipo, op->importe, comercio, terminal, op->pedido, op->pedido, op->factura, op->fecha,
        op->estado, op->resultado, op->codigo, strcmp(op->codigo, "000") == 0 ? op->pedido : "", tipo);
}

int fnDllOperPinPad(const char *cImporte, const char *cFactura, const char *cTipoOper,
                    char *cXMLResp, int iTamMaxResp)
{
    const char *what = getenv("TPVPC_PINPAD");
    const char *segundos = getenv("TPVPC_PINPAD_SEGUNDOS");
    operacion op;
    time_t now;
    int timeout, len;
    unsigned espera;

    if (!iniciada) return -1;
    if (cXMLResp == NULL || iTamMaxResp <= 0) return -17;
    cXMLResp[0] = '\0';
    /* sleep() ends early when a signal arrives (Mono's garbage collector sends them): go on. */
    for (espera = segundos != NULL ? (unsigned)atoi(segundos) : 0; espera > 0; espera = sleep(espera));
    if (what == NULL) what = "DENEGADA";

    if (strncmp(what, "ERROR:", 6) == 0) {
        len = snprintf(cXMLResp, iTamMaxResp,
            "<Operaciones><Error><codigo>%s</codigo><mensaje>Error en la operacion</mensaje>"
            "<descripcion>Error devuelto por el PIN pad</descripcion></Error></Operaciones>", what + 6);
        return len < iTamMaxResp ? 0 : -17;
    }
    timeout = strncmp(what, "TIMEOUT", 7) == 0;
    if (timeout && what[7] != ':') return -2;

    memset(&op, 0, sizeof op);
    resultado_de(timeout ? what + 8 : what, &op);
    xml_text(op.factura, sizeof op.factura, cFactura);
    xml_text(op.importe, sizeof op.importe, cImporte);
    now = time(NULL);
    strftime(op.fecha, sizeof op.fecha, "%Y%m%d %H%M%S", localtime(&now));
    pthread_mutex_lock(&lock);
    snprintf(op.pedido, sizeof op.pedido, "%06d", ++npedido);
    if (nops < MAX_OPS) ops[nops++] = op;
    pthread_mutex_unlock(&lock);
    if (timeout) return -2;

    len = 0;
    anadir(cXMLResp, iTamMaxResp, &len, "<Operaciones>");
    escribir_operacion(cXMLResp, iTamMaxResp, &len, "resultadoOperacion", &op);
    anadir(cXMLResp, iTamMaxResp, &len, "<version>1.0</version></Operaciones>");
    if (len >= iTamMaxResp) { cXMLResp[0] = '\0'; return -17; }
    return 0;
}

int fnDllOperConsulta(const char *cNumPedido, const char *cRTS, const char *cFactura,
                      const char *cFechaIni, const char *cFechaFin, const char *cTipo,
                      const char *cResultado, const char *cNumPagina, char *cXMLResp, int iTamMaxResp)
{
    char factura[128];
    int i, n = 0, len;

    if (!iniciada) return -1;
    if (cXMLResp == NULL || iTamMaxResp <= 0) return -17;
    xml_text(factura, sizeof factura, cFactura);
    len = 0;
    anadir(cXMLResp, iTamMaxResp, &len, "<consultas><resultadoConsulta>");
    pthread_mutex_lock(&lock);
    for (i = 0; i < nops; i++) {
        if (strcmp(ops[i].factura, factura) != 0) continue;
        n++;
        escribir_operacion(cXMLResp, iTamMaxResp, &len, "operacion", &ops[i]);
    }
    pthread_mutex_unlock(&lock);
    anadir(cXMLResp, iTamMaxResp, &len,
                    "<numoperaciones>%d</numoperaciones><numpagina>1</numpagina><totalpaginas>1</totalpaginas>"
                    "<comercio>%s</comercio><timestamp>%ld</timestamp><firma></firma></resultadoConsulta>"
                    "<version>1.0</version></consultas>", n, comercio, (long)time(NULL));
    if (len >= iTamMaxResp) { cXMLResp[0] = '\0'; return -17; }
    return 0;
}
