/* Stand-in for the USB3104A card's driver DLL (USB3104A.dll): not the driver, but a plain
   simulation that lets the declarations in src/ run where no card, driver or Windows is to be
   had. It exports each declared call under its declared name and simulates two cards on a
   loopback bench: AI channel N reads AO channel N mod 2, DIO port 0 line N is wired to port 1
   line N, counter N counts the edges of port 0 line N. The cards' state lasts while the
   library is loaded. A refused call returns 0 and sets errno, which the caller reads with
   Marshal.GetLastWin32Error(). Built by USB3104A.targets. */
#include <errno.h>
#include <fcntl.h>
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/select.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

#define ERROR_NO_AVAILABLE_SAMPS ((int)0xE0000001)
#define ERROR_TASK_FAIL ((int)0xE0000002)
#define ERROR_RATE_OVER_RANGE ((int)0xE0000003)
#define FAIL(e) do { errno = (e); return 0; } while (0)
#define DEV CARD *c = dev(h); if (!c) return 0
#define ONE_DEMAND 0
#define FINITE 2
#define AOBUF 65536 /* AO buffer, samples a channel */

typedef uint32_t U32;

/* The structures of src/USB3104A.VB, field by field */
typedef struct { U32 nChannel, nSampleRange, nRefGround, nReserved[3]; } AI_CH_PARAM;
typedef struct {
    U32 nSampChanCount; AI_CH_PARAM CHParam[16];
    U32 nSampleSignal, nReserved0, nReserved1, nSampleMode, nSampsPerChan; double fSampleRate;
    U32 nClockSource, bClockOutput, nReserved2, nReserved3, bDTriggerEn, nDTriggerDir, bATriggerEn,
        nATriggerDir, nATrigChannel;
    float fTriggerLevel; U32 nTriggerSens, nDelaySamps, nReserved[6];
} AI_PARAM;
typedef struct { U32 bChannelEn, nSampleRange, nReserved[4]; } AO_CH_PARAM;
typedef struct {
    AO_CH_PARAM CHParam[2]; U32 nSampleMode, nSampsPerChan; double fSampleRate;
    U32 nClockSource, bClockOutput, bRegenModeEn, nReserved0, bDTriggerEn, nDTriggerDir, nTriggerSens,
        nDelaySamps, nReserved[6];
} AO_PARAM;
typedef struct {
    U32 nChannelCount, nSampRangeCount, nSampGainCount, nCouplingCount, nImpedanceCount,
        nDepthOfMemory, nSampResolution, nSampCodeCount, nTrigLvlResolution, nTrigLvlCodeCount,
        nReserved[4];
} MAIN_INFO;
typedef struct { double fMaxRate, fMinRate, fTimerBase; U32 nDivideMode, nRateType, nReserved[2]; } RATE_INFO;
typedef struct {
    U32 bTaskDone, bTriggered, nTaskState, nAvailSampsPerChan, nMaxAvailSampsPerChan, nBufSampsPerChan;
    int64_t nSampsPerChanAcquired;
    U32 nHardFlowCnt, nSoftFlowCnt, nInitTaskCnt, nReleaseTaskCnt, nStartTaskCnt, nStopTaskCnt,
        nTransRate, nReserved[5];
} STATUS;
typedef struct {
    U32 nSampleRange, nReserved0;
    double fMaxVolt, fMinVolt, fAmplitude, fHalfOfAmp, fCodeWidth, fOffsetVolt, fOffsetCode;
    char strDesc[16]; U32 nPolarity, nCodeCount; int32_t nMaxCode, nMinCode; U32 nReserved[4];
} RANGE_INFO;
typedef struct { U32 nPulseDir, bInitReset, bFullReset, nReserved[3]; } CTR_PARAM;
typedef struct { uint8_t bOutputEn[8]; U32 nReserved[3]; } DIO_PARAM;

/* The bench */
typedef struct { /* one side's task: AI (side 0) or AO (side 1) */
    int init, run, trig, trigEn; U32 mode, n; double rate, t0, tStop; uint64_t taken;
    U32 nInit, nRelease, nStart, nStop;
} TASK;
typedef struct { int init, run, level; U32 count; CTR_PARAM p; } COUNTER;
typedef struct {
    U32 lgc, phys, used, pid, caled[2];
    TASK t[2]; AI_PARAM ai, aiSaved; AO_PARAM ao, aoSaved; int saved[2];
    int16_t q[AOBUF][2], out[2]; uint64_t queued; /* AO queue (scan by scan) and outputs, codes */
    COUNTER ctr[2]; int dioInit[2]; DIO_PARAM dio[2]; U32 drive[2];
} CARD;

static CARD cards[2] = { { .lgc = 0, .phys = 0 }, { .lgc = 1, .phys = 1 } };
static const double AI_MAX[4] = { 10, 5, 2, 1 };

