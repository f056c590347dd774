/* Stands in for the Windows advapi32.dll calls the programs make (built as libadvapi32.so, found
 * by Mono beside the program): the two SDDL conversions and GetUserNameA. A binary security
 * descriptor here is the SDDL text itself, NUL-terminated UTF-8, as the WMI stand-in keeps it in
 * __SystemSecurity. Returned buffers come from malloc; the callers free them with
 * Marshal.FreeHGlobal (free under Mono). */
#include <errno.h>
#include <pwd.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_INVALID_PARAMETER 87

static int copy_text(const char *text, char **out, int *len)
{
    if (text == NULL || out == NULL) { errno = ERROR_INVALID_PARAMETER; return 0; }
    size_t n = strlen(text) + 1;
    *out = malloc(n);
    if (*out == NULL) { errno = ENOMEM; return 0; }
    memcpy(*out, text, n);
    if (len != NULL) *len = (int)n;
    return 1;
}

/* Binary descriptor -> SDDL string (the same text); len counts the closing NUL. */
int ConvertSecurityDescriptorToStringSecurityDescriptor(const char *sd, int revision, unsigned int info, char **out, int *len)
{
    return copy_text(sd, out, len);
}

/* SDDL string -> binary descriptor (the same text with its NUL); size counts the NUL. */
int ConvertStringSecurityDescriptorToSecurityDescriptor(const char *sddl, unsigned int revision, char **out, int *size)
{
    return copy_text(sddl, out, size);
}

/* The name of the account running the process; size is the buffer length in, the length used
 * (with the NUL) out. */
int GetUserNameA(char *buffer, unsigned int *size)
{
    struct passwd *pw = getpwuid(geteuid());
    const char *name = pw != NULL ? pw->pw_name : getenv("USER");
    if (name == NULL || size == NULL) { errno = ERROR_INVALID_PARAMETER; return 0; }
    unsigned int n = (unsigned int)strlen(name) + 1;
    if (buffer == NULL || *size < n) { *size = n; errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    memcpy(buffer, name, n);
    *size = n;
    return 1;
}
