Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices


Namespace VTGPS
    ''' <summary>
    ''' Reads the position through the GPS Intermediate Driver of Windows Mobile 5 (gpsapi.dll).
    ''' The class has only Shared members and no instances.
    ''' </summary>
    Public Class GPS5
        Private Sub New()
        End Sub

        Private Const GPS_VERSION_1 As Integer = 1
        Private Const GPS_MAX_SATELLITES As Integer = 12
        Private Const GPS_VALID_LATITUDE As Integer = &H1
        Private Const GPS_VALID_LONGITUDE As Integer = &H2
        ' Milliseconds: an older position than this is not returned by the driver.
        Private Const MAXIMUM_AGE As Integer = 10000

        ''' <summary>
        ''' The driver's GPS_POSITION. Field order and sizes must match the native layout, whose size
        ''' the driver checks through dwSize.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Private Structure GPS_POSITION
            Public dwVersion As Integer
            Public dwSize As Integer
            Public dwValidFields As Integer
            Public dwFlags As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Public stUTCTime() As Short
            Public dblLatitude As Double
            Public dblLongitude As Double
            Public flSpeed As Single
            Public flHeading As Single
            Public dblMagneticVariation As Double
            Public flAltitudeWRTSeaLevel As Single
            Public flAltitudeWRTEllipsoid As Single
            Public FixQuality As Integer
            Public FixType As Integer
            Public SelectionType As Integer
            Public flPositionDilutionOfPrecision As Single
            Public flHorizontalDilutionOfPrecision As Single
            Public flVerticalDilutionOfPrecision As Single
            Public dwSatelliteCount As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=GPS_MAX_SATELLITES)> Public rgdwSatellitesUsedPRNs() As Integer
            Public dwSatellitesInView As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=GPS_MAX_SATELLITES)> Public rgdwSatellitesInViewPRNs() As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=GPS_MAX_SATELLITES)> Public rgdwSatellitesInViewElevation() As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=GPS_MAX_SATELLITES)> Public rgdwSatellitesInViewAzimuth() As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=GPS_MAX_SATELLITES)> Public rgdwSatellitesInViewSignalToNoiseRatio() As Integer
        End Structure

        <DllImport("gpsapi.dll")> _
        Private Shared Function GPSOpenDevice(ByVal hNewLocationData As IntPtr, ByVal hDeviceStateChange As IntPtr, ByVal szDeviceName As String, ByVal dwFlags As Integer) As IntPtr
        End Function

        <DllImport("gpsapi.dll")> _
        Private Shared Function GPSGetPosition(ByVal hGPSDevice As IntPtr, ByRef pGPSPosition As GPS_POSITION, ByVal dwMaximumAge As Integer, ByVal dwFlags As Integer) As Integer
        End Function

        <DllImport("gpsapi.dll")> _
        Private Shared Function GPSCloseDevice(ByVal hGPSDevice As IntPtr) As Integer
        End Function

        Private Shared hDevice As IntPtr = IntPtr.Zero

        Public Structure Position
            Public isValid As Boolean
            Public Latitude As Double
            Public Longitude As Double
        End Structure

        Public Shared ReadOnly Property isRunning() As Boolean
            Get
                Return hDevice <> IntPtr.Zero
            End Get
        End Property

        ''' <summary>
        ''' isRunning stays False when the driver cannot be opened.
        ''' </summary>
        Public Shared Sub Start()
            hDevice = GPSOpenDevice(IntPtr.Zero, IntPtr.Zero, Nothing, 0)
        End Sub

        ''' <summary>
        ''' This is safe to call when the GPS is not running.
        ''' </summary>
        Public Shared Sub [Stop]()
            If hDevice <> IntPtr.Zero Then
                GPSCloseDevice(hDevice)
                hDevice = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' The position is valid only when the driver answers and its valid fields hold both the
        ''' latitude and the longitude.
        ''' </summary>
        Public Shared Function GetPosition() As Position
            Dim pos As New GPS_POSITION
            Dim result As New Position
            Const VALID_LATITUDE_LONGITUDE As Integer = GPS_VALID_LATITUDE Or GPS_VALID_LONGITUDE

            pos.dwVersion = GPS_VERSION_1
            pos.dwSize = Marshal.SizeOf(GetType(GPS_POSITION))
            If GPSGetPosition(hDevice, pos, MAXIMUM_AGE, 0) = 0 Then
                result.isValid = (pos.dwValidFields And VALID_LATITUDE_LONGITUDE) = VALID_LATITUDE_LONGITUDE
                result.Latitude = pos.dblLatitude
                result.Longitude = pos.dblLongitude
            End If
            Return result
        End Function

    End Class
End Namespace
