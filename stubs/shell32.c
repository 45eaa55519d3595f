/* Stand-in for shell32.dll's IsUserAnAdmin on Linux (built as libshell32.so beside each exe):
   the user counts as an administrator when the effective user is root. */
#include <unistd.h>

int IsUserAnAdmin(void)
{
    return geteuid() == 0;
}
