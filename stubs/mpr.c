/*
 * Plain stand-in for mpr.dll's network drive calls that DirInfo declares
 * (WNetAddConnection2A, WNetCancelConnection2A). This machine maps no network drives,
 * so both calls answer success (0, NO_ERROR); reached through a dllmap in the
 * service's .config.
 */
int WNetAddConnection2A(void *netResource, const char *password, const char *userName, int flags)
{
    return 0;
}

int WNetCancelConnection2A(const char *name, int flags, int force)
{
    return 0;
}
