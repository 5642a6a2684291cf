/* Stand-in for the Windows advapi32 library, which Mono finds here as libadvapi32.so: the registry
   function that ReportCreator declares (Program.vb) and calls before a PDF report. There is no
   registry here, so no key exists: RegOpenKeyExA answers as Windows does for a missing key, and
   the program then leaves PDFCreator's settings alone, as it does wherever PDFCreator is not
   installed. */
#define ERROR_FILE_NOT_FOUND 2

int RegOpenKeyExA(int key, const char *subKey, int options, int access, int *result)
{
    *result = 0;
    return ERROR_FILE_NOT_FOUND;
}