static double now(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec + ts.tv_nsec / 1e9;
}

static CARD *dev(void *h)
{
    for (int i = 0; i < 2; i++)
        if (h == &cards[i] && cards[i].used) return h;
    errno = ERROR_TASK_FAIL;
    return NULL;
}

static double width(double maxVolt) { return maxVolt / 32768; }

/* the code of v volts at that code width, held inside lo..hi */
static int32_t code(double v, double codeWidth, int32_t lo, int32_t hi)
{
    double c = round(v / codeWidth);
    return c < lo ? lo : c > hi ? hi : (int32_t)c;
}
#define CODE(v, maxVolt) code(v, width(maxVolt), -32768, 32767)

/* Device and calibration */
U32 USB3104A_DEV_GetCount(void) { return 2; }

int USB3104A_DEV_Find(int *bLgcIdxList, int *bPhysIdxList, int *bUsedList, U32 nDemandCnt, U32 *pFoundCnt)
{
    U32 i;
    for (i = 0; i < 2 && i < nDemandCnt; i++) {
        bLgcIdxList[i] = cards[i].lgc; bPhysIdxList[i] = cards[i].phys; bUsedList[i] = cards[i].used;
    }
    *pFoundCnt = i;
    return 1;
}

void *USB3104A_DEV_Create(U32 nDeviceIdx, int bUsePhysIdx)
{
    for (int i = 0; i < 2; i++)
        if ((bUsePhysIdx ? cards[i].phys : cards[i].lgc) == nDeviceIdx && !cards[i].used) {
            cards[i].used = 1;
            return &cards[i];
        }
    errno = ERROR_TASK_FAIL;
    return NULL;
}

int USB3104A_DEV_GetCurrentIdx(void *h, U32 *pLgcIdx, U32 *pPhysIdx) { DEV; *pLgcIdx = c->lgc; *pPhysIdx = c->phys; return 1; }
int USB3104A_DEV_GetSpeed(void *h, U32 *pSpeed) { DEV; *pSpeed = 480; return 1; }
int USB3104A_DEV_GetSerialNum(void *h, U32 *pSerialNum) { DEV; *pSerialNum = 31040001 + c->lgc; return 1; }
int USB3104A_DEV_GetPowerMode(void *h, U32 *pPowerMode) { DEV; *pPowerMode = 1; return 1; }
int USB3104A_DEV_ConfigDialog(void *h) { DEV; return 1; }
int USB3104A_DEV_GetPhysIdx(void *h, U32 *pPhysIdx) { DEV; *pPhysIdx = c->phys; return 1; }
int USB3104A_DEV_GetUserPID(void *h, U32 *pUserPID) { DEV; *pUserPID = c->pid; return 1; }
int USB3104A_DEV_SetUserPID(void *h, U32 nUserPID) { DEV; c->pid = nUserPID; return 1; }

int USB3104A_DEV_GetVersion(void *h, U32 *pDllVer, U32 *pDriverVer, U32 *pFirmwareVer)
{
    DEV;
    *pDllVer = 0x0100; *pDriverVer = 0x0100; *pFirmwareVer = 0x0100;
    return 1;
}

int USB3104A_DEV_SetPhysIdx(void *h, U32 nPhysIdx)
{
    DEV;
    if (cards[1 - c->lgc].phys == nPhysIdx) FAIL(ERROR_TASK_FAIL);
    c->phys = nPhysIdx;
    return 1;
}

static int isCaled(CARD *c, int s, int *pCaled) { if (!c) return 0; *pCaled = c->caled[s]; return 1; }

static int selfCal(CARD *c, int s)
{
    if (!c) return 0;
    if (c->t[s].run) FAIL(ERROR_TASK_FAIL);
    c->caled[s] = 1;
    return 1;
}

int USB3104A_AI_IsCaled(void *h, int *pCaled) { return isCaled(dev(h), 0, pCaled); }
int USB3104A_AO_IsCaled(void *h, int *pCaled) { return isCaled(dev(h), 1, pCaled); }
int USB3104A_AI_SelfCal(void *h) { return selfCal(dev(h), 0); }
int USB3104A_AO_SelfCal(void *h) { return selfCal(dev(h), 1); }

/* Analog information and parameters */
static int mainInfo(CARD *c, int s, MAIN_INFO *m)
{
    if (!c) return 0;
    memset(m, 0, sizeof *m);
    m->nChannelCount = s ? 2 : 16; m->nSampRangeCount = s ? 1 : 4;
    m->nSampResolution = 16; m->nSampCodeCount = 65536;
    return 1;
}

