/* Stand-in for the CAD host's native accore library: the hook the plug-in calls. */
#include <stdio.h>

void EnableFloatingWindowsHook(int enabled)
{
    printf("EnableFloatingWindowsHook(%d)\n", enabled);
    fflush(stdout);
}
