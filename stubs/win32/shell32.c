/* Stand-in for Windows' shell32.dll under Mono: SHBrowseForFolder is a FolderBrowserDialog
   and SHGetPathFromIDList copies the chosen path, both in Win32.Shell32 (host.h). */
#include "host.h"

void *SHBrowseForFolder(void *lpbi)
{
    static MonoMethod *l_Method;
    void *l_Args[] = { &lpbi };
    MonoObject *l_Result;
    if (!l_Method)
        l_Method = win32_method("Shell32", "SHBrowseForFolder", 1);
    l_Result = win32_invoke(l_Method, l_Args);
    return l_Result ? *(void **)mono_object_unbox(l_Result) : NULL;
}

int SHGetPathFromIDList(void *pidl, void *pszPath)
{
    static MonoMethod *l_Method;
    void *l_Args[] = { &pidl, &pszPath };
    MonoObject *l_Result;
    if (!l_Method)
        l_Method = win32_method("Shell32", "SHGetPathFromIDList", 2);
    l_Result = win32_invoke(l_Method, l_Args);
    return l_Result ? *(MonoBoolean *)mono_object_unbox(l_Result) : 0;
}