static int rangeInfo(CARD *c, int s, U32 nChannel, U32 nSampleRange, RANGE_INFO *r)
{
    if (!c) return 0;
    if (nChannel >= (s ? 2u : 16u) || nSampleRange >= (s ? 1u : 4u)) FAIL(ERROR_TASK_FAIL);
    double v = s ? 10 : AI_MAX[nSampleRange];
    memset(r, 0, sizeof *r);
    r->nSampleRange = nSampleRange; r->fMaxVolt = v; r->fMinVolt = -v; r->fAmplitude = 2 * v;
    r->fHalfOfAmp = v; r->fCodeWidth = width(v);
    snprintf(r->strDesc, sizeof r->strDesc, "+/-%gV", v);
    r->nCodeCount = 65536; r->nMaxCode = 32767; r->nMinCode = -32768;
    return 1;
}

static int rateInfo(CARD *c, RATE_INFO *r)
{
    if (!c) return 0;
    memset(r, 0, sizeof *r);
    r->fMaxRate = 250000; r->fMinRate = 1;
    return 1;
}

static int rateOk(double rate)
{
    if (!(rate >= 1 && rate <= 250000)) FAIL(ERROR_RATE_OVER_RANGE);
    return 1;
}

static int aiReset(CARD *c, AI_PARAM *p)
{
    if (!c) return 0;
    memset(p, 0, sizeof *p);
    for (U32 i = 0; i < 16; i++) p->CHParam[i].nChannel = i;
    p->nSampChanCount = 1; p->nSampleMode = FINITE; p->nSampsPerChan = 1024; p->fSampleRate = 10000;
    return 1;
}

static int aoReset(CARD *c, AO_PARAM *p)
{
    if (!c) return 0;
    memset(p, 0, sizeof *p);
    p->CHParam[0].bChannelEn = 1;
    p->nSampleMode = FINITE; p->nSampsPerChan = 1024; p->fSampleRate = 10000;
    return 1;
}

static int aiVerify(CARD *c, const AI_PARAM *p)
{
    if (!c) return 0;
    U32 m = p->nSampleMode;
    int ok = p->nSampChanCount >= 1 && p->nSampChanCount <= 16 && p->nSampleSignal <= 7
        && (m == ONE_DEMAND || m == FINITE || m == 3) && (m != FINITE || p->nSampsPerChan >= 1)
        && p->nClockSource <= 1 && p->bClockOutput <= 1 && p->bDTriggerEn <= 1 && p->nDTriggerDir <= 2
        && p->bATriggerEn <= 1 && p->nATriggerDir <= 2 && p->nATrigChannel < 16
        && fabsf(p->fTriggerLevel) <= 10;
    for (U32 i = 0; ok && i < p->nSampChanCount; i++)
        ok = p->CHParam[i].nChannel < 16 && p->CHParam[i].nSampleRange < 4 && p->CHParam[i].nRefGround <= 2;
    if (!ok) FAIL(ERROR_TASK_FAIL);
    return rateOk(p->fSampleRate);
}

static int aoVerify(CARD *c, const AO_PARAM *p)
{
    if (!c) return 0;
    int ok = p->nSampleMode <= 3 && (p->nSampleMode != FINITE || p->nSampsPerChan >= 1)
        && (p->CHParam[0].bChannelEn || p->CHParam[1].bChannelEn) && p->nClockSource <= 1
        && p->bClockOutput <= 1 && p->bRegenModeEn <= 1 && p->bDTriggerEn <= 1 && p->nDTriggerDir <= 2;
    for (int i = 0; i < 2; i++)
        ok = ok && p->CHParam[i].bChannelEn <= 1 && p->CHParam[i].nSampleRange == 0;
    if (!ok) FAIL(ERROR_TASK_FAIL);
    return rateOk(p->fSampleRate);
}

static int save(CARD *c, int s, const void *p)
{
    if (!c) return 0;
    memcpy(s ? (void *)&c->aoSaved : &c->aiSaved, p, s ? sizeof(AO_PARAM) : sizeof(AI_PARAM));
    c->saved[s] = 1;
    return 1;
}

static int load(CARD *c, int s, void *p)
{
    if (!c) return 0;
    if (!c->saved[s]) return s ? aoReset(c, p) : aiReset(c, p);
    memcpy(p, s ? (void *)&c->aoSaved : &c->aiSaved, s ? sizeof(AO_PARAM) : sizeof(AI_PARAM));
    return 1;
}

/* Analog tasks */
static uint64_t reached(CARD *c, int s) /* samples a channel that the clock has moved */
{
    TASK *t = &c->t[s];
    uint64_t k = 0;
    if (t->mode == ONE_DEMAND) return t->taken;
    if (t->trig) {
        double e = ((t->run ? now() : t->tStop) - t->t0) * t->rate;
        k = e > 0 ? (uint64_t)e : 0;
    }
    if (t->mode == FINITE && k > t->n) k = t->n;
    if (s && !c->ao.bRegenModeEn && k > c->queued) k = c->queued;
    return k;
}

