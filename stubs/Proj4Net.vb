' Stand-in for Proj4Net, which NuGet serves only for net10.0. It hands on to the OSGeo.OSR
' stand-in, so the same PROJ does the work underneath: degrees for geographic systems, metres for
' projected ones. Only the members that src/ calls.
Namespace Proj4Net

    Public Class ProjCoordinate
        Public X As Double
        Public Y As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Class

    Public Class CoordinateReferenceSystem
        Friend Srs As OSGeo.OSR.SpatialReference

        Friend Sub New(ByVal srs As OSGeo.OSR.SpatialReference)
            Me.Srs = srs
        End Sub
    End Class

    Public Class CoordinateReferenceSystemFactory
        ''' <summary>
        ''' The name is dropped here, so no system carries one; in Proj4Net it becomes the system's
        ''' name.
        ''' </summary>
        Public Function CreateFromParameters(ByVal name As String, ByVal paramStr As String) As CoordinateReferenceSystem
            Dim srs As New OSGeo.OSR.SpatialReference("")
            srs.ImportFromProj4(paramStr)
            Return New CoordinateReferenceSystem(srs)
        End Function

        ''' <summary>
        ''' Takes "EPSG:n".
        ''' </summary>
        Public Function CreateFromName(ByVal name As String) As CoordinateReferenceSystem
            Dim srs As New OSGeo.OSR.SpatialReference("")
            srs.ImportFromEPSG(CInt(name.Substring(name.IndexOf(":") + 1)))
            Return New CoordinateReferenceSystem(srs)
        End Function
    End Class

    Public Interface ICoordinateTransform
        Function Transform(ByVal src As ProjCoordinate, ByVal tgt As ProjCoordinate) As ProjCoordinate
    End Interface

    Friend Class OsrCoordinateTransform
        Implements ICoordinateTransform

        Private Trans As OSGeo.OSR.CoordinateTransformation

        Friend Sub New(ByVal source As CoordinateReferenceSystem, ByVal target As CoordinateReferenceSystem)
            Trans = New OSGeo.OSR.CoordinateTransformation(source.Srs, target.Srs)
        End Sub

        Public Function Transform(ByVal src As ProjCoordinate, ByVal tgt As ProjCoordinate) As ProjCoordinate Implements ICoordinateTransform.Transform
            Dim p() As Double = {src.X, src.Y}
            Trans.TransformPoint(p)
            tgt.X = p(0)
            tgt.Y = p(1)
            Return tgt
        End Function
    End Class

    Public Class CoordinateTransformFactory
        Public Function CreateTransform(ByVal source As CoordinateReferenceSystem, ByVal target As CoordinateReferenceSystem) As ICoordinateTransform
            Return New OsrCoordinateTransform(source, target)
        End Function
    End Class

End Namespace
