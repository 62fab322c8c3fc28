/* Stand-in for the webcam and its Windows driver: the three calls that iCam.vb declares from
 * avicap32.dll (capGetDriverDescriptionA, capCreateCaptureWindowA) and user32 (SendMessageA).
 * The build compiles it as libavicap32.so and libuser32.so beside SeldaTia.exe. SELDATIA_CAMERA
 * names the picture files, separated by ':', that the cameras "see", one camera for each file;
 * unset, no camera is attached. A captured frame goes to the stand-in clipboard, the file that
 * stubs/Clipboard.vb reads. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define WM_USER 0x400
#define WM_CAP_DRIVER_CONNECT (WM_USER + 10)
#define WM_CAP_DRIVER_DISCONNECT (WM_USER + 11)
#define WM_CAP_COPY (WM_USER + 30)
#define WM_CAP_DLG_VIDEOFORMAT (WM_USER + 41)
#define WM_CAP_DLG_VIDEOSOURCE (WM_USER + 42)

static int connected = 0;
static short camera = 0;

/* Puts the name of the picture that camera device sees into path (if size is not 0); 0 when there
 * is no such camera. */
static int camera_picture(short device, char *path, size_t size)
{
    const char *list = getenv("SELDATIA_CAMERA"), *end;

    for (; list && device > 0; device--) {
        list = strchr(list, ':');
        if (list) list++;
    }
    if (!list || !*list || *list == ':') return 0;
    end = strchr(list, ':');
    snprintf(path, size, "%.*s", (int)(end ? end - list : (long)strlen(list)), list);
    return 1;
}

static FILE *open_camera(short device)
{
    char path[4096];
    return camera_picture(device, path, sizeof path) ? fopen(path, "rb") : NULL;
}

/* Copies the camera's picture to the stand-in clipboard file in the temp folder. */
static int copy_frame(void)
{
    char path[4096];
    const char *tmp = getenv("TMPDIR");
    FILE *in = open_camera(camera), *out;
    char buf[65536];
    size_t n;

    if (!in) return 0;
    snprintf(path, sizeof path, "%s/seldatia-clipboard.img", tmp && *tmp ? tmp : "/tmp");
    out = fopen(path, "wb");
    if (!out) { fclose(in); return 0; }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
    fclose(in);
    fclose(out);
    return 1;
}

/* Writes text into the start of a caller's buffer and keeps the rest of it (Mono hands the
 * whole buffer back, so a terminator would stay in the string). */
static void fill(char *buffer, int size, const char *text)
{
    size_t n = strlen(text);
    memcpy(buffer, text, n < (size_t)size ? n : (size_t)size);
}

int capGetDriverDescriptionA(short device, char *name, int nameSize, char *version, int versionSize)
{
    char text[64];

    if (!camera_picture(device, NULL, 0)) return 0;
    snprintf(text, sizeof text, "Stand-in camera %d", device + 1);
    fill(name, nameSize, text);
    fill(version, versionSize, "1.0");
    return 1;
}

int capCreateCaptureWindowA(const char *title, int style, int x, int y, int width, short height,
                            int parent, int id)
{
    return 1;
}

int SendMessageA(int hwnd, int msg, short wParam, const char *lParam)
{
    FILE *picture;

    switch (msg) {
    case WM_CAP_DRIVER_CONNECT:
        camera = wParam;
        picture = open_camera(camera);
        connected = picture != NULL;
        if (picture) fclose(picture);
        return connected;
    case WM_CAP_DRIVER_DISCONNECT:
        connected = 0;
        return 1;
    case WM_CAP_DLG_VIDEOFORMAT:
        printf("Camera dialog: video format\n");
        fflush(stdout);
        return 1;
    case WM_CAP_DLG_VIDEOSOURCE:
        printf("Camera dialog: video source\n");
        fflush(stdout);
        return 1;
    case WM_CAP_COPY:
        return connected && copy_frame();
    default:
        return connected;
    }
}