static void aoOut(CARD *c) /* the outputs hold the last sample that the clock has reached */
{
    TASK *t = &c->t[1];
    uint64_t k;
    if (!t->init || t->mode == ONE_DEMAND || !c->queued || !(k = reached(c, 1))) return;
    int16_t *scan = c->q[(k - 1) % (c->ao.bRegenModeEn ? c->queued : AOBUF)];
    for (int ch = 0; ch < 2; ch++)
        if (c->ao.CHParam[ch].bChannelEn) c->out[ch] = scan[ch];
}

static uint64_t space(CARD *c) { return AOBUF - c->queued + (c->ao.bRegenModeEn ? 0 : reached(c, 1)); }

static uint64_t available(CARD *c, int s) { return s ? space(c) : reached(c, 0) - c->t[0].taken; }

static int done(CARD *c, int s)
{
    TASK *t = &c->t[s];
    return t->init && t->mode == FINITE && reached(c, s) >= t->n;
}

static int initTask(CARD *c, int s, const void *p, void **pSampEvent)
{
    if (!c || !(s ? aoVerify(c, p) : aiVerify(c, p))) return 0;
    TASK *t = &c->t[s];
    if (s) {
        aoOut(c);
        c->ao = *(const AO_PARAM *)p; c->queued = 0;
        t->mode = c->ao.nSampleMode; t->n = c->ao.nSampsPerChan; t->rate = c->ao.fSampleRate;
        t->trigEn = c->ao.bDTriggerEn;
    } else {
        c->ai = *(const AI_PARAM *)p;
        t->mode = c->ai.nSampleMode; t->n = c->ai.nSampsPerChan; t->rate = c->ai.fSampleRate;
        t->trigEn = c->ai.bDTriggerEn || c->ai.bATriggerEn;
    }
    t->init = 1; t->run = t->trig = 0; t->taken = 0; t->nInit++;
    *pSampEvent = NULL;
    return 1;
}

static TASK *task(CARD *c, int s, int needRun) /* the side's task, refused unless set up (or running) */
{
    if (c && !(needRun ? c->t[s].run : c->t[s].init)) { errno = ERROR_TASK_FAIL; return NULL; }
    return c ? &c->t[s] : NULL;
}

static int start(CARD *c, int s)
{
    TASK *t = task(c, s, 0);
    if (!t) return 0;
    if (s) aoOut(c);
    t->run = 1; t->trig = !t->trigEn; t->t0 = now(); t->taken = 0; t->nStart++;
    return 1;
}

static int softTrig(CARD *c, int s)
{
    TASK *t = task(c, s, 1);
    if (!t) return 0;
    if (!t->trig) { t->trig = 1; t->t0 = now(); }
    return 1;
}

static int stop(CARD *c, int s)
{
    TASK *t = task(c, s, 0);
    if (!t) return 0;
    if (t->run) { t->tStop = now(); t->run = 0; }
    t->nStop++;
    return 1;
}

static int release(CARD *c, int s)
{
    TASK *t = task(c, s, 0);
    if (!t) return 0;
    if (s) aoOut(c);
    t->init = t->run = t->trig = 0; t->nRelease++;
    return 1;
}

static int status(CARD *c, int s, STATUS *st)
{
    if (!c) return 0;
    TASK *t = &c->t[s];
    memset(st, 0, sizeof *st);
    st->bTaskDone = done(c, s); st->bTriggered = t->trig;
    st->nAvailSampsPerChan = (U32)available(c, s); st->nSampsPerChanAcquired = (int64_t)reached(c, s);
    st->nInitTaskCnt = t->nInit; st->nReleaseTaskCnt = t->nRelease;
    st->nStartTaskCnt = t->nStart; st->nStopTaskCnt = t->nStop;
    return 1;
}

static int waitDone(CARD *c, int s, double fTimeout)
{
    if (!task(c, s, 0)) return 0;
    for (double end = now() + fTimeout; !done(c, s); usleep(1000))
        if (now() >= end) FAIL(ERROR_TASK_FAIL);
    return 1;
}

/* samples a channel that can move now: ONE_DEMAND one at once, else what comes within fTimeout */
static uint64_t await(CARD *c, int s, U32 *n, double fTimeout)
{
    uint64_t a;
    if (c->t[s].mode == ONE_DEMAND) return *n = *n > 0;
    for (double end = now() + fTimeout; (a = available(c, s)) < *n && now() < end;) usleep(1000);
    return a;
}

static double signal(CARD *c, U32 nChannel) /* volts of the sample signal for this AI channel */
{
    double ao0 = c->out[0] * width(10), ao1 = c->out[1] * width(10);
    double v[8] = { nChannel % 2 ? ao1 : ao0, 0, 4.096, -4.096, ao0, -ao0, ao1, -ao1 };
    return v[c->ai.nSampleSignal];
}

