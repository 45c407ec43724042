/* Stand-in for the licence library btm64si.dll. There is no licence server here, so every
   call refuses (returns false); nothing makes it accept. */

int sEnviromentInitialize(const char *programId, const char *trialOnly, const char *target,
                          const char *useDay)
{
    return 0;
}

int swRegularLicenseCheck2(const char *programId)
{
    return 0;
}

int sShowCountDownDialog(const char *programId, const char *mode)
{
    return 0;
}

int sReturnLicense(const char *programId)
{
    return 0;
}
