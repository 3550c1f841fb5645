/*
 * Stand-in for the Windows licence DLL Filechck.dll that the installer's Commit calls.
 * Its ValidateDLL always refuses: it validates nothing and writes nothing back.
 */
int ValidateDLL(long long *customerNumber, long long *productNumber, long long *parmValue)
{
    (void)customerNumber;
    (void)productNumber;
    (void)parmValue;
    return 0;
}