static int aiRead(CARD *c, double *volts, int32_t *codes, U32 n, U32 *pRead, U32 *pAvail, double fTimeout)
{
    if (!task(c, 0, 1)) return 0;
    uint64_t a = await(c, 0, &n, fTimeout);
    *pRead = 0; *pAvail = (U32)a;
    if (a < n) FAIL(ERROR_NO_AVAILABLE_SAMPS);
    aoOut(c);
    U32 m = c->ai.nSampChanCount;
    for (U32 i = 0; i < n; i++)
        for (U32 k = 0; k < m; k++) {
            double v = AI_MAX[c->ai.CHParam[k].nSampleRange];
            int32_t cd = CODE(signal(c, c->ai.CHParam[k].nChannel), v);
            if (volts) volts[i * m + k] = cd * width(v); else codes[i * m + k] = cd;
        }
    c->t[0].taken += n; *pRead = n; *pAvail = (U32)(a - n);
    return 1;
}

static int aoWrite(CARD *c, const double *volts, const int16_t *codes, U32 n, U32 *pWritten, U32 *pAvail, double fTimeout)
{
    TASK *t = task(c, 1, c && c->t[1].mode == ONE_DEMAND); /* ONE_DEMAND writes need a started task */
    if (!t) return 0;
    int en[2], m = 0;
    for (int ch = 0; ch < 2; ch++)
        if (c->ao.CHParam[ch].bChannelEn) en[m++] = ch;
    uint64_t a = await(c, 1, &n, fTimeout);
    *pWritten = 0; *pAvail = (U32)a;
    if (a < n) FAIL(ERROR_NO_AVAILABLE_SAMPS);
    for (U32 i = 0; i < n; i++)
        for (int k = 0; k < m; k++) {
            int16_t cd = volts ? CODE(volts[i * m + k], 10) : codes[i * m + k];
            if (t->mode == ONE_DEMAND) c->out[en[k]] = cd; else c->q[(c->queued + i) % AOBUF][en[k]] = cd;
        }
    if (t->mode != ONE_DEMAND) c->queued += n;
    *pWritten = n; *pAvail = (U32)(a - n);
    return 1;
}

int USB3104A_AI_GetMainInfo(void *h, MAIN_INFO *pMainInfo) { return mainInfo(dev(h), 0, pMainInfo); }
int USB3104A_AO_GetMainInfo(void *h, MAIN_INFO *pMainInfo) { return mainInfo(dev(h), 1, pMainInfo); }
int USB3104A_AI_GetVoltRangeInfo(void *h, U32 nChannel, U32 nSampleRange, RANGE_INFO *pRangeInfo) { return rangeInfo(dev(h), 0, nChannel, nSampleRange, pRangeInfo); }
int USB3104A_AO_GetVoltRangeInfo(void *h, U32 nChannel, U32 nSampleRange, RANGE_INFO *pRangeInfo) { return rangeInfo(dev(h), 1, nChannel, nSampleRange, pRangeInfo); }
int USB3104A_AI_GetRateInfo(void *h, RATE_INFO *pRateInfo) { return rateInfo(dev(h), pRateInfo); }
int USB3104A_AO_GetRateInfo(void *h, RATE_INFO *pRateInfo) { return rateInfo(dev(h), pRateInfo); }
int USB3104A_AI_ResetParam(void *h, AI_PARAM *pAIParam) { return aiReset(dev(h), pAIParam); }
int USB3104A_AO_ResetParam(void *h, AO_PARAM *pAOParam) { return aoReset(dev(h), pAOParam); }
int USB3104A_AI_VerifyParam(void *h, AI_PARAM *pAIParam) { return aiVerify(dev(h), pAIParam); }
int USB3104A_AO_VerifyParam(void *h, AO_PARAM *pAOParam) { return aoVerify(dev(h), pAOParam); }
int USB3104A_AI_SaveParam(void *h, AI_PARAM *pAIParam) { return save(dev(h), 0, pAIParam); }
int USB3104A_AO_SaveParam(void *h, AO_PARAM *pAOParam) { return save(dev(h), 1, pAOParam); }
int USB3104A_AI_LoadParam(void *h, AI_PARAM *pAIParam) { return load(dev(h), 0, pAIParam); }
int USB3104A_AO_LoadParam(void *h, AO_PARAM *pAOParam) { return load(dev(h), 1, pAOParam); }
int USB3104A_AI_InitTask(void *h, AI_PARAM *pAIParam, void **pSampEvent) { return initTask(dev(h), 0, pAIParam, pSampEvent); }
int USB3104A_AO_InitTask(void *h, AO_PARAM *pAOParam, void **pSampEvent) { return initTask(dev(h), 1, pAOParam, pSampEvent); }
int USB3104A_AI_StartTask(void *h) { return start(dev(h), 0); }
int USB3104A_AO_StartTask(void *h) { return start(dev(h), 1); }
int USB3104A_AI_SendSoftTrig(void *h) { return softTrig(dev(h), 0); }
int USB3104A_AO_SendSoftTrig(void *h) { return softTrig(dev(h), 1); }
int USB3104A_AI_GetStatus(void *h, STATUS *pAIStatus) { return status(dev(h), 0, pAIStatus); }
int USB3104A_AO_GetStatus(void *h, STATUS *pAOStatus) { return status(dev(h), 1, pAOStatus); }
int USB3104A_AI_WaitUntilTaskDone(void *h, double fTimeout) { return waitDone(dev(h), 0, fTimeout); }
int USB3104A_AO_WaitUntilTaskDone(void *h, double fTimeout) { return waitDone(dev(h), 1, fTimeout); }
int USB3104A_AI_StopTask(void *h) { return stop(dev(h), 0); }
int USB3104A_AO_StopTask(void *h) { return stop(dev(h), 1); }
int USB3104A_AI_ReleaseTask(void *h) { return release(dev(h), 0); }
int USB3104A_AO_ReleaseTask(void *h) { return release(dev(h), 1); }

