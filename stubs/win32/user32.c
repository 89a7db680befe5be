/* Stand-in for Windows' user32.dll under Mono, with the functions PhotoCat declares.
   SendMessage and GetSystemMetrics answer from the Mono controls through Win32.User32 (host.h);
   the desktop (SystemParametersInfo) and the window DCs of OpenGL (GetDC, ReleaseDC) are plain
   stand-ins that answer success. */
#include "host.h"

intptr_t SendMessage(void *hWnd, int wMsg, intptr_t wParam, intptr_t lParam)
{
    static MonoMethod *l_Method;
    int i_WParam = (int)wParam;
    void *l_Args[] = { &hWnd, &wMsg, &i_WParam, &lParam };
    MonoObject *l_Result;
    if (!l_Method)
        l_Method = win32_method("User32", "SendMessage", 4);
    l_Result = win32_invoke(l_Method, l_Args);
    return l_Result ? *(intptr_t *)mono_object_unbox(l_Result) : 0;
}

int GetSystemMetrics(int nIndex)
{
    static MonoMethod *l_Method;
    void *l_Args[] = { &nIndex };
    MonoObject *l_Result;
    if (!l_Method)
        l_Method = win32_method("User32", "GetSystemMetrics", 1);
    l_Result = win32_invoke(l_Method, l_Args);
    return l_Result ? *(int *)mono_object_unbox(l_Result) : 0;
}

int SystemParametersInfo(int uiAction, int uiParam, const char *pvParam, int fWinIni)
{
    return 1;
}

int GetDC(int hWnd)
{
    return 1;
}

int ReleaseDC(int hWnd, int hDC)
{
    return 1;
}
