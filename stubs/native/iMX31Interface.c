/* Stand-in for iMX31Interface.dll, the camera head's interface: simulates in-process one camera per
 * device address given to OpenCameraInterface (every handle opened on that address reaches the same
 * camera, which keeps its settings and its stream when a handle is closed). Every call returns 0 on
 * success, a negative number on error.
 *
 * Enum values (ints) the callers pass:
 *   focus mode     0 = RequestedFocusMode (mirror goes to the far working distance), 1 = FixedFocusMode
 *   video gain     0 = GainCompensationMode (gain DEFAULT_GAIN), 1 = FixedGainMode (fixed gain value)
 *   status request 0 = NoCameraStatusRequest, 1 = CameraDiagnosticStatusRequest
 *   tach source    0 = ExternalTachometer, 1 = SimulateAt10KHz
 *   illumination 0 off / 1 on; digital zoom 0 off / 1 on
 * Focus mirror (FSM): counts = 1000 + mils / 10, mils = (counts - 1000) * 10 (0 to 150 inches).
 * Scan rows: SetCameraTransmitImageDataMode with btEnableImageTx = 1 sends one 8192-byte UDP datagram
 * per period, only to an address of this machine (a multicast group is replaced by the local address
 * given to OpenCameraInterface). Row header (22 bytes, little-endian): 2-5 tach count, 6-7 status
 * (bit 1 = image valid), 10-11 focus distance in 0.1 in, 12-13 DPI x 10, 14-15 video gain. Pixels:
 * mid-grey background with a bar/space target in the middle, brighter with more gain, blurred by
 * |focus distance - target distance|. The target distance (inches) is read, for every row, from the
 * file named by CAMERA_TARGET_DISTANCE_FILE: a line "<camera address> <inches>" for this camera,
 * else a line holding a lone number; 40 inches when unset or missing. */
#include <arpa/inet.h>
#include <ifaddrs.h>
#include <math.h>
#include <netinet/in.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <time.h>
#include <unistd.h>

#define MAX_CAMERAS 32
#define MAX_HANDLES 256
#define ROW_BYTES 8192
#define HEADER_BYTES 22
#define NPIX (ROW_BYTES - HEADER_BYTES)
#define MAX_MILS 150000u
#define DEFAULT_GAIN 128u
#define DEFAULT_TARGET_INCHES 40.0
#define BLUR_PX_PER_INCH 1.5 /* box blur width grows 1.5 pixels per inch out of focus */
#define BAR_PX 16
#define NBARS 24
#define QUIET_PX 64

static unsigned mils_to_counts(unsigned mils) { return 1000u + (mils + 5u) / 10u; }
static unsigned counts_to_mils(unsigned counts) { return counts > 1000u ? (counts - 1000u) * 10u : 0u; }

typedef struct {
    unsigned char btEnableImageTx;
    unsigned char btIPMessageType;
    char arrDestIPAddr[16];
    uint32_t nDestinationPort;
    uint16_t nUpdatePeriodInMSec;
} IMAGE_ACQUIRE_DATA;

typedef struct {
    int used;
    char device_ip[64];
    pthread_mutex_t lock;
    unsigned fsm_counts, fwd_mils, fixed_gain, lpi, line_rate, gain_scale, triggers;
    int focus_mode, gain_mode, status_mode, illumination, zoom, tach_source, gain_offset;
    int fsm_comm_status, fsm_pwm_status;
    /* stream */
    pthread_t thread;
    int streaming;
    volatile int stop;
    struct sockaddr_in dest;
    unsigned period_ms;
    uint32_t tach;
} camera_t;

typedef struct {
    camera_t *cam;
    char local_ip[64];
} handle_t;

static camera_t g_cameras[MAX_CAMERAS];
static handle_t g_handles[MAX_HANDLES];
static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;

static handle_t *get_handle(void *h)
{
    uintptr_t i = (uintptr_t)h;
    if (i < 1 || i > MAX_HANDLES || g_handles[i - 1].cam == NULL)
        return NULL;
    return &g_handles[i - 1];
}

static camera_t *get_cam(void *h)
{
    handle_t *hd = get_handle(h);
    return hd ? hd->cam : NULL;
}

