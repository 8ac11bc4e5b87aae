/*
 * Stand-in for LCompXP.dll, the driver library of the L-1450 data-acquisition board, which is not
 * on these machines. It answers the calls that mdlDAQ and mdlDAQPipes make and plays the board's
 * part: an ADC stream and a DAC stream, each a ring in memory with a position counter, run in real
 * time by a thread once the device is started. The two DAC outputs are wired back to ADC channels
 * 14 (DAC A) and 15 (DAC B); every other ADC channel reads 0.
 *
 * Built by src/Response11.vbproj with gcc as libLCompXP.so beside Response11.exe, where Mono finds
 * DllImport("LCompXP.dll").
 */
#include <math.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define STREAM_ADC 1            /* pADC */
#define STREAM_DAC 2            /* pDAC */
#define ADC_PAGE 1000           /* words written every tick: 100 blocks of 10 slots, 50 us a block */
#define DAC_PAGE 500            /* words played every tick: 250 A/B pairs, 20 us a pair */
#define TICK_NS 5000000L        /* 5 ms a page */

#pragma pack(push, 1)
typedef struct {                /* ADC_PAR and DAC_PAR share the first field */
    int16_t s_Type;
} DAQ_PAR;

typedef struct {                /* ADC_PAR of L1450XP.vb */
    int16_t s_Type, FIFO, IRQStep, Pages, AutoInit;
    double dRate, dKadr, dScale;
    int16_t Rate, Kadr, Scale, FPDelay;
    int16_t SynchroType, SynchroSensitivity, SynchroMode, AdChannel, AdPorog;
    int16_t NCh;
    int16_t Chn[128];
    int16_t IrqEna, AdcEna;
} ADC_PAR;

typedef struct {                /* ASYNC_PAR of L1450XP.vb */
    int16_t s_Type, FIFO, IRQStep, Pages;
    double dRate;
    int16_t Rate, NCh;
    int16_t Chn[128];
    int16_t Data[128];
    int32_t Mode;
} ASYNC_PAR;
#pragma pack(pop)

typedef struct {
    int16_t *ring;
    int32_t size;               /* words in the ring */
    volatile int32_t counter;   /* position in the ring: 0, page, 2 * page ... size - page, 0 */
} STREAM;

static const double ADCMaxLevels[4] = {10, 2.5, 0.625, 0.15625};

static int device;              /* the instance handed out by CreateInstance */
static STREAM adc, dac;
static int16_t chn[128];
static int nch;
static int16_t dac_level[2];
static pthread_t board;
static volatile int running;

static STREAM *stream(int32_t id) { return id == STREAM_ADC ? &adc : (id == STREAM_DAC ? &dac : NULL); }

/* A DAC word's low 12 bits are its signed code; the ADC reads it on the slot's range. */
static int16_t dac_to_adc(int16_t word, int range)
{
    int code = word & 0xFFF;
    if (code >= 2048) code -= 4096;
    double v = round(code * 5.0 / 2047.0 / (ADCMaxLevels[range & 3] / 8000.0));
    return (int16_t)(v > 32767 ? 32767 : (v < -32768 ? -32768 : v));
}

/* One tick: the ADC page and the DAC page of the same 5 ms, then both counters move on. */
static void play_page(void)
{
    int apos = adc.counter % adc.size, dpos = dac.counter % dac.size;
    for (int b = 0; b < ADC_PAGE / 10; b++) {
        int pair = b * 50 / 20;
        for (int s = 0; s < 10; s++) {
            int ch = s < nch ? (chn[s] & 0x3F) : 0;
            int16_t v = 0;
            if (ch == 14 || ch == 15) v = dac_to_adc(dac.ring[dpos + 2 * pair + (ch - 14)], chn[s] >> 6);
            adc.ring[apos + b * 10 + s] = v;
        }
    }
    __sync_synchronize();
    adc.counter = (apos + ADC_PAGE) % adc.size;
    dac.counter = (dpos + DAC_PAGE) % dac.size;
}

static void *board_thread(void *arg)
{
    struct timespec next;
    (void)arg;
    clock_gettime(CLOCK_MONOTONIC, &next);
    while (running) {
        next.tv_nsec += TICK_NS;
        if (next.tv_nsec >= 1000000000L) { next.tv_nsec -= 1000000000L; next.tv_sec++; }
        clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &next, NULL);
        if (running) play_page();
    }
    return NULL;
}

void *CreateInstance(int32_t slot) { (void)slot; return &device; }
int32_t API_QueryInterface(void *dev, char **iid, void **ppv) { (void)iid; *ppv = dev; return 0; }
int32_t API_Release(void *dev) { (void)dev; return 0; }
void *API_OpenLDevice(void *dev) { (void)dev; return (void *)(intptr_t)1; }
int32_t API_CloseLDevice(void *dev) { (void)dev; return 0; }
int32_t API_LoadBios(void *dev, const char *name) { (void)dev; (void)name; return 0; }
int32_t API_PlataTest(void *dev) { (void)dev; return 0; }
int32_t API_EnableCorrection(void *dev, int16_t ena) { (void)dev; (void)ena; return 0; }

int32_t API_ReadPlataDescr(void *dev, void *pd)
{
    (void)dev;
    memset(pd, 0, 128);
    memcpy((char *)pd + 9, "L1450", 6);
    return 0;
}

/* s_Type 9 sets a DAC output: Mode is the channel, Data[0] the code. */
int32_t API_IoAsync(void *dev, ASYNC_PAR *sp)
{
    (void)dev;
    if (sp->s_Type != 9 || sp->Mode < 0 || sp->Mode > 1) return 1;
    dac_level[sp->Mode] = sp->Data[0];
    return 0;
}

int32_t API_FillDAQparameters(void *dev, DAQ_PAR *sp)
{
    (void)dev;
    if (sp->s_Type == STREAM_ADC) {
        ADC_PAR *ap = (ADC_PAR *)sp;
        nch = ap->NCh < 0 ? 0 : (ap->NCh > 128 ? 128 : ap->NCh);
        memcpy(chn, ap->Chn, sizeof chn);
        return 0;
    }
    return sp->s_Type == STREAM_DAC ? 0 : 1;
}

int32_t API_RequestBufferStream(void *dev, int32_t *size, int32_t id)
{
    STREAM *st = stream(id);
    (void)dev;
    if (st == NULL || *size <= 0 || running) return 1;
    if (st->size != *size) {
        free(st->ring);
        st->ring = calloc((size_t)*size, sizeof(int16_t));
        st->size = st->ring ? *size : 0;
    }
    return st->ring ? 0 : 1;
}

int32_t API_SetParametersStream(void *dev, void *sp, int32_t *used, void **data, void **sync, int32_t id)
{
    STREAM *st = stream(id);
    (void)dev; (void)sp;
    if (st == NULL || st->ring == NULL) return 1;
    *used = st->size;
    *data = st->ring;
    *sync = (void *)&st->counter;
    return 0;
}

int32_t API_InitStartLDevice(void *dev)
{
    (void)dev;
    if (adc.size < ADC_PAGE || dac.size < DAC_PAGE) return 1;
    adc.counter = 0;
    dac.counter = 0;
    return 0;
}

int32_t API_StartLDevice(void *dev)
{
    (void)dev;
    if (running) return 0;
    running = 1;
    if (pthread_create(&board, NULL, board_thread, NULL) != 0) { running = 0; return 1; }
    return 0;
}

int32_t API_StopLDevice(void *dev)
{
    (void)dev;
    if (!running) return 0;
    running = 0;
    pthread_join(board, NULL);
    return 0;
}
