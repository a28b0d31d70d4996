/* Stand-in for srclient.dll: SRRemoveRestorePoint removes the restore point's WMI instance
   file from the stand-in machine folder named by STANDIN_MACHINE. See README.md. */
#include <stdio.h>
#include <stdlib.h>
#include <unistd.h>

unsigned int SRRemoveRestorePoint(unsigned int dwRPNum)
{
    char path[4096];
    snprintf(path, sizeof path, "%s/wmi/root/default/SystemRestore/%u", getenv("STANDIN_MACHINE"), dwRPNum);
    return unlink(path) == 0 ? 0 : 13; /* 13: ERROR_INVALID_DATA */
}
