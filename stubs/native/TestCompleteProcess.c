/* Stand-in for the test tool's running process (a host program, not rebuilt): built as
   out/TestTool/bin/TestComplete, it runs under that name until it is ended, so that programs which
   look the test tool up by process name find it. */
#include <unistd.h>

int main(void)
{
    for (;;)
        pause();
}
