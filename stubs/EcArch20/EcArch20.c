/*
 * Stand-in for EcArch20.dll, the maker's catalogue archive program (with its own windows), which
 * is not rebuilt here. Only the entry points that EcDitte.vb calls are present, and each answers
 * that no archive is available: 1, EcDitte's eArcRet.arcERROR (0 would be arcSUCCESS). Nothing is
 * written into the VARIANT or string arguments.
 *
 * VB Integer is int, ByVal String is an ANSI char*, ByVal Object is a VARIANT passed by value,
 * ByRef Object a VARIANT*.
 */

/* A VARIANT by value: 8 bytes of type and reserved words, then a two-pointer-wide union. */
typedef struct { unsigned short vt, r1, r2, r3; union { long long ll; double d; void *p[2]; } u; } VARIANT;

#define ARC_ERROR 1

int ApriArchivio(int eArchivio, int eUtente) { return ARC_ERROR; }
int ChiudiArchivio(int eArchivio, int eUtente) { return ARC_ERROR; }
int ChiudiArchivi(int eUtente) { return ARC_ERROR; }

int StampaDBArchEx(int parentWinHandle, const char *title, int eUtente, int usaFiltroDitta,
                   VARIANT archivi) { return ARC_ERROR; }

int SelezioneSQL(int hWndOwner, int lngPrecCode, int eArchivio, int eUtente, int blnMultiSel,
                 VARIANT *grupCaptions, VARIANT *grupDati, VARIANT *itemCaptions, VARIANT *itemDati,
                 const char *whereG, const char *orderG, const char *whereI, const char *orderI)
{ return ARC_ERROR; }

int Visualizza(int hWndOwner, int eArchivio, int lngPrecCode) { return ARC_ERROR; }
int Modifica(int hWndOwner, int eArchivio) { return ARC_ERROR; }

int FiltraTbl(int eArchivio, int eTabella, int eUtente, const char *filter, const char *order)
{ return ARC_ERROR; }
int LeggoRec(int eArchivio, int eTabella, int eUtente, int chiave, VARIANT *captions, VARIANT *dati)
{ return ARC_ERROR; }
int MuoviRec(int eArchivio, int eTabella, int eUtente, int eOffset) { return ARC_ERROR; }
