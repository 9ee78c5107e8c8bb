/* Stand-in for user32.dll on Linux under Mono: the build compiles this file to
   libuser32.so next to App.exe, and the dllmap in App.exe.config (src/app.config) sends the
   program's user32.dll calls here. LockWindowUpdate (canvas scrolling, C_Panel.vb) only defers
   repaints on Windows; here nothing is deferred and the call reports success like the real one. */
int LockWindowUpdate(void *hWnd) { (void)hWnd; return 1; }
