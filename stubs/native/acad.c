/* Stand-in for acad.exe's acedCmd: AutoCAD runs the command held in a result buffer. Here the
   buffer pointer is handed to the host's callback, which turns it back into the buffer and prints
   the command. The host registers the callback at start. */
#define RTNORM 5100
#define RTERROR (-5001)

typedef int (*command_callback)(void *resbuf);
static command_callback host_callback;

void acadhost_register(command_callback callback) { host_callback = callback; }

int acedCmd(void *resbuf) { return host_callback ? host_callback(resbuf) : RTERROR; }
