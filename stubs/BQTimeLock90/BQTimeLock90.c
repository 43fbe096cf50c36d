/* Stand-in for BQTimeLock90.dll, the native licence and registration key checks of the program
 * (built as libBQTimeLock90.so). It holds only the three functions the program declares. No key
 * is valid: IsLicKeyOk and IsRegKeyOK never return 0 (0 = valid), and gf_WriteRegKey never
 * succeeds (0 = written). Strings arrive as char* (VB Declare, ANSI). */

int IsLicKeyOk(const char *lic_key, const char *n_users, const char *co_name, const char *prod_code,
               const char *append_chars)
{
    return 1;
}

int IsRegKeyOK(const char *reg_key, const char *co_name, const char *prod_code, const char *append_chars)
{
    return 1;
}

int gf_WriteRegKey(const char *reg_key, const char *prod_code, const char *append_chars)
{
    return 1;
}
