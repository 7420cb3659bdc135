/* Stands in for user32.dll: the functions SysReports and 003 declare. SendMessageA (MainReportsList sets a progress bar's state): there is no Win32 window to message here, so it does nothing and returns 0. */
int SendMessageA(int hwnd, int msg, int wparam, int lparam)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam;
    return 0;
}

/* GetForegroundWindow and GetWindowThreadProcessId, which 003's Element.IsOwnProcessForeground declares: no Win32
   window list exists here, so no window is known to be in the foreground. */
void *GetForegroundWindow(void)
{
    return 0;
}

unsigned int GetWindowThreadProcessId(void *hwnd, int *procId)
{
    (void)hwnd;
    if (procId) *procId = 0;
    return 0;
}
