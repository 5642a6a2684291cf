/* Stand-in for Layout.dll, the licence dongle library that JobManager's Protection class calls
   (a Windows DLL). Built as libLayout.so, which Mono loads for DllImport "Layout.dll". There is
   no dongle and no licence file reader here: every check refuses and every counter stays zero. */

int updateWindow(void) { return 0; }                 /* update from licence files: nothing read */
int getWindowEnabled(void) { return 0; }             /* dongle number */
int getWindowSize(void) { return 0; }                /* licence days */
int getWindowPlacement(void) { return 0; }           /* licence level */

/* The licence check: always refused. */
int getWindowLayout_1(int applicationCode, int applicationVersion, int applicationOption,
                      int applicationLevel, const char *applicationName, int checkTemporaryLicence)
{
    return 0;
}