int OpenCameraInterface(const char *strLocalIPAddr, const char *strDeviceIPAddr, int bUseMsgType62Mode, void **hCamera)
{
    (void)bUseMsgType62Mode;
    if (!strLocalIPAddr || !strDeviceIPAddr || !hCamera)
        return -1;
    pthread_mutex_lock(&g_lock);
    camera_t *cam = NULL, *free_cam = NULL;
    for (int i = 0; i < MAX_CAMERAS; i++) {
        if (g_cameras[i].used && strcmp(g_cameras[i].device_ip, strDeviceIPAddr) == 0)
            cam = &g_cameras[i];
        else if (!g_cameras[i].used && !free_cam)
            free_cam = &g_cameras[i];
    }
    if (!cam && free_cam) {
        cam = free_cam;
        memset(cam, 0, sizeof(*cam));
        cam->used = 1;
        snprintf(cam->device_ip, sizeof(cam->device_ip), "%s", strDeviceIPAddr);
        pthread_mutex_init(&cam->lock, NULL);
        cam->fwd_mils = 80000;
        cam->fsm_counts = mils_to_counts(cam->fwd_mils);
        cam->fixed_gain = DEFAULT_GAIN;
        cam->gain_scale = 100;
        cam->line_rate = 10000;
        cam->status_mode = 1;
    }
    int slot = -1;
    for (int i = 0; cam && i < MAX_HANDLES; i++)
        if (g_handles[i].cam == NULL) {
            slot = i;
            break;
        }
    if (slot >= 0) {
        g_handles[slot].cam = cam;
        snprintf(g_handles[slot].local_ip, sizeof(g_handles[slot].local_ip), "%s", strLocalIPAddr);
        *hCamera = (void *)(uintptr_t)(slot + 1);
    }
    pthread_mutex_unlock(&g_lock);
    return slot >= 0 ? 0 : -2;
}

int CloseCameraInterface(void *hCamera)
{
    pthread_mutex_lock(&g_lock);
    handle_t *hd = get_handle(hCamera);
    if (hd)
        hd->cam = NULL;
    pthread_mutex_unlock(&g_lock);
    return hd ? 0 : -1;
}

static int move_mils(void *h, unsigned mils)
{
    camera_t *c = get_cam(h);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    int rc = 0;
    if (mils > MAX_MILS) {
        mils = MAX_MILS;
        c->fsm_pwm_status = 1;
        rc = -2;
    }
    c->fsm_counts = mils_to_counts(mils);
    pthread_mutex_unlock(&c->lock);
    return rc;
}

int MoveToFSMPosition(void *hCamera, unsigned uCounts) { return move_mils(hCamera, counts_to_mils(uCounts)); }
int MoveToFSMPositionInMilliInch(void *hCamera, unsigned uMils) { return move_mils(hCamera, uMils); }
int MoveToFSMPositionInMilliInchWithGainCompensation(void *hCamera, unsigned uMils) { return move_mils(hCamera, uMils); }

