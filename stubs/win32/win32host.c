/* Stands in for Windows (user32, kernel32, gdi32, comctl32): exports the Win32 functions the
 * Brarevia code calls and hands each to the managed implementation that Win32Host.Host.Register
 * installs. Built by Win32Host.vbproj with gcc; libuser32.so, libUser32.dll.so, libkernel32.so
 * and libcomctl32.so depend on it so that Mono finds it by the names the code imports. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>
#include <string.h>
#include <signal.h>
#include <pthread.h>
#include <unistd.h>

typedef intptr_t P;
static int last_error;

static void unregistered(const char *name)
{
    fprintf(stderr, "win32host: %s called before Win32Host.Host.Register()\n", name);
    abort();
}

/* Each export calls its managed implementation and leaves last_error in errno, which Mono reads
 * for SetLastError:=True. */
#define EXPORT(ret, name, params, args) \
    static ret (*impl_##name) params; \
    ret name params { ret r; if (!impl_##name) unregistered(#name); last_error = 0; r = impl_##name args; errno = last_error; return r; }

EXPORT(int, EnumChildWindows, (P hwnd, P proc, P lParam), (hwnd, proc, lParam))
EXPORT(int, GetAsyncKeyState, (int vKey), (vKey))
EXPORT(int, PostMessage, (P hwnd, int msg, P wParam, P lParam), (hwnd, msg, wParam, lParam))
EXPORT(P, SetWindowsHookEx, (int idHook, P proc, P hMod, int threadId), (idHook, proc, hMod, threadId))
EXPORT(int, UnhookWindowsHookEx, (P hhk), (hhk))
EXPORT(P, CallNextHookEx, (P hhk, int code, P wParam, P lParam), (hhk, code, wParam, lParam))
EXPORT(P, SetClipboardViewer, (P hwnd), (hwnd))
EXPORT(int, ChangeClipboardChain, (P hwndRemove, P hwndNext), (hwndRemove, hwndNext))
EXPORT(int, GetClassName, (P hwnd, char *buffer, int maxCount), (hwnd, buffer, maxCount))
EXPORT(P, FindWindow, (const char *className, const char *windowName), (className, windowName))
EXPORT(int, GetWindowRect, (P hwnd, int *rect), (hwnd, rect))
EXPORT(int, GetClipBox, (P hdc, int *rect), (hdc, rect))
EXPORT(int, InitCommonControlsEx, (const int *icc), (icc))
EXPORT(int, GetCurrentThreadId, (void), ())
EXPORT(int, SetConsoleCtrlHandler, (P handler, int add), (handler, add))
EXPORT(P, GetConsoleWindow, (void), ())

/* SendMessage and SendMessageA receive 8-bit (UTF-8) strings from Mono, SendMessageW UTF-16. */
static P (*impl_SendMessage)(P hwnd, int msg, P wParam, P lParam, int wide);
P SendMessage(P hwnd, int msg, P wParam, P lParam)
{ if (!impl_SendMessage) unregistered("SendMessage"); return impl_SendMessage(hwnd, msg, wParam, lParam, 0); }
P SendMessageA(P hwnd, int msg, P wParam, P lParam) { return SendMessage(hwnd, msg, wParam, lParam); }
P SendMessageW(P hwnd, int msg, P wParam, P lParam)
{ if (!impl_SendMessage) unregistered("SendMessageW"); return impl_SendMessage(hwnd, msg, wParam, lParam, 1); }

#define SLOT(name) { #name, (void **)&impl_##name }
static const struct { const char *name; void **slot; } slots[] = {
    SLOT(EnumChildWindows), SLOT(GetAsyncKeyState), SLOT(PostMessage), SLOT(SetWindowsHookEx),
    SLOT(UnhookWindowsHookEx), SLOT(CallNextHookEx), SLOT(SetClipboardViewer),
    SLOT(ChangeClipboardChain), SLOT(GetClassName), SLOT(FindWindow), SLOT(GetWindowRect),
    SLOT(GetClipBox), SLOT(InitCommonControlsEx), SLOT(GetCurrentThreadId),
    SLOT(SetConsoleCtrlHandler), SLOT(GetConsoleWindow), SLOT(SendMessage) };

/* Installs the managed implementation of one export; answers 0 for an unknown name. */
int Win32Host_Set(const char *name, void *fn)
{
    for (size_t i = 0; i < sizeof slots / sizeof slots[0]; i++)
        if (strcmp(slots[i].name, name) == 0) { *slots[i].slot = fn; return 1; }
    return 0;
}

void Win32Host_SetLastError(int error) { last_error = error; }

/* Calls the program's callbacks (HOOKPROC, WNDENUMPROC, HandlerRoutine) through their pointers. */
int Win32Host_CallHook(P proc, int code, P wParam, P lParam)
{ return ((int (*)(int, P, P))proc)(code, wParam, lParam); }
int Win32Host_CallEnum(P proc, P hwnd, P lParam) { return ((int (*)(P, P))proc)(hwnd, lParam); }
int Win32Host_CallCtrl(P proc, int ctrlType) { return ((int (*)(int))proc)(ctrlType); }

/* Ctrl+C (SIGINT) and Ctrl+\ (SIGQUIT, standing for Ctrl+Break) reach the console control
 * dispatcher on a thread of their own, as Windows calls console handlers; when it answers 0 the
 * signal's default action ends the process. */
static int (*console_dispatch)(int ctrlType);
static int signal_pipe[2] = { -1, -1 };

static void on_signal(int sig)
{
    char c = (char)sig;
    if (write(signal_pipe[1], &c, 1) < 0) { }
}

static void *console_thread(void *arg)
{
    char c;
    (void)arg;
    while (read(signal_pipe[0], &c, 1) == 1)
        if (!console_dispatch(c == SIGINT ? 0 : 1)) { signal(c, SIG_DFL); raise(c); }
    return NULL;
}

int Win32Host_WatchConsole(void *dispatch)
{
    pthread_t thread;
    if (signal_pipe[0] >= 0) return 1;
    console_dispatch = (int (*)(int))dispatch;
    if (pipe(signal_pipe) != 0 || pthread_create(&thread, NULL, console_thread, NULL) != 0) return 0;
    signal(SIGINT, on_signal);
    signal(SIGQUIT, on_signal);
    return 1;
}
