/* Stand-in for Windows' advapi32.dll as the programs call it: LogonUser (modMain, Declare Auto,
   which Mono finds by this plain name) is a sign-in service that can't be had here, so it always
   refuses. Mono loads it as libadvapi32.so from LD_LIBRARY_PATH. */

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
