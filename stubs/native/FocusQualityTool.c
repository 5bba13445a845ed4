/* Stand-in for FocusQualityTool.dll: finds the bar/space target in a camera scan row (after its
 * 22-byte header) and measures its focus: the standard deviation of the grey values across the
 * target, higher when sharper. Positions are indices into Image. The image is left as it is. */
#include <math.h>
#include <stdlib.h>

#define HEADER_BYTES 22
#define MIN_EDGES 6
#define MIN_CONTRAST 8.0
#define LOCAL_PX 64
#define HYSTERESIS 3.0

typedef struct { double Stdev, Mean; } FQT_FOCUS_DATA;
typedef struct { unsigned char Image[8192]; int nLen, PatternNum; } FQT_IMAGE_DATA;
typedef struct { int Status, EdgeNum, StartEdge, StopEdge, EdgeGap, SpaceAvgGray, BarAvgGray; } FQT_PATTERN_DATA;
typedef struct {
    int Status;
    FQT_IMAGE_DATA ImageData;
    FQT_PATTERN_DATA PatternData[3];
    FQT_FOCUS_DATA FocusData[3];
    int PatternNumFound;
    int lensFocalLengthInMM;
    double nearWorkingDistanceInInches;
    int cameraDPIAtNearWorkingDistance;
    double farWorkingDistanceInInches;
    int cameraDPIAtFarWorkingDistance;
} FQT_DATA;

static int cmp_int(const void *a, const void *b) { return *(const int *)a - *(const int *)b; }

/* Edges are where the row crosses its local mean (over LOCAL_PX pixels), counted once the row has
 * moved HYSTERESIS grey levels to the other side. The target is the longest run of edges whose
 * gaps stay within 1.5 x the median gap of the row. */
void FQT_MeasureSTD(FQT_DATA *d)
{
    const unsigned char *img = d->ImageData.Image;
    int n = d->ImageData.nLen > 8192 ? 8192 : d->ImageData.nLen;
    static __thread int edges[8192], gaps[8192];
    static __thread double sum0[8193], local[8192];
    int ne = 0;
    FQT_PATTERN_DATA *pd = &d->PatternData[0];

    d->Status = -1;
    d->PatternNumFound = 0;
    pd->Status = -1;
    pd->EdgeNum = pd->StartEdge = pd->StopEdge = pd->EdgeGap = pd->SpaceAvgGray = pd->BarAvgGray = 0;
    d->FocusData[0].Stdev = d->FocusData[0].Mean = 0.0;
    if (n <= HEADER_BYTES + 2)
        return;

    sum0[HEADER_BYTES] = 0.0;
    for (int i = HEADER_BYTES; i < n; i++)
        sum0[i + 1] = sum0[i] + img[i];
    for (int i = HEADER_BYTES; i < n; i++) {
        int lo = i - LOCAL_PX / 2 < HEADER_BYTES ? HEADER_BYTES : i - LOCAL_PX / 2;
        int hi = i + LOCAL_PX / 2 >= n ? n - 1 : i + LOCAL_PX / 2;
        local[i] = (sum0[hi + 1] - sum0[lo]) / (hi - lo + 1);
    }
    int state = 0, crossing = HEADER_BYTES;
    for (int i = HEADER_BYTES; i < n; i++) {
        double diff = img[i] - local[i];
        if (i > HEADER_BYTES && (diff >= 0) != (img[i - 1] - local[i - 1] >= 0))
            crossing = i;
        if ((diff >= HYSTERESIS && state != 1) || (diff <= -HYSTERESIS && state != -1)) {
            if (state != 0)
                edges[ne++] = crossing;
            state = diff > 0 ? 1 : -1;
        }
    }
    if (ne < MIN_EDGES)
        return;
    for (int i = 1; i < ne; i++)
        gaps[i - 1] = edges[i] - edges[i - 1];
    qsort(gaps, ne - 1, sizeof(int), cmp_int);
    double maxgap = 1.5 * gaps[(ne - 1) / 2];

    int best = 0, bestlen = 1, start = 0;
    for (int i = 1; i <= ne; i++)
        if (i == ne || edges[i] - edges[i - 1] > maxgap) {
            if (i - start > bestlen)
                best = start, bestlen = i - start;
            start = i;
        }
    if (bestlen < MIN_EDGES)
        return;

    int a = edges[best], b = edges[best + bestlen - 1];
    double thr = (sum0[b + 1] - sum0[a]) / (b - a + 1);
    double sum = 0, sum2 = 0, space = 0, bar = 0;
    int nspace = 0, nbar = 0;
    for (int i = a; i <= b; i++) {
        sum += img[i];
        sum2 += (double)img[i] * img[i];
        if (img[i] >= thr) space += img[i], nspace++;
        else bar += img[i], nbar++;
    }
    if (nspace == 0 || nbar == 0 || space / nspace - bar / nbar < MIN_CONTRAST)
        return;
    int cnt = b - a + 1;
    double mean = sum / cnt, var = sum2 / cnt - mean * mean;

    pd->Status = 0;
    pd->EdgeNum = bestlen;
    pd->StartEdge = a;
    pd->StopEdge = b;
    pd->EdgeGap = (int)((double)(b - a) / (bestlen - 1) + 0.5);
    pd->SpaceAvgGray = (int)(space / nspace + 0.5);
    pd->BarAvgGray = (int)(bar / nbar + 0.5);
    d->FocusData[0].Mean = mean;
    d->FocusData[0].Stdev = var > 0 ? sqrt(var) : 0.0;
    d->PatternNumFound = 1;
    d->Status = 0;
}
