/* Stand-in for the Windows user32.dll: only the calls that the program makes, built as
   libuser32.so, which Mono loads in its place. No window here has a Windows title, and a
   message box goes to standard error, where whoever started the program sees it. */
#include <stdio.h>

#define IDOK 1

void *FindWindowA(const char *class_name, const char *window_name)
{
    (void)class_name; (void)window_name;
    return NULL;
}

int MessageBoxA(void *owner, const char *text, const char *caption, unsigned type)
{
    (void)owner; (void)type;
    fprintf(stderr, "%s: %s\n", caption ? caption : "", text ? text : "");
    fflush(stderr);
    return IDOK;
}
