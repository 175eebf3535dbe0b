' Stand-in for OSGeo.OSR, GDAL's C# bindings, which can't be had here.
' It hands every call on to Debian's GDAL (libgdal.so.32) through its C API. As the bindings do,
' a failing call throws. Only the members that src/ calls.
Namespace OSGeo.OSR

    Friend Module GdalApi
        Friend Const Lib_ As String = "libgdal.so.32"

        <DllImport(Lib_)>
        Friend Function OSRNewSpatialReference(ByVal pszWKT As String) As IntPtr
        End Function
        <DllImport(Lib_)>
        Friend Sub OSRDestroySpatialReference(ByVal hSRS As IntPtr)
        End Sub
        <DllImport(Lib_)>
        Friend Function OSRImportFromProj4(ByVal hSRS As IntPtr, ByVal pszProj4 As String) As Integer
        End Function
        <DllImport(Lib_)>
        Friend Function OSRImportFromEPSG(ByVal hSRS As IntPtr, ByVal nCode As Integer) As Integer
        End Function
        <DllImport(Lib_)>
        Friend Function OSRExportToProj4(ByVal hSRS As IntPtr, ByRef ppszReturn As IntPtr) As Integer
        End Function
        <DllImport(Lib_)>
        Friend Function OSRIsProjected(ByVal hSRS As IntPtr) As Integer
        End Function
        <DllImport(Lib_)>
        Friend Sub OSRSetAxisMappingStrategy(ByVal hSRS As IntPtr, ByVal strategy As Integer)
        End Sub
        <DllImport(Lib_)>
        Friend Sub VSIFree(ByVal p As IntPtr)
        End Sub
        <DllImport(Lib_)>
        Friend Function OCTNewCoordinateTransformation(ByVal hSourceSRS As IntPtr, ByVal hTargetSRS As IntPtr) As IntPtr
        End Function
        <DllImport(Lib_)>
        Friend Function OCTTransform(ByVal hTransform As IntPtr, ByVal nCount As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer
        End Function
        <DllImport(Lib_)>
        Friend Sub OCTDestroyCoordinateTransformation(ByVal hTransform As IntPtr)
        End Sub

        Friend Sub Check(ByVal err As Integer, ByVal what As String)
            If err <> 0 Then Throw New ApplicationException(what & " failed (OGRErr " & err & ")")
        End Sub
    End Module

    Public Class SpatialReference
        Friend Handle As IntPtr

        ''' <summary>
        ''' Empty text gives an empty system. The traditional GIS axis order keeps x as longitude.
        ''' </summary>
        Public Sub New(ByVal wkt As String)
            Handle = OSRNewSpatialReference(wkt)
            If Handle = IntPtr.Zero Then Throw New ApplicationException("OSRNewSpatialReference failed")
            OSRSetAxisMappingStrategy(Handle, 0)
        End Sub

        Public Function ImportFromProj4(ByVal proj4 As String) As Integer
            Check(OSRImportFromProj4(Handle, proj4), "OSRImportFromProj4")
            OSRSetAxisMappingStrategy(Handle, 0)
            Return 0
        End Function

        Public Function ImportFromEPSG(ByVal code As Integer) As Integer
            Check(OSRImportFromEPSG(Handle, code), "OSRImportFromEPSG")
            OSRSetAxisMappingStrategy(Handle, 0)
            Return 0
        End Function

        Public Function ExportToProj4(ByRef argout As String) As Integer
            Dim p As IntPtr = IntPtr.Zero
            Dim err As Integer = OSRExportToProj4(Handle, p)
            If p <> IntPtr.Zero Then
                argout = Marshal.PtrToStringAnsi(p)
                VSIFree(p)
            End If
            Check(err, "OSRExportToProj4")
            Return 0
        End Function

        Public Function IsProjected() As Integer
            Return OSRIsProjected(Handle)
        End Function

        ''' <summary>
        ''' Dispose is a plain method here, with no IDisposable and no finalizer, so a reference
        ''' that is never disposed keeps its native handle; the GDAL bindings' classes are
        ''' IDisposable and free the handle when finalized.
        ''' </summary>
        Public Sub Dispose()
            If Handle <> IntPtr.Zero Then OSRDestroySpatialReference(Handle)
            Handle = IntPtr.Zero
        End Sub
    End Class

    Public Class CoordinateTransformation
        Private Handle As IntPtr

        Public Sub New(ByVal src As SpatialReference, ByVal dst As SpatialReference)
            Handle = OCTNewCoordinateTransformation(src.Handle, dst.Handle)
            If Handle = IntPtr.Zero Then Throw New ApplicationException("OCTNewCoordinateTransformation failed")
        End Sub

        ''' <summary>
        ''' Overwrites x, y (and z where given) in the array.
        ''' </summary>
        Public Sub TransformPoint(ByVal inout As Double())
            Dim z As Double = If(inout.Length > 2, inout(2), 0)
            If OCTTransform(Handle, 1, inout(0), inout(1), z) = 0 Then Throw New ApplicationException("OCTTransform failed")
            If inout.Length > 2 Then inout(2) = z
        End Sub

        Public Sub Dispose()
            If Handle <> IntPtr.Zero Then OCTDestroyCoordinateTransformation(Handle)
            Handle = IntPtr.Zero
        End Sub
    End Class

End Namespace
