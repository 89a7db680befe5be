/* Stand-in for Windows' DLLs under Mono (see README): the part shared by user32 and shell32.
   A call that must read or change a Mono control is handed to the VB class library Win32.dll
   beside this library through Mono's embedding API, which the mono executable exports. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <string.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>

/* Method s_Name of class Win32.<s_Class> in Win32.dll, which lies in this library's folder. */
static MonoMethod *win32_method(const char *s_Class, const char *s_Name, int i_Args)
{
    static char s_Path[4096];
    Dl_info l_Info;
    MonoAssembly *l_Assembly;
    MonoClass *l_Class;
    char *s_Slash;
    if (!dladdr((void *)win32_method, &l_Info))
        return NULL;
    strncpy(s_Path, l_Info.dli_fname, sizeof s_Path - 16);
    s_Slash = strrchr(s_Path, '/');
    strcpy(s_Slash ? s_Slash + 1 : s_Path, "Win32.dll");
    l_Assembly = mono_domain_assembly_open(mono_domain_get(), s_Path);
    if (!l_Assembly)
        return NULL;
    l_Class = mono_class_from_name(mono_assembly_get_image(l_Assembly), "Win32", s_Class);
    return l_Class ? mono_class_get_method_from_name(l_Class, s_Name, i_Args) : NULL;
}

/* Runs the shared method and returns its boxed result, or NULL when it cannot run or throws. */
static MonoObject *win32_invoke(MonoMethod *l_Method, void **l_Args)
{
    MonoObject *l_Exception = NULL;
    MonoObject *l_Result;
    if (!l_Method)
        return NULL;
    l_Result = mono_runtime_invoke(l_Method, NULL, l_Args, &l_Exception);
    return l_Exception ? NULL : l_Result;
}