int USB3104A_AI_ReadAnalog(void *h, double *fAnlgArray, U32 nReadSampsPerChan, U32 *pSampsPerChanRead, U32 *pAvailSampsPerChan, double fTimeout)
{
    return aiRead(dev(h), fAnlgArray, NULL, nReadSampsPerChan, pSampsPerChanRead, pAvailSampsPerChan, fTimeout);
}

int USB3104A_AI_ReadBinary(void *h, int32_t *nBinArray, U32 nReadSampsPerChan, U32 *pSampsPerChanRead, U32 *pAvailSampsPerChan, double fTimeout)
{
    return aiRead(dev(h), NULL, nBinArray, nReadSampsPerChan, pSampsPerChanRead, pAvailSampsPerChan, fTimeout);
}

int USB3104A_AO_WriteAnalog(void *h, double *fAnlgArray, U32 nWriteSampsPerChan, U32 *pSampsPerChanWritten, U32 *pAvailSampsPerChan, double fTimeout)
{
    return aoWrite(dev(h), fAnlgArray, NULL, nWriteSampsPerChan, pSampsPerChanWritten, pAvailSampsPerChan, fTimeout);
}

int USB3104A_AO_WriteBinary(void *h, int16_t *nBinArray, U32 nWriteSampsPerChan, U32 *pSampsPerChanWritten, U32 *pAvailSampsPerChan, double fTimeout)
{
    return aoWrite(dev(h), NULL, nBinArray, nWriteSampsPerChan, pSampsPerChanWritten, pAvailSampsPerChan, fTimeout);
}

int USB3104A_AO_ReadbackAnalog(void *h, double *fAnlgArray)
{
    DEV;
    aoOut(c);
    for (int ch = 0; ch < 2; ch++) fAnlgArray[ch] = c->out[ch] * width(10);
    return 1;
}

int USB3104A_AO_ReadbackBinary(void *h, int16_t *nBinArray)
{
    DEV;
    aoOut(c);
    nBinArray[0] = c->out[0]; nBinArray[1] = c->out[1];
    return 1;
}

/* Scaling with the range info passed in: volts = code x fCodeWidth */
static int toBin(const RANGE_INFO *r, int16_t *codes, const double *volts, U32 n, U32 *pSampsScaled)
{
    for (U32 i = 0; i < n; i++) codes[i] = (int16_t)code(volts[i], r->fCodeWidth, r->nMinCode, r->nMaxCode);
    *pSampsScaled = n;
    return 1;
}

int USB3104A_AI_ScaleBinToVolt(RANGE_INFO *pRangeInfo, void *pGainInfo, double *fVoltArray, int32_t *nBinArray, U32 nScaleSamps, U32 *pSampsScaled)
{
    for (U32 i = 0; i < nScaleSamps; i++) fVoltArray[i] = nBinArray[i] * pRangeInfo->fCodeWidth;
    *pSampsScaled = nScaleSamps;
    return 1;
}

int USB3104A_AO_ScaleBinToVolt(RANGE_INFO *pRangeInfo, double *fVoltArray, int16_t *nBinArray, U32 nScaleSamps, U32 *pSampsScaled)
{
    for (U32 i = 0; i < nScaleSamps; i++) fVoltArray[i] = nBinArray[i] * pRangeInfo->fCodeWidth;
    *pSampsScaled = nScaleSamps;
    return 1;
}

int USB3104A_AI_ScaleVoltToBin(RANGE_INFO *pRangeInfo, void *pGainInfo, int16_t *nBinArray, double *fVoltArray, U32 nScaleSamps, U32 *pSampsScaled)
{
    return toBin(pRangeInfo, nBinArray, fVoltArray, nScaleSamps, pSampsScaled);
}

int USB3104A_AO_ScaleVoltToBin(RANGE_INFO *pRangeInfo, int16_t *nBinArray, double *fVoltArray, U32 nScaleSamps, U32 *pSampsScaled)
{
    return toBin(pRangeInfo, nBinArray, fVoltArray, nScaleSamps, pSampsScaled);
}

