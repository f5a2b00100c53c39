/* Stand-in for Windows (user32, gdi32, kernel32, shell32, hhctrl.ocx) under Mono. Each function below
   is one that the project's Declare statements name; it takes its arguments at the widths those
   Declares give and hands them to the Visual Basic class Win32.Windows (win32.dll beside this
   library) through the embedding API of the mono that runs the program. That class does the work on
   Mono's managed controls. Built by win32.vbproj with gcc into libuser32.so, libgdi32.so, ... */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/debug-helpers.h>

typedef intptr_t P; /* a pointer, or a value that some Declare gives as IntPtr */

/* Mono's own (not in its installed headers): the thread came here from managed code through a
   P/Invoke, so it must be switched back before it runs the runtime and managed code again. */
void *mono_threads_enter_gc_unsafe_region(void **stackdata);
void mono_threads_exit_gc_unsafe_region(void *cookie, void **stackdata);

static P call(MonoMethod **method, const char *name, void **args)
{
    static MonoImage *image;
    MonoObject *exc = NULL, *ret;
    void *stackdata, *cookie = mono_threads_enter_gc_unsafe_region(&stackdata);
    P result = 0;
    if (!image) {
        Dl_info info;
        char path[4096];
        dladdr((void *)call, &info);
        snprintf(path, sizeof path - 16, "%s", info.dli_fname);
        strcpy(strrchr(path, '/') + 1, "win32.dll");
        image = mono_assembly_get_image(mono_domain_assembly_open(mono_domain_get(), path));
    }
    if (!*method) {
        char desc[128];
        snprintf(desc, sizeof desc, "Win32.Windows:%s", name);
        MonoMethodDesc *d = mono_method_desc_new(desc, 1);
        *method = mono_method_desc_search_in_image(d, image);
        mono_method_desc_free(d);
    }
    ret = mono_runtime_invoke(*method, NULL, args, &exc);
    if (exc)
        mono_print_unhandled_exception(exc);
    else if (ret)
        result = *(P *)mono_object_unbox(ret);
    mono_threads_exit_gc_unsafe_region(cookie, &stackdata);
    return result;
}

#define FORWARD(name, ...) { static MonoMethod *m; void *a[] = { 0, __VA_ARGS__ }; return call(&m, #name, a + 1); }

/* user32 */
P SendMessageA(P hWnd, int msg, P wParam, P lParam) FORWARD(SendMessageA, &hWnd, &msg, &wParam, &lParam)
P GetFocus(void) FORWARD(GetFocus)
P DrawTextA(int hdc, const char *lpStr, int nCount, void *lpRect, int wFormat) FORWARD(DrawTextA, &hdc, &lpStr, &nCount, &lpRect, &wFormat)
P GetDC(P hWnd) FORWARD(GetDC, &hWnd)
P ReleaseDC(P hWnd, int hdc) FORWARD(ReleaseDC, &hWnd, &hdc)
P GetDesktopWindow(void) FORWARD(GetDesktopWindow)
P HideCaret(P hWnd) FORWARD(HideCaret, &hWnd)
P ShowCaret(P hWnd) FORWARD(ShowCaret, &hWnd)
P AllowSetForegroundWindow(int dwProcessId) FORWARD(AllowSetForegroundWindow, &dwProcessId)
P IsWindow(P hWnd) FORWARD(IsWindow, &hWnd)
P SetForegroundWindow(P hWnd) FORWARD(SetForegroundWindow, &hWnd)
P ShowWindow(P hWnd, int nCmdShow) FORWARD(ShowWindow, &hWnd, &nCmdShow)
P LockWindowUpdate(P hWndLock) FORWARD(LockWindowUpdate, &hWndLock)
P GetClassNameA(P hWnd, char *lpClassName, int nMaxCount) FORWARD(GetClassNameA, &hWnd, &lpClassName, &nMaxCount)

/* gdi32 */
P SelectObject(int hdc, int hObject) FORWARD(SelectObject, &hdc, &hObject)
P DeleteObject(int hObject) FORWARD(DeleteObject, &hObject)
P SetBkMode(int hdc, int mode) FORWARD(SetBkMode, &hdc, &mode)
P SetTextColor(int hdc, int color) FORWARD(SetTextColor, &hdc, &color)
P TextOutA(int hdc, int x, int y, const char *lpString, int c) FORWARD(TextOutA, &hdc, &x, &y, &lpString, &c)
P GetDeviceCaps(int hdc, int index) FORWARD(GetDeviceCaps, &hdc, &index)
P CreateFontIndirectA(void *lf) FORWARD(CreateFontIndirectA, &lf)
P EnumFontFamiliesExA(int hdc, void *lpLogfont, P lpProc, P lParam, int dwFlags) FORWARD(EnumFontFamiliesExA, &hdc, &lpLogfont, &lpProc, &lParam, &dwFlags)
/* Calls the program's EnumFontFamExProc for EnumFontFamiliesExA. */
int Win32CallEnumProc(P proc, void *lpelfe, void *lpntme, int type, P lParam)
{
    return ((int (*)(void *, void *, unsigned, P))proc)(lpelfe, lpntme, type, lParam);
}

/* kernel32 */
P MulDiv(int nNumber, int nNumerator, int nDenominator) FORWARD(MulDiv, &nNumber, &nNumerator, &nDenominator)

/* shell32 */
P SHBrowseForFolder(void *lpbi) FORWARD(SHBrowseForFolder, &lpbi)
P SHGetPathFromIDList(P pidl, char *pszPath) FORWARD(SHGetPathFromIDList, &pidl, &pszPath)

/* hhctrl.ocx */
P HtmlHelpA(P hwndCaller, const char *pszFile, int uCommand, P dwData) FORWARD(HtmlHelpA, &hwndCaller, &pszFile, &uCommand, &dwData)
