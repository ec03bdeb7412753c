/*
 * Stand-in for EcCmd.dll, the maker's hardware licence key library (function SendCmd), which
 * cannot be had here. It never finds a key: every call answers -1 ("Protezione non presente",
 * which EcHwk.ReadKey maps to ecKeyNone) and puts that text in the error buffer. It writes
 * nothing else and grants nothing.
 *
 * VB: Declare Function ... Lib "EcCmd.dll" Alias "SendCmd" (ByVal Integer, 8 x ByVal String)
 *     As Short; the Strings are ANSI char*, the callers fill the outputs with spaces first.
 */
#include <string.h>

short SendCmd(int op, const char *pin1, const char *pin2, const char *pin3, const char *pin4,
              char *pout1, char *pout2, char *pout3, char *merr)
{
    static const char text[] = "Protezione non presente";
    size_t room;

    (void)op; (void)pin1; (void)pin2; (void)pin3; (void)pin4;
    (void)pout1; (void)pout2; (void)pout3;
    if (merr != NULL) {
        /* the caller's buffer is as long as the spaces it was given */
        room = strlen(merr);
        if (room > 0) {
            strncpy(merr, text, room);
            merr[room < sizeof text - 1 ? room : sizeof text - 1] = '\0';
        }
    }
    return -1;
}
