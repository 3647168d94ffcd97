/* Stand-in in front of Mono's libgdiplus: a Graphics that the Finalizer thread deletes is deleted later on the
 * thread that next deletes one of its own (the UI thread). cairo keeps one list of X surfaces per screen and
 * changes it with no lock, so a window Graphics destroyed on the Finalizer while the UI thread made or destroyed
 * its paint surfaces left the list pointing into freed memory (Mono's Form constructor leaves one such Graphics
 * to the finalizer each time). run-in-display.sh builds this file and maps gdiplus to it through MONO_CONFIG;
 * every other function is libgdiplus's own, which this library needs. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>

typedef int (*delete_graphics)(void *graphics);

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static void **pending;
static size_t pending_count, pending_size;

static int on_finalizer(void)
{
    char name[16];
    return pthread_getname_np(pthread_self(), name, sizeof name) == 0 && strcmp(name, "Finalizer") == 0;
}

int GdipDeleteGraphics(void *graphics)
{
    static delete_graphics real;
    if (!real)
        real = (delete_graphics)dlsym(RTLD_NEXT, "GdipDeleteGraphics");
    pthread_mutex_lock(&lock);
    if (on_finalizer()) {
        if (pending_count == pending_size) {
            pending_size = pending_size ? pending_size * 2 : 64;
            pending = realloc(pending, pending_size * sizeof *pending);
        }
        pending[pending_count++] = graphics;
        pthread_mutex_unlock(&lock);
        return 0;
    }
    for (size_t i = 0; i < pending_count; i++)
        real(pending[i]);
    pending_count = 0;
    pthread_mutex_unlock(&lock);
    return real(graphics);
}
