/* Stand-in for the Windows logon (advapi32 LogonUser, kernel32 CloseHandle), which Mono loads in
 * their place through the dllmap in GalroRix.dll.config. It is not Windows security: LogonUser
 * checks the password against the local account (shadow entry and crypt, read as root) and answers
 * the account's uid as the token, which Mono's WindowsIdentity impersonates. */
#include <crypt.h>
#include <errno.h>
#include <pwd.h>
#include <shadow.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

int LogonUser(const char *user, const char *domain, const char *password, int type, int provider, intptr_t *token)
{
    struct passwd *pw = user ? getpwnam(user) : NULL;
    uid_t effective = geteuid();
    struct spwd *sp;
    const char *hash, *check;

    if (pw == NULL || password == NULL) { errno = EACCES; return 0; }
    /* The shadow file is read as root even while another logon is impersonated. */
    if (seteuid(0) != 0) { errno = EACCES; return 0; }
    sp = getspnam(user);
    hash = sp ? sp->sp_pwdp : pw->pw_passwd;
    check = crypt(password, hash);
    seteuid(effective);
    if (check == NULL || strcmp(check, hash) != 0) { errno = EACCES; return 0; }
    *token = (intptr_t)pw->pw_uid;
    return 1;
}

int CloseHandle(intptr_t handle)
{
    return 1;
}
