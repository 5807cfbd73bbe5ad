/* Test-only stand-in for kernel32's AttachConsole, which Program.Main calls in console modes: a
   Linux process has no parent console to attach to, so it answers false as Windows does then. */
int AttachConsole(unsigned int process_id) { (void)process_id; return 0; }