/* Digital I/O and counters */
static int level(CARD *c, U32 port, U32 line) /* an output line drives, an input reads the wired line */
{
    for (int i = 0; i < 2; i++, port = 1 - port)
        if (c->dioInit[port] && c->dio[port].bOutputEn[line]) return c->drive[port] >> line & 1;
    return 0;
}

static void ctrSync(CARD *c) /* counter N counts the edges of port 0 line N */
{
    for (int n = 0; n < 2; n++) {
        COUNTER *k = &c->ctr[n];
        int v = level(c, 0, n);
        if (v != k->level && k->run && (k->p.nPulseDir == 2 || k->p.nPulseDir == (U32)v))
            k->count = k->count < UINT32_MAX ? k->count + 1 : k->p.bFullReset ? 0 : k->count;
        k->level = v;
    }
}

static COUNTER *counter(void *h, U32 nChannel, int needInit)
{
    CARD *c = dev(h);
    if (!c) return NULL;
    if (nChannel >= 2 || (needInit && !c->ctr[nChannel].init)) { errno = ERROR_TASK_FAIL; return NULL; }
    ctrSync(c);
    return &c->ctr[nChannel];
}

int USB3104A_CTR_InitTask(void *h, U32 nChannel, CTR_PARAM *pCTRParam)
{
    COUNTER *k = counter(h, nChannel, 0);
    if (!k) return 0;
    if (pCTRParam->nPulseDir > 2) FAIL(ERROR_TASK_FAIL);
    k->p = *pCTRParam; k->init = 1; k->run = 0;
    if (k->p.bInitReset) k->count = 0;
    return 1;
}

int USB3104A_CTR_StartTask(void *h, U32 nChannel) { COUNTER *k = counter(h, nChannel, 1); if (!k) return 0; k->run = 1; return 1; }
int USB3104A_CTR_StopTask(void *h, U32 nChannel) { COUNTER *k = counter(h, nChannel, 1); if (!k) return 0; k->run = 0; return 1; }
int USB3104A_CTR_ReleaseTask(void *h, U32 nChannel) { COUNTER *k = counter(h, nChannel, 1); if (!k) return 0; k->init = k->run = 0; return 1; }
int USB3104A_CTR_ReadCounter(void *h, U32 nChannel, U32 *pCountVal) { COUNTER *k = counter(h, nChannel, 1); if (!k) return 0; *pCountVal = k->count; return 1; }

static CARD *port(void *h, U32 nPort, int needInit)
{
    CARD *c = dev(h);
    if (c && (nPort >= 2 || (needInit && !c->dioInit[nPort]))) { errno = ERROR_TASK_FAIL; return NULL; }
    return c;
}
#define PORT(needInit) CARD *c = port(h, nPort, needInit); if (!c) return 0

int USB3104A_DIO_InitTask(void *h, U32 nPort, DIO_PARAM *pDIOParam) { PORT(0); c->dio[nPort] = *pDIOParam; c->dioInit[nPort] = 1; ctrSync(c); return 1; }
int USB3104A_DIO_GetParam(void *h, U32 nPort, DIO_PARAM *pDIOParam) { PORT(1); *pDIOParam = c->dio[nPort]; return 1; }
int USB3104A_DIO_WritePort(void *h, U32 nPort, U32 nPortData) { PORT(1); c->drive[nPort] = nPortData & 0xFF; ctrSync(c); return 1; }
int USB3104A_DIO_ReleaseTask(void *h, U32 nPort) { PORT(1); c->dioInit[nPort] = 0; ctrSync(c); return 1; }

int USB3104A_DIO_ReadPort(void *h, U32 nPort, U32 *pPortData)
{
    PORT(1);
    *pPortData = 0;
    for (U32 n = 0; n < 8; n++) *pPortData |= (U32)level(c, nPort, n) << n;
    return 1;
}

int USB3104A_DIO_ReadLines(void *h, U32 nPort, U32 *bLineDataArray)
{
    PORT(1);
    for (U32 n = 0; n < 8; n++) bLineDataArray[n] = level(c, nPort, n);
    return 1;
}

int USB3104A_DIO_WriteLines(void *h, U32 nPort, U32 *bLineDataArray)
{
    PORT(1);
    c->drive[nPort] = 0;
    for (U32 n = 0; n < 8; n++) c->drive[nPort] |= (U32)(bLineDataArray[n] != 0) << n;
    ctrSync(c);
    return 1;
}

int USB3104A_DIO_ReadLine(void *h, U32 nPort, U32 nLine, U32 *pLineData)
{
    PORT(1);
    if (nLine >= 8) FAIL(ERROR_TASK_FAIL);
    *pLineData = level(c, nPort, nLine);
    return 1;
}

