/* Stand-in for CameraPoseUtility.dll, the camera pose solver: solving poses from the calibration
 * images is beyond a stand-in. It reads the auto-calibration input file, reports progress and writes
 * the results file with each camera's pose as given in its setup parameters and the conveyor's tach
 * resolution (nameplate counts per inch x scale factor). Returns 0, or a negative number on error. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define MAX_LINES 4096

typedef void (*progress_fn)(void *ctx, int percent, const char *msg);
static progress_fn g_progress;

void SetProgressCallbackFn(progress_fn fn) { g_progress = fn; }

static void progress(void *ctx, int percent, const char *msg)
{
    if (g_progress)
        g_progress(ctx, percent, msg);
}

static void to_unix_path(char *s)
{
    for (; *s; s++)
        if (*s == '\\')
            *s = '/';
}

static int is_pose(const char *s) /* six comma-separated numbers */
{
    for (int i = 0; i < 6; i++) {
        char *end;
        strtod(s, &end);
        if (end == s)
            return 0;
        while (*end == ' ')
            end++;
        if (i < 5 && *end != ',')
            return 0;
        s = end + 1;
    }
    return s[-1] == '\0';
}

int ComputeCameraPose(void *ctx, const char *strInputParamFilename)
{
    static char *lines[MAX_LINES];
    char buf[1024], path[2048];
    int n = 0, rc = 0;
    struct timespec t0, t1;
    clock_gettime(CLOCK_MONOTONIC, &t0);

    if (!strInputParamFilename)
        return -1;
    snprintf(path, sizeof(path), "%s", strInputParamFilename);
    to_unix_path(path);
    FILE *f = fopen(path, "r");
    if (!f) {
        progress(ctx, 100, "Unable to open the auto-calibration input parameter file.");
        return -1;
    }
    progress(ctx, 0, "Reading auto-calibration input parameters.");
    while (n < MAX_LINES && fgets(buf, sizeof(buf), f)) {
        buf[strcspn(buf, "\r\n")] = '\0';
        lines[n++] = strdup(buf);
    }
    fclose(f);
    while (n > 0 && lines[n - 1][0] == '\0')
        free(lines[--n]);

    /* dir, results name, timeout, cameras, rangers, conveyor (type, belt width, nameplate, scale). */
    int ncam = n > 3 ? atoi(lines[3]) : -1;
    int tail = 1 + 2 * (2 + ncam);
    int first = 9, last = n - tail; /* component setup lines: [first, last) */
    static int cams[MAX_LINES];
    int found = 0;
    if (ncam < 0 || last < first)
        rc = -2;
    for (int i = first + 1; rc == 0 && i < last; i++)
        if (is_pose(lines[i]) && !is_pose(lines[i - 1]))
            cams[found++] = i - 1; /* name line; the ranger comes first */
    if (rc == 0 && found < ncam)
        rc = -3;

    if (rc == 0) {
        double tach = strtod(lines[7], NULL) * strtod(lines[8], NULL);
        snprintf(path, sizeof(path), "%s%s", lines[0], lines[1]);
        to_unix_path(path);
        FILE *out = fopen(path, "w");
        if (!out)
            rc = -4;
        else {
            char body[65536];
            size_t len = 0;
            for (int k = 0; k < ncam; k++) {
                int i = cams[found - ncam + k];
                snprintf(buf, sizeof(buf), "Camera %s: pose taken from its setup parameters.", lines[i]);
                progress(ctx, 10 + 80 * (k + 1) / ncam, buf);
                len += snprintf(body + len, sizeof(body) - len, "%s\n%d\n%s\n%s\n0\n", lines[i], k + 1,
                                lines[i + 1], lines[i + 1]);
                if (len >= sizeof(body))
                    len = sizeof(body) - 1;
            }
            clock_gettime(CLOCK_MONOTONIC, &t1);
            long ms = (t1.tv_sec - t0.tv_sec) * 1000L + (t1.tv_nsec - t0.tv_nsec) / 1000000L;
            fprintf(out, "Camera pose stand-in results\n1\n%ld\n0.0\n%.4f\n%d\n%s", ms, tach, ncam, body);
            fclose(out);
        }
    }
    progress(ctx, 100, rc == 0 ? "Camera pose computation finished." : "Camera pose computation failed: input parameter file not understood.");
    for (int i = 0; i < n; i++)
        free(lines[i]);
    return rc;
}
