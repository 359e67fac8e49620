/* Stand-in for the two user32.dll calls of the protected player, which do not exist under
   Mono on Linux. GetForegroundWindow answers the X server's focus window; X has no way to
   keep a window out of screen captures, so SetWindowDisplayAffinity only accepts a window.
   The player's build compiles it with gcc, and its config maps "user32.dll" to it. */
#include <dlfcn.h>
#include <stddef.h>

typedef void *(*open_display_t)(const char *);
typedef int (*get_input_focus_t)(void *, unsigned long *, int *);

void *GetForegroundWindow(void)
{
    static void *display;
    static get_input_focus_t get_input_focus;
    if (display == NULL)
    {
        void *x11 = dlopen("libX11.so.6", RTLD_LAZY);
        if (x11 == NULL)
            return NULL;
        display = ((open_display_t)dlsym(x11, "XOpenDisplay"))(NULL);
        get_input_focus = (get_input_focus_t)dlsym(x11, "XGetInputFocus");
        if (display == NULL)
            return NULL;
    }
    unsigned long window = 0;
    int revert_to;
    get_input_focus(display, &window, &revert_to);
    return (void *)window;
}

int SetWindowDisplayAffinity(void *window, unsigned int affinity)
{
    (void)affinity;
    return window != NULL;
}
