' Reads the Windows user's home location through kernel32 calls and returns it as text. Each
' public function asks GetUserGeoID for the nation-level location ID and then asks GetGeoInfo to
' write data about that ID into a 100-character StringBuilder. The friendly name is written in the
' user's default locale language, while the two code lookups fix the language to 1033. Exceptions
' are swallowed, so a call returns whatever the buffer holds, trimmed, which is empty if nothing
' was written.
Imports System.Text
Imports System.Runtime.InteropServices

Public Class RegionAndLanguageHelper

    'Taken from Winnls.h
    Private Const GEO_FRIENDLYNAME As Integer = 8

    Private Enum GeoClass
        Nation = 16
        Region = 14
    End Enum

    <DllImport("kernel32.dll", SetLastError:=True, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function GetUserGeoID(ByVal geoClass As GeoClass) As Integer

    End Function

    <DllImport("kernel32.dll")> _
    Private Shared Function GetUserDefaultLCID() As Integer

    End Function


    <DllImport("kernel32.dll")> _
    Private Shared Function GetGeoInfo( _
    ByVal geoid As Integer, _
    ByVal geoType As Integer, _
    ByVal lpGeoData As StringBuilder, _
    ByVal cchData As Integer, _
    ByVal langid As Integer) As Integer

    End Function

    ''' <summary>
    ''' A private constructor means no instance can be made; callers use the shared functions.
    ''' </summary>
    Private Sub New()

    End Sub


    Public Shared Function GetMachineCurrentLocationName() As String
        Dim geoId As Integer = 0
        Dim lcId As Integer = 0


        Dim geoName = New StringBuilder(100)

        Try
            geoId = GetUserGeoID(GeoClass.Nation)
            lcId = GetUserDefaultLCID()
            ' Passing geoName.Capacity as cchData limits GetGeoInfo to the buffer's 100
            ' characters.
            GetGeoInfo(geoId, GEO_FRIENDLYNAME, geoName, geoName.Capacity, lcId)

        Catch ex As Exception

        End Try

        Return geoName.ToString().Trim
    End Function

    Public Shared Function GetMachineCurrentLocation_ISO2() As String
        Dim geoId As Integer = 0
        'Force language ID 1033 (English)
        Dim lcId As Integer = 1033
        Dim geoName = New StringBuilder(100) 'ISO2

        Try
            geoId = GetUserGeoID(GeoClass.Nation)

            GetGeoInfo(geoId, 4, geoName, geoName.Capacity, lcId)
        Catch ex As Exception

        End Try

        Return geoName.ToString().Trim
    End Function

    Public Shared Function GetMachineCurrentLocation_ISO3() As String
        Dim geoId As Integer = 0
        Dim lcId As Integer = 1033
        Dim geoName = New StringBuilder(100) 'ISO3
        Try
            geoId = GetUserGeoID(GeoClass.Nation)

            GetGeoInfo(geoId, 5, geoName, geoName.Capacity, lcId)
        Catch ex As Exception

        End Try

        Return geoName.ToString().Trim
    End Function
End Class
