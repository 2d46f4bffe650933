' Stands in for Trimble's PFTCoordinateTransformer: the settings are an EPSG code.
Imports Proj4Net.Core

Public Class CoordinateTransformer

    Private mySystem As CoordinateReferenceSystem
    Private myFactory As New CoordinateReferenceSystemFactory

    Public Function LoadTransformerSettings(ByVal sData As String) As Integer
        Try
            mySystem = myFactory.CreateFromName(sData.Trim)
        Catch ex As Exception
            Return 1
        End Try
        Return 0
    End Function

    Public Function ShowCoordinateSystemDialog() As Boolean
        Console.Write("Coordinate system: ")
        Return LoadTransformerSettings(Console.ReadLine()) = 0
    End Function

    Public Sub GetTransformerSettings(ByRef sData As String)
        sData = mySystem.Name
    End Sub

    Public Sub TransformToWGS84(ByVal dE As Double, ByVal dN As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double)
        Dim myWGS84 As ProjCoordinate = New BasicCoordinateTransform(mySystem, myFactory.CreateFromName("EPSG:4326")).Transform(New ProjCoordinate(dE, dN, dZ), New ProjCoordinate)
        dLat = myWGS84.Y
        dLng = myWGS84.X
        dAlt = myWGS84.Z
    End Sub

    Public Sub TransformFromWGS84(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dE As Double, ByRef dN As Double, ByRef dZ As Double)
        Dim myGrid As ProjCoordinate = New BasicCoordinateTransform(myFactory.CreateFromName("EPSG:4326"), mySystem).Transform(New ProjCoordinate(dLng, dLat, dAlt), New ProjCoordinate)
        dE = myGrid.X
        dN = myGrid.Y
        dZ = myGrid.Z
    End Sub

End Class
