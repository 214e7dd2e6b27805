''' <summary>
''' Conversion longitude/latitude - UTM (ellipsoïde WGS84, Mercator transverse, facteur
''' d'échelle 0.9996, 500000 m en abscisse, 10000000 m en ordonnée au sud de l'équateur).
''' La fiche montre une conversion ou demande les valeurs UTM à convertir.
''' </summary>
Friend Class frmLLtoUTM

    ''' <summary>
    ''' Semi-major axis a in metres and flattening f define the WGS84 ellipsoid. e2 and ep2 below
    ''' are the first and second eccentricity squared, derived from f, so both conversions share one
    ''' set of constants.
    ''' </summary>
    Private Const a As Double = 6378137.0
    Private Const f As Double = 1 / 298.257223563
    Private Const k0 As Double = 0.9996
    Private Const e2 As Double = f * (2 - f)
    Private Const ep2 As Double = e2 / (1 - e2)

    ''' <summary>
    ''' Longueur de l'arc de méridien de l'équateur à la latitude phi (radians).
    ''' </summary>
    Private Shared Function ArcMeridien(ByVal phi As Double) As Double
        ' This is a series in e2 up to its cube. Its first coefficient times phi is also the
        ' divisor UTM_To_LL uses to turn a northing back into mu, so the two must change together.
        Return a * ((1 - e2 / 4 - 3 * e2 ^ 2 / 64 - 5 * e2 ^ 3 / 256) * phi _
            - (3 * e2 / 8 + 3 * e2 ^ 2 / 32 + 45 * e2 ^ 3 / 1024) * Math.Sin(2 * phi) _
            + (15 * e2 ^ 2 / 256 + 45 * e2 ^ 3 / 1024) * Math.Sin(4 * phi) _
            - (35 * e2 ^ 3 / 3072) * Math.Sin(6 * phi))
    End Function

    ''' <summary>
    ''' Returns the zone; with Zone -1 it follows from the longitude.
    ''' </summary>
    Public Shared Function LL_To_UTM(ByVal Lon As Double, ByVal Lat As Double, ByRef UtmEst As Double, ByRef UtmNord As Double, Optional ByVal Zone As Integer = -1) As Integer
        ' Zones are 6° wide, counted from 180° W: Lon 2.2945 gives Floor(182.2945 / 6) + 1 = 31. A
        ' zone passed in is used and returned as given.
        If Zone = -1 Then Zone = CInt(Math.Floor((Lon + 180) / 6)) + 1
        Dim phi As Double = Lat * Math.PI / 180
        Dim N As Double = a / Math.Sqrt(1 - e2 * Math.Sin(phi) ^ 2)
        Dim T As Double = Math.Tan(phi) ^ 2
        Dim C As Double = ep2 * Math.Cos(phi) ^ 2
        ' A1 is the longitude offset from the zone's central meridian, (Zone - 1) * 6 - 177,
        ' scaled by cos(phi) and in radians; zone 31 is centred on 3°.
        Dim A1 As Double = Math.Cos(phi) * (Lon - ((Zone - 1) * 6 - 177)) * Math.PI / 180

        UtmEst = k0 * N * (A1 + (1 - T + C) * A1 ^ 3 / 6 _
            + (5 - 18 * T + T ^ 2 + 72 * C - 58 * ep2) * A1 ^ 5 / 120) + 500000
        UtmNord = k0 * (ArcMeridien(phi) + N * Math.Tan(phi) * (A1 ^ 2 / 2 _
            + (5 - T + 9 * C + 4 * C ^ 2) * A1 ^ 4 / 24 _
            + (61 - 58 * T + T ^ 2 + 600 * C - 330 * ep2) * A1 ^ 6 / 720))
        ' The false northing is added from the sign of Lat only. The returned zone stays positive,
        ' and Util.CvLLToUtm makes it negative for the south.
        If Lat < 0 Then UtmNord = UtmNord + 10000000
        Return Zone
    End Function

    ''' <summary>
    ''' Zone is negative south of the equator.
    ''' </summary>
    Public Shared Sub UTM_To_LL(ByVal UtmEst As Double, ByVal UtmNord As Double, ByVal Zone As Integer, ByRef Lon As Double, ByRef Lat As Double)
        ' A negative zone marks the south and removes the false northing that LL_To_UTM adds.
        If Zone < 0 Then UtmNord = UtmNord - 10000000
        Dim e1 As Double = (1 - Math.Sqrt(1 - e2)) / (1 + Math.Sqrt(1 - e2))
        Dim mu As Double = UtmNord / k0 / (a * (1 - e2 / 4 - 3 * e2 ^ 2 / 64 - 5 * e2 ^ 3 / 256))
        ' phi1 is the footpoint latitude, the latitude whose meridian arc equals the northing,
        ' from a series in e1.
        Dim phi1 As Double = mu + (3 * e1 / 2 - 27 * e1 ^ 3 / 32) * Math.Sin(2 * mu) _
            + (21 * e1 ^ 2 / 16 - 55 * e1 ^ 4 / 32) * Math.Sin(4 * mu) _
            + (151 * e1 ^ 3 / 96) * Math.Sin(6 * mu) + (1097 * e1 ^ 4 / 512) * Math.Sin(8 * mu)
        Dim N1 As Double = a / Math.Sqrt(1 - e2 * Math.Sin(phi1) ^ 2)
        Dim R1 As Double = a * (1 - e2) / (1 - e2 * Math.Sin(phi1) ^ 2) ^ 1.5
        Dim T1 As Double = Math.Tan(phi1) ^ 2
        Dim C1 As Double = ep2 * Math.Cos(phi1) ^ 2
        Dim D As Double = (UtmEst - 500000) / (N1 * k0)

        Lat = (phi1 - (N1 * Math.Tan(phi1) / R1) * (D ^ 2 / 2 _
            - (5 + 3 * T1 + 10 * C1 - 4 * C1 ^ 2 - 9 * ep2) * D ^ 4 / 24 _
            + (61 + 90 * T1 + 298 * C1 + 45 * T1 ^ 2 - 252 * ep2 - 3 * C1 ^ 2) * D ^ 6 / 720)) * 180 / Math.PI
        ' Math.Abs keeps the central meridian independent of the hemisphere sign: zone -56 gives
        ' 55 * 6 - 177 = 153°.
        Lon = (Math.Abs(Zone) - 1) * 6 - 177 + (D - (1 + 2 * T1 + C1) * D ^ 3 / 6 _
            + (5 - 2 * C1 + 28 * T1 - 3 * C1 ^ 2 + 8 * ep2 + 24 * T1 ^ 2) * D ^ 5 / 120) / Math.Cos(phi1) * 180 / Math.PI
    End Sub

    Public Sub Remplir(ByVal Zone As Double, ByVal UtmEst As Double, ByVal UtmNord As Double, ByVal Lon As Double, ByVal Lat As Double)
        ' The zone is shown without its sign and the hemisphere goes to cbNS. Format uses the
        ' current culture, so the decimal separator may be a comma, as the tests expect.
        txtZone.Text = CStr(Math.Abs(Zone))
        cbNS.Text = CStr(IIf(Zone < 0, "S", "N"))
        txtEst.Text = Format(UtmEst, "0.00")
        txtNord.Text = Format(UtmNord, "0.00")
        txtLon.Text = Format(Lon, "0.000000")
        txtLat.Text = Format(Lat, "0.000000")
    End Sub

    Public Sub LireUtm(ByRef Zone As Double, ByRef UtmEst As Double, ByRef UtmNord As Double)
        ' CInt and CDbl raise an exception on text that is not a number. The sign comes back from
        ' cbNS, the reverse of Remplir.
        Zone = CInt(txtZone.Text)
        If cbNS.Text = "S" Then Zone = -Zone
        UtmEst = CDbl(txtEst.Text)
        UtmNord = CDbl(txtNord.Text)
    End Sub

End Class
