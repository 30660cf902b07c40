/* Stand-in for the phone's GPS Intermediate Driver, gpsapi.dll (a device). gps.txt: absent, the
   driver is off and GPSOpenDevice fails; "lat lon" in decimal degrees, a valid fix; anything
   else, the driver is on and has no fix. */
#define _GNU_SOURCE
#include <locale.h>
#include "phone.h"

#define GPS_VERSION_1 1
#define GPS_MAX_SATELLITES 12
#define GPS_VALID_LATITUDE 0x1
#define GPS_VALID_LONGITUDE 0x2
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87

typedef unsigned int DWORD;

typedef struct {
    DWORD dwVersion, dwSize, dwValidFields, dwFlags;
    unsigned short stUTCTime[8];
    double dblLatitude, dblLongitude;
    float flSpeed, flHeading;
    double dblMagneticVariation;
    float flAltitudeWRTSeaLevel, flAltitudeWRTEllipsoid;
    int FixQuality, FixType, SelectionType;
    float flPositionDilutionOfPrecision, flHorizontalDilutionOfPrecision, flVerticalDilutionOfPrecision;
    DWORD dwSatelliteCount, rgdwSatellitesUsedPRNs[GPS_MAX_SATELLITES], dwSatellitesInView;
    DWORD rgdwSatellitesInViewPRNs[GPS_MAX_SATELLITES], rgdwSatellitesInViewElevation[GPS_MAX_SATELLITES];
    DWORD rgdwSatellitesInViewAzimuth[GPS_MAX_SATELLITES], rgdwSatellitesInViewSignalToNoiseRatio[GPS_MAX_SATELLITES];
} GPS_POSITION;

void *GPSOpenDevice(void *hNewLocationData, void *hDeviceStateChange, const char *szDeviceName, DWORD dwFlags)
{
    FILE *gps = phone_open("gps.txt", "r");
    if (!gps)
        return NULL;
    fclose(gps);
    return (void *)1;
}

DWORD GPSGetPosition(void *hGPSDevice, GPS_POSITION *pGPSPosition, DWORD dwMaximumAge, DWORD dwFlags)
{
    char line[256] = "";
    double lat, lon;
    FILE *gps;
    if (pGPSPosition->dwVersion != GPS_VERSION_1 || pGPSPosition->dwSize != sizeof(GPS_POSITION))
        return ERROR_INVALID_PARAMETER;
    if (!hGPSDevice || !(gps = phone_open("gps.txt", "r")))
        return ERROR_INVALID_HANDLE;
    fgets(line, sizeof line, gps);
    fclose(gps);
    /* The file's numbers have a decimal point whatever the locale. */
    locale_t c = newlocale(LC_NUMERIC_MASK, "C", (locale_t)0), before = uselocale(c);
    int fields = sscanf(line, "%lf %lf", &lat, &lon);
    uselocale(before);
    freelocale(c);
    pGPSPosition->dwValidFields = 0;
    if (fields == 2) {
        pGPSPosition->dwValidFields = GPS_VALID_LATITUDE | GPS_VALID_LONGITUDE;
        pGPSPosition->dblLatitude = lat;
        pGPSPosition->dblLongitude = lon;
    }
    return 0;
}

DWORD GPSCloseDevice(void *hGPSDevice)
{
    return 0;
}
