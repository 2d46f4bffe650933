Imports Proj4Net.Core

Namespace pelrito

    Public Class UKCoordSys

        Private myFactory As New CoordinateReferenceSystemFactory
        Private myWGS84 As CoordinateReferenceSystem = myFactory.CreateFromName("EPSG:4326")
        Private myGrid As CoordinateReferenceSystem
        ' OSTN02 grid: node spacing (m), columns, then se, sn, sg a node, rows from e = 0, n = 0
        Private dOSTN02() As Double

        ''' <summary>
        ''' Index 1 loads the shift grid and builds a GRS80 transverse Mercator. Other indices pick
        ''' from the EPSG list. Any exception returns False, including an index past 4.
        ''' </summary>
        Public Function SetCoordSystem(ByVal iSystem As Integer, ByVal sDATFile As String) As Boolean
            Try
                If iSystem = 1 Then
                    ' Joining the lines with commas makes line breaks act as separators, and Val
                    ' gives 0 for blanks. For example, lines "1000,700" and "0.1,-0.2,0.3" give
                    ' {1000, 700, 0.1, -0.2, 0.3}.
                    dOSTN02 = String.Join(",", System.IO.File.ReadAllLines(sDATFile.Replace("\", "/"))).Split(",").Select(Function(s) Val(s)).ToArray
                    myGrid = myFactory.CreateFromParameters("OSTN02", "+proj=tmerc +lat_0=49 +lon_0=-2 +k=0.9996012717 +x_0=400000 +y_0=-100000 +ellps=GRS80")
                Else
                    myGrid = myFactory.CreateFromName({"EPSG:27700", "", "EPSG:29903", "EPSG:2157"}(iSystem))
                End If
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Sub ENZToLatLngAlt(ByVal dE As Double, ByVal dN As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double)
            Dim dShift(2) As Double
            ' The grid is indexed by unshifted coordinates. So four fixed passes, starting from a
            ' zero shift, re-evaluate the shift at the current estimate, with no convergence test.
            For i As Integer = 1 To 4
                dShift = GetShift(dE - dShift(0), dN - dShift(1))
            Next
            ' Subtracting the horizontal shift and adding the vertical one undoes LatLngAltToENZ.
            ' ProjCoordinate takes longitude as X.
            Dim myLatLng As ProjCoordinate = New BasicCoordinateTransform(myGrid, myWGS84).Transform(New ProjCoordinate(dE - dShift(0), dN - dShift(1), dZ + dShift(2)), New ProjCoordinate)
            dLat = myLatLng.Y
            dLng = myLatLng.X
            dAlt = myLatLng.Z
        End Sub

        Public Sub LatLngAltToENZ(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dE As Double, ByRef dN As Double, ByRef dZ As Double)
            Dim myENZ As ProjCoordinate = New BasicCoordinateTransform(myWGS84, myGrid).Transform(New ProjCoordinate(dLng, dLat, dAlt), New ProjCoordinate)
            Dim dShift() As Double = GetShift(myENZ.X, myENZ.Y)
            dE = myENZ.X + dShift(0)
            dN = myENZ.Y + dShift(1)
            dZ = myENZ.Z - dShift(2)
        End Sub

        ' Bilinear between the nodes around (e, n)
        Private Function GetShift(ByVal dE As Double, ByVal dN As Double) As Double()
            Dim dShift(2) As Double
            ' With no grid loaded the shift is zero, so the transforms use the projection alone.
            If dOSTN02 Is Nothing Then Return dShift
            Dim dX As Double = dE / dOSTN02(0)
            Dim dY As Double = dN / dOSTN02(0)
            ' Nodes start at index 2, with three values each, in rows of dOSTN02(1) nodes, and e
            ' and n must lie inside the grid. With spacing 1000 and 701 columns, (651409.903,
            ' 313177.27) gives node 2 + 3*(313*701 + 651) = 660194, with fractions 0.409903 and
            ' 0.17727.
            Dim iNode As Integer = 2 + 3 * (Int(dY) * dOSTN02(1) + Int(dX))
            dX -= Int(dX)
            dY -= Int(dY)
            For i As Integer = iNode To iNode + 2
                ' Blends the node, its east neighbour (+3), the node a row north (+3 × columns)
                ' and that node's east neighbour.
                dShift(i - iNode) = ((1 - dX) * dOSTN02(i) + dX * dOSTN02(i + 3)) * (1 - dY) + ((1 - dX) * dOSTN02(i + 3 * dOSTN02(1)) + dX * dOSTN02(i + 3 * dOSTN02(1) + 3)) * dY
            Next
            Return dShift
        End Function

    End Class

End Namespace
