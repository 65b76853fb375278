/* Stand-in for Windows' advapi32.dll as the programs declare it: GetUserNameA (modWinApi) gives
   the Unix user the process runs as; LogonUser (modMain, Declare Auto, which Mono finds by this
   plain name) is a sign-in service that can't be had here, so it always refuses. Mono loads it as
   libadvapi32.so from LD_LIBRARY_PATH. */
#include <pwd.h>
#include <string.h>
#include <unistd.h>

/* Copies the user name NUL-terminated into lpBuffer; *pcbBuffer is its size in, the characters
   copied with the NUL out (or the size needed when it is too small, returning 0). */
int GetUserNameA(char *lpBuffer, int *pcbBuffer)
{
    struct passwd *pw = getpwuid(geteuid());
    int n;

    if (!pw || !pcbBuffer)
        return 0;
    n = (int)strlen(pw->pw_name) + 1;
    if (!lpBuffer || *pcbBuffer < n) {
        *pcbBuffer = n;
        return 0;
    }
    memcpy(lpBuffer, pw->pw_name, n);
    *pcbBuffer = n;
    return 1;
}

/* Refuses every logon: returns FALSE and hands back no token. */
int LogonUser(const void *lpszUsername, const void *lpszDomain, const void *lpszPassword,
              int dwLogonType, int dwLogonProvider, int *phToken)
{
    (void)lpszUsername; (void)lpszDomain; (void)lpszPassword;
    (void)dwLogonType; (void)dwLogonProvider;
    if (phToken)
        *phToken = 0;
    return 0;
}