int USB3104A_DIO_WriteLine(void *h, U32 nPort, U32 nLine, U32 bLineData)
{
    PORT(1);
    if (nLine >= 8 || !c->dio[nPort].bOutputEn[nLine]) FAIL(ERROR_TASK_FAIL);
    c->drive[nPort] = (c->drive[nPort] & ~(1u << nLine)) | (U32)(bLineData != 0) << nLine;
    ctrSync(c);
    return 1;
}

int USB3104A_DEV_Release(void *h)
{
    DEV;
    for (int s = 0; s < 2; s++)
        if (c->t[s].init) release(c, s);
    memset(c->ctr, 0, sizeof c->ctr);
    c->dioInit[0] = c->dioInit[1] = 0;
    c->used = 0;
    return 1;
}

/* Data files: the handle is the FILE*, the names come as plain ANSI strings */
void *USB3104A_FILE_Create(const char *strFileName, int nOptMode)
{
    static const int flags[5] = { 0, O_CREAT | O_EXCL, O_CREAT | O_TRUNC, 0, O_CREAT };
    if (nOptMode < 1 || nOptMode > 4) { errno = EINVAL; return NULL; }
    int fd = open(strFileName, O_RDWR | flags[nOptMode], 0644);
    return fd < 0 ? NULL : fdopen(fd, "r+b");
}

/* the seek lets reads and writes follow each other on one FILE */
U32 USB3104A_FILE_Read(FILE *hFile, void *pDataBuffer, U32 nSizeBytes) { fseeko(hFile, 0, SEEK_CUR); return (U32)fread(pDataBuffer, 1, nSizeBytes, hFile); }
U32 USB3104A_FILE_Write(FILE *hFile, void *pDataBuffer, U32 nSizeBytes) { fseeko(hFile, 0, SEEK_CUR); return (U32)fwrite(pDataBuffer, 1, nSizeBytes, hFile); }
int USB3104A_FILE_Release(FILE *hFile) { return fclose(hFile) == 0; }

uint64_t USB3104A_FILE_GetLength(FILE *hFile)
{
    struct stat st;
    fflush(hFile);
    return fstat(fileno(hFile), &st) ? 0 : (uint64_t)st.st_size;
}

int USB3104A_FILE_SetOffset(FILE *hFile, int64_t nOffsetBytes, int nBaseMode)
{
    static const int whence[3] = { SEEK_SET, SEEK_CUR, SEEK_END };
    if (nBaseMode < 0 || nBaseMode > 2) FAIL(EINVAL);
    return fseeko(hFile, nOffsetBytes, whence[nBaseMode]) == 0;
}

uint64_t USB3104A_FILE_GetDiskFreeBytes(const char *strDiskName)
{
    struct statvfs fs;
    return statvfs(strDiskName, &fs) ? 0 : (uint64_t)fs.f_bavail * fs.f_frsize;
}

/* Auxiliary calls */
static int rawStdin(struct termios *old) /* unbuffered, unechoed standard input on a terminal */
{
    struct termios raw;
    if (tcgetattr(0, old)) return 0;
    raw = *old;
    raw.c_lflag &= ~(ICANON | ECHO);
    tcsetattr(0, TCSANOW, &raw);
    return 1;
}

int USB3104A_AUX_kbhit(void)
{
    struct termios old;
    struct timeval none = { 0, 0 };
    fd_set in;
    int tty = rawStdin(&old);
    FD_ZERO(&in); FD_SET(0, &in);
    int hit = select(1, &in, NULL, NULL, &none) > 0;
    if (tty) tcsetattr(0, TCSANOW, &old);
    return hit;
}

unsigned char USB3104A_AUX_getch(void)
{
    struct termios old;
    unsigned char ch = 0;
    int tty = rawStdin(&old);
    if (read(0, &ch, 1) != 1) ch = 0;
    if (tty) tcsetattr(0, TCSANOW, &old);
    return ch;
}

int USB3104A_AUX_DelayTime(U32 nMicrosecond)
{
    struct timespec ts = { nMicrosecond / 1000000, nMicrosecond % 1000000 * 1000L };
    while (nanosleep(&ts, &ts) && errno == EINTR) {}
    return 1;
}

double USB3104A_AUX_GetCPUTime(int nUnitType, int *pRetUnitType, char *strUnitType)
{
    static const double ns[7] = { 1, 1e3, 1e6, 1e9, 60e9, 3600e9, 86400e9 };
    static const char *names[7] = { "ns", "us", "ms", "s", "m", "h", "d" };
    double t = now() * 1e9;
    int u = nUnitType;
    if (u < 0 || u > 7) { errno = EINVAL; return 0; }
    if (u == 7) for (u = 6; u > 0 && t < ns[u]; u--) {}
    *pRetUnitType = u;
    strcpy(strUnitType, names[u]);
    return t / ns[u];
}
