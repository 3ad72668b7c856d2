/* Stand-in for the handheld device's system library (bbsysapi.dll): the vibration motor. */
#include "device.h"

int32_t BBCDMAMotor(int32_t on) { (void)on; return 0; }
