''' <summary>
''' Converts between projected easting/northing/height and WGS84 latitude/longitude/altitude through
''' one of two back ends, chosen once in the constructor from the sDAT string. A string containing
''' "Integrated" selects pelrito.UKCoordSys with a coordinate-system index; any other string is
''' treated as the path of a settings file for the CoordinateTransformer. Both conversion functions
''' read _bUsePFTools to pick the back end, and return False when that back end's object is Nothing
''' or throws.
''' </summary>
Public Class DesktopCoordSysConverter

    Private myTrimbleConverter As PFTCoordinateTransformer.CoordinateTransformer
    Private myPELRITOConvertor As pelrito.UKCoordSys
    ''' <summary>
    ''' Defaults to True, so conversions use the CoordinateTransformer unless the constructor takes
    ''' the Integrated branch.
    ''' </summary>
    Private _bUsePFTools As Boolean = True

    Public Sub New(ByVal sDAT As String)

        If sDAT.Contains("Integrated") = True Then
            _bUsePFTools = False
            myPELRITOConvertor = New pelrito.UKCoordSys
            Dim sDATFile As String = pelritoUtils.GetMyDaldarixFolder() & "\Resources\OSTN02.TRN"
            Dim i As Integer = 0

            ' Later checks overwrite earlier ones: a string containing both OSTN and 75 gives
            ' index 2, any string with ITM gives 3, and a string with none of them leaves 0.
            If sDAT.Contains("OSTN") Then i = 1
            If sDAT.Contains("75") Then i = 2
            If sDAT.Contains("ITM") Then i = 3

            ' When setup fails the object is dropped, so every later conversion returns False.
            If myPELRITOConvertor.SetCoordSystem(i, sDATFile) = False Then
                myPELRITOConvertor = Nothing
            End If

        Else
            _bUsePFTools = True
            ' When the file is missing, the transformer stays Nothing.
            If IO.File.Exists(sDAT) = True Then
                ' The read happens outside the Try, so a read error propagates out of the
                ' constructor.
                Dim sr As New IO.StreamReader(sDAT)
                Dim sData As String = sr.ReadToEnd
                sr.Close()

                Try
                    myTrimbleConverter = New PFTCoordinateTransformer.CoordinateTransformer
                    ' A nonzero load result opens the dialog; if the user confirms, the chosen
                    ' settings are written back over the same file.
                    If myTrimbleConverter.LoadTransformerSettings(sData) <> 0 Then
                        If myTrimbleConverter.ShowCoordinateSystemDialog() Then
                            myTrimbleConverter.GetTransformerSettings(sData)
                            Dim sw As New IO.StreamWriter(sDAT)
                            sw.Write(sData)
                            sw.Close()
                        End If
                    End If
                Catch ex As Exception
                    myTrimbleConverter = Nothing
                End Try

            End If
        End If

    End Sub

    Public Function ENZtoLatLngAlt(ByVal dE As Double, ByVal dN As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double) As Boolean
        Try
            ' Outputs are zeroed first, so a False result leaves them at 0.
            dLat = 0
            dLng = 0
            dAlt = 0

            If _bUsePFTools = True Then
                If myTrimbleConverter Is Nothing Then Return False
                myTrimbleConverter.TransformToWGS84(dE, dN, dZ, dLat, dLng, dAlt)
            Else
                If myPELRITOConvertor Is Nothing Then Return False
                myPELRITOConvertor.ENZToLatLngAlt(dE, dN, dZ, dLat, dLng, dAlt)
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    Public Function LatLngAlttoENZ(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dE As Double, ByRef dN As Double, ByRef dZ As Double) As Boolean
        Try
            ' Same zero-then-dispatch pattern as ENZtoLatLngAlt, in the reverse direction.
            dE = 0
            dN = 0
            dZ = 0
            If _bUsePFTools = True Then
                If myTrimbleConverter Is Nothing Then Return False
                myTrimbleConverter.TransformFromWGS84(dLat, dLng, dAlt, dE, dN, dZ)
            Else
                If myPELRITOConvertor Is Nothing Then Return False
                myPELRITOConvertor.LatLngAltToENZ(dLat, dLng, dAlt, dE, dN, dZ)
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
