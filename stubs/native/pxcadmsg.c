/* Stand-in for PxCadmsg.dll, the licence library. It always refuses: every check returns the
   error code below (737, which the plug-in maps to a disabled licence), nothing is written into the
   caller's buffers, and there are no features, no trial, no expiry and no secure data. */
#define REFUSED 737

int CM_SetPath(char *path) { (void)path; return REFUSED; }
int CM_CheckProtection(int options) { (void)options; return REFUSED; }
int CM_CheckProtectionAlg1(int options, int *vars, int *result) { (void)options; (void)vars; (void)result; return REFUSED; }
int CM_GetDid(char *did) { (void)did; return REFUSED; }
int CM_GetExpiryDate(int *expiry) { (void)expiry; return REFUSED; }
int CM_GetFeatures(int *features) { (void)features; return REFUSED; }
int CM_GetLocalExecsLeft(int *execs) { (void)execs; return REFUSED; }
int CM_GetWebExecsLeft(int *execs) { (void)execs; return REFUSED; }
int CM_GetNextWebAccess(int *next) { (void)next; return REFUSED; }
int CM_GetProductCode(char *code) { (void)code; return REFUSED; }
int CM_GetProductKeyA(char *key) { (void)key; return REFUSED; }
int CM_IsItTrial(int *trial) { (void)trial; return REFUSED; }
int CM_EndNetworkUser(void) { return REFUSED; }
int CM_GetNetworkUserID(int *id) { (void)id; return REFUSED; }
int CM_EndNetworkUserID(int id) { (void)id; return REFUSED; }
int CM_SDA_Read(unsigned char *buffer, int offset, int count, int *read, int flags) { (void)buffer; (void)offset; (void)count; (void)read; (void)flags; return REFUSED; }
int CM_SDA_Write(unsigned char *buffer, int offset, int count, int *written, int flags) { (void)buffer; (void)offset; (void)count; (void)written; (void)flags; return REFUSED; }
