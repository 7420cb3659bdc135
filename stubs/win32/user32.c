/* Stands in for user32.dll's SendMessageA, which SysReports' MainReportsList declares to set a progress bar's state: there is no Win32 window to message here, so it does nothing and returns 0. */
int SendMessageA(int hwnd, int msg, int wparam, int lparam)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam;
    return 0;
}
