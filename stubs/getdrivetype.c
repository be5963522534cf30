/* Stand-in for Windows kernel32's GetDriveType on this machine, which lacks kernel32.dll:
   built by src/maxacct.vbproj into libgetdrivetype.so beside the program, which Mono maps
   kernel32.dll to through maxacct.exe.config (src/App.config). Answers DRIVE_FIXED (3) for an
   existing root directory, DRIVE_NO_ROOT_DIR (1) otherwise. */
#include <sys/stat.h>

int GetDriveType(const char *root)
{
    struct stat st;
    return root != 0 && stat(root, &st) == 0 && S_ISDIR(st.st_mode) ? 3 : 1;
}
