Imports Xunit

Public Class DesktopCoordSysConverterTests

    ''' <summary>
    ''' Round-trips a point at height 100 through both conversions. Returns latitude, longitude and
    ''' the recovered easting and northing, so each test checks both directions.
    ''' </summary>
    Private Function Convert(ByVal sDAT As String, ByVal dE As Double, ByVal dN As Double) As Double()
        Dim myConverter As New DesktopCoordSysConverter(sDAT)
        Dim dLat, dLng, dAlt, dZ As Double
        myConverter.ENZtoLatLngAlt(dE, dN, 100, dLat, dLng, dAlt)
        myConverter.LatLngAlttoENZ(dLat, dLng, dAlt, dE, dN, dZ)
        Return {dLat, dLng, dE, dN}
    End Function

    <Fact>
    Public Sub IntegratedUsesHelmert()
        Dim dResult() As Double = Convert("Integrated", 651409.903, 313177.27)
        Assert.Equal(52.65797859, dResult(0), 1E-07)
        Assert.Equal(313177.27, dResult(3), 0.001)
    End Sub

    <Fact>
    Public Sub OSTN02UsesShiftGrid()
        Dim dResult() As Double = Convert("Integrated OSTN02", 651409.903, 313177.27)
        Assert.Equal(1.71605202, dResult(1), 1E-05)
        Assert.Equal(651409.903, dResult(2), 0.001)
        ' A missing grid file makes ReadAllLines throw, which SetCoordSystem reports as False.
        Assert.False(New pelrito.UKCoordSys().SetCoordSystem(1, "missing.TRN"))
    End Sub

    <Fact>
    Public Sub SeventyFiveSelectsIrishGrid()
        Assert.Equal(-6.26024852, Convert("Integrated OSTN 75", 315904, 234671)(1), 1E-06)
    End Sub

    <Fact>
    Public Sub SettingsFileAsksForSystem()
        Dim sDAT As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(sDAT, "unknown")
        ' Queues console input for a prompt such as the stub's ShowCoordinateSystemDialog. The
        ' test then expects that code written to the settings file.
        Console.SetIn(New IO.StringReader("EPSG:27700"))
        Assert.Equal(52.65797859, Convert(sDAT, 651409.903, 313177.27)(0), 1E-07)
        Assert.Equal("EPSG:27700", IO.File.ReadAllText(sDAT))
        ' A settings file that does not exist is expected to make the conversion return False.
        Assert.False(New DesktopCoordSysConverter("missing.dat").LatLngAlttoENZ(52, 1, 0, 0, 0, 0))
    End Sub

End Class