int ReportFSMPosition(void *hCamera, unsigned *uCounts)
{
    camera_t *c = get_cam(hCamera);
    if (!c || !uCounts)
        return -1;
    pthread_mutex_lock(&c->lock);
    *uCounts = c->fsm_counts;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int ComputeDistanceFromCounts(void *hCamera, unsigned uCounts, unsigned *uMils)
{
    if (!get_cam(hCamera) || !uMils)
        return -1;
    *uMils = counts_to_mils(uCounts);
    return 0;
}

#define SETTER(name, type, field)                          \
    int name(void *hCamera, type value)                    \
    {                                                      \
        camera_t *c = get_cam(hCamera);                    \
        if (!c)                                            \
            return -1;                                     \
        pthread_mutex_lock(&c->lock);                      \
        c->field = value;                                  \
        pthread_mutex_unlock(&c->lock);                    \
        return 0;                                          \
    }
SETTER(SetCameraIlluminationMode, int, illumination)
SETTER(SetCameraVideoGainMode, int, gain_mode)
SETTER(SetCameraDigitalZoomMode, int, zoom)
SETTER(SetCameraStatusRequestMode, int, status_mode)
SETTER(SetCameraLPI, unsigned, lpi)

int SetCameraFixedGainValue(void *hCamera, unsigned value)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->fixed_gain = value > 255 ? 255 : value;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

/* In requested-focus mode the mirror follows the far working distance (no package in view). */
int SetCameraFocusMode(void *hCamera, int mode)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->focus_mode = mode;
    if (mode == 0)
        c->fsm_counts = mils_to_counts(c->fwd_mils);
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int SetCameraFarWorkingDistance(void *hCamera, unsigned uMils)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->fwd_mils = uMils > MAX_MILS ? MAX_MILS : uMils;
    if (c->focus_mode == 0)
        c->fsm_counts = mils_to_counts(c->fwd_mils);
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int SetCameraTachometerSource(void *hCamera, unsigned lineRate, int nTachSource)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->line_rate = lineRate;
    c->tach_source = nTachSource;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int SetCameraEnvironmentGainCompensationFactors(void *hCamera, unsigned gainScale, int gainOffset)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->gain_scale = gainScale;
    c->gain_offset = gainOffset;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int SetCameraImageTrigger(void *hCamera)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->triggers++;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int GetFSMStatus(void *hCamera, int *CommunicationStatus, int *PWMStatus)
{
    camera_t *c = get_cam(hCamera);
    if (!c || !CommunicationStatus || !PWMStatus)
        return -1;
    pthread_mutex_lock(&c->lock);
    *CommunicationStatus = c->fsm_comm_status;
    *PWMStatus = c->fsm_pwm_status;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

int ResetFSMStatus(void *hCamera)
{
    camera_t *c = get_cam(hCamera);
    if (!c)
        return -1;
    pthread_mutex_lock(&c->lock);
    c->fsm_comm_status = c->fsm_pwm_status = 0;
    pthread_mutex_unlock(&c->lock);
    return 0;
}

static unsigned dpi_x10(double inches) /* 8192 pixels across a field 0.8 x the distance wide */
{
    double d = inches < 2.0 ? 2.0 : inches;
    return (unsigned)(102400.0 / d + 0.5);
}

static void put16(unsigned char *p, unsigned v) { p[0] = v & 0xff; p[1] = (v >> 8) & 0xff; }

/* Header table: one 8-byte entry per inch of focus distance (0, 1, 2, ... inches): focus in 0.1 in,
 * DPI x 10, FSM counts, compensation gain (each uint16, little-endian). */
int GetCameraHeaderTable(void *hCamera, unsigned char *buf, int nBytes)
{
    if (!get_cam(hCamera) || !buf || nBytes < 0)
        return -1;
    memset(buf, 0, (size_t)nBytes);
    for (int i = 0; (i + 1) * 8 <= nBytes && i <= 150; i++) {
        put16(buf + i * 8, (unsigned)i * 10);
        put16(buf + i * 8 + 2, dpi_x10(i));
        put16(buf + i * 8 + 4, mils_to_counts((unsigned)i * 1000));
        put16(buf + i * 8 + 6, DEFAULT_GAIN);
    }
    return 0;
}

/* Video gain table: one byte per digital code 0..n-1, the gain applied for a requested level,
 * saturating at 255 (gain 0..255 maps to 0..255, later entries hold 255). */
int GetCameraVideoGainTable(void *hCamera, unsigned char *buf, int nBytes)
{
    if (!get_cam(hCamera) || !buf || nBytes < 0)
        return -1;
    for (int i = 0; i < nBytes; i++)
        buf[i] = (unsigned char)(i < 255 ? i : 255);
    return 0;
}

static double read_target_inches(const char *device_ip)
{
    const char *path = getenv("CAMERA_TARGET_DISTANCE_FILE");
    double result = DEFAULT_TARGET_INCHES, lone = -1.0;
    int found = 0;
    FILE *f = path && *path ? fopen(path, "r") : NULL;
    if (!f)
        return result;
    char line[256], a[128], b[128];
    while (!found && fgets(line, sizeof(line), f)) {
        int n = sscanf(line, "%127s %127s", a, b);
        char *end;
        if (n == 2 && strcmp(a, device_ip) == 0) {
            double v = strtod(b, &end);
            if (end != b)
                result = v, found = 1;
        } else if (n == 1 && lone < 0.0) {
            double v = strtod(a, &end);
            if (end != a && *end == '\0')
                lone = v;
        }
    }
    fclose(f);
    if (!found && lone >= 0.0)
        result = lone;
    return result;
}

/* Box blur of width w (real, >= 1; the outermost taps take the fractional part), edges clamped. */
static void box_blur(double *p, int n, double w)
{
    double s[NPIX + 1];
    double r = (w - 1.0) / 2.0;
    int ri = (int)r;
    double f = r - ri;
    s[0] = 0.0;
    for (int i = 0; i < n; i++)
        s[i + 1] = s[i] + p[i];
    double out_first = p[0], out_last = p[n - 1];
    for (int i = 0; i < n; i++) {
        int lo = i - ri, hi = i + ri;
        double sum = s[(hi < n ? hi : n - 1) + 1] - s[lo > 0 ? lo : 0];
        sum += (lo < 0 ? -lo : 0) * out_first + (hi >= n ? hi - n + 1 : 0) * out_last;
        double pl = lo - 1 >= 0 ? s[lo] - s[lo - 1] : out_first;
        double ph = hi + 1 < n ? s[hi + 2] - s[hi + 1] : out_last;
        p[i] = (sum + f * (pl + ph)) / w;
    }
}

static void make_row(camera_t *c, unsigned char *row)
{
    double target = read_target_inches(c->device_ip);
    pthread_mutex_lock(&c->lock);
    double focus = counts_to_mils(c->fsm_counts) / 1000.0;
    unsigned gain = c->gain_mode == 1 ? c->fixed_gain : DEFAULT_GAIN;
    uint32_t tach = ++c->tach;
    pthread_mutex_unlock(&c->lock);

    memset(row, 0, HEADER_BYTES);
    put16(row + 2, tach & 0xffff);
    put16(row + 4, tach >> 16);
    put16(row + 6, 0x0002);
    put16(row + 10, (unsigned)(focus * 10.0 + 0.5));
    put16(row + 12, dpi_x10(focus));
    put16(row + 14, gain);

    double p[NPIX];
    double light = 40.0 + 0.8 * gain, dark = 0.2 * light, grey = 0.5 * light;
    int width = 2 * QUIET_PX + (2 * NBARS - 1) * BAR_PX, start = (NPIX - width) / 2;
    for (int i = 0; i < NPIX; i++) {
        int k = i - start;
        if (k < 0 || k >= width)
            p[i] = grey;
        else if (k < QUIET_PX || k >= width - QUIET_PX)
            p[i] = light;
        else
            p[i] = (((k - QUIET_PX) / BAR_PX) % 2 == 0) ? dark : light;
    }
    double w = 1.0 + BLUR_PX_PER_INCH * fabs(focus - target);
    if (w > 2000.0)
        w = 2000.0;
    for (int pass = 0; pass < 3; pass++)
        box_blur(p, NPIX, w);
    for (int i = 0; i < NPIX; i++)
        row[HEADER_BYTES + i] = (unsigned char)(p[i] > 255.0 ? 255 : p[i] + 0.5);
}

static void *stream_thread(void *arg)
{
    camera_t *c = arg;
    unsigned char row[ROW_BYTES];
    int sock = socket(AF_INET, SOCK_DGRAM, 0);
    while (!c->stop && sock >= 0) {
        make_row(c, row);
        sendto(sock, row, sizeof(row), 0, (struct sockaddr *)&c->dest, sizeof(c->dest));
        struct timespec ts = {c->period_ms / 1000, (long)(c->period_ms % 1000) * 1000000L};
        nanosleep(&ts, NULL);
    }
    if (sock >= 0)
        close(sock);
    return NULL;
}

static int is_local_address(struct in_addr a)
{
    if ((ntohl(a.s_addr) >> 24) == 127)
        return 1;
    struct ifaddrs *list, *it;
    int local = 0;
    if (getifaddrs(&list) != 0)
        return 0;
    for (it = list; it && !local; it = it->ifa_next)
        if (it->ifa_addr && it->ifa_addr->sa_family == AF_INET &&
            ((struct sockaddr_in *)it->ifa_addr)->sin_addr.s_addr == a.s_addr)
            local = 1;
    freeifaddrs(list);
    return local;
}

static void stop_stream(camera_t *c)
{
    if (c->streaming) {
        c->stop = 1;
        pthread_join(c->thread, NULL);
        c->streaming = 0;
    }
}

int SetCameraTransmitImageDataMode(void *hCamera, IMAGE_ACQUIRE_DATA *d)
{
    handle_t *hd = get_handle(hCamera);
    if (!hd || !d)
        return -1;
    camera_t *c = hd->cam;
    pthread_mutex_lock(&g_lock);
    stop_stream(c);
    int rc = 0;
    if (d->btEnableImageTx) {
        char ip[17];
        memcpy(ip, d->arrDestIPAddr, 16);
        ip[16] = '\0';
        struct in_addr a;
        if (inet_pton(AF_INET, ip, &a) != 1)
            rc = -3;
        else {
            /* A multicast group is replaced by the interface address given at open. */
            if ((ntohl(a.s_addr) >> 28) == 14 && inet_pton(AF_INET, hd->local_ip, &a) != 1)
                rc = -3;
            if (rc == 0 && !is_local_address(a)) {
                fprintf(stderr, "iMX31Interface stand-in: %s is not an address of this machine; no rows sent.\n", ip);
            } else if (rc == 0) {
                memset(&c->dest, 0, sizeof(c->dest));
                c->dest.sin_family = AF_INET;
                c->dest.sin_addr = a;
                c->dest.sin_port = htons((uint16_t)d->nDestinationPort);
                c->period_ms = d->nUpdatePeriodInMSec ? d->nUpdatePeriodInMSec : 30;
                c->stop = 0;
                if (pthread_create(&c->thread, NULL, stream_thread, c) == 0)
                    c->streaming = 1;
                else
                    rc = -4;
            }
        }
    }
    pthread_mutex_unlock(&g_lock);
    return rc;
}
