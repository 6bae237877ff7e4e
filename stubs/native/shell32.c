/* Stand-in for the one shell32.dll function the settings tool (PropertyUtil) calls: SHGetSpecialFolderPath.
 * It answers the Windows and system folders (CSIDL_WINDOWS 0x24, CSIDL_SYSTEM 0x25,
 * CSIDL_SYSTEMX86 0x29) with their Linux counterparts, "/" and "/usr/lib", creating the folder
 * when asked; any other folder is refused (FALSE), as Windows does for an unknown CSIDL. */
#include <stdio.h>
#include <string.h>
#include <sys/stat.h>

int SHGetSpecialFolderPath(void *hwndOwner, char *path, int folder, int create)
{
    const char *found;
    (void)hwndOwner;
    switch (folder & 0xff) {
    case 0x24: found = "/"; break;
    case 0x25:
    case 0x29: found = "/usr/lib"; break;
    default: return 0;
    }
    if (create)
        mkdir(found, 0755);
    snprintf(path, 260, "%s", found);
    return 1;
}
