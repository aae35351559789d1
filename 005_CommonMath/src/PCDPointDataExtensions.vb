Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports PCDLRN

''' <summary>
''' Hands PC-DMIS point objects back once written: a COM object is released at once instead of
''' waiting for the garbage collector.
''' </summary>
Public Module PCDPointDataExtensions

    Public Sub ReleasePointData(ByVal PointData As PCDLRN.PointData)
        If PointData IsNot Nothing AndAlso Marshal.IsComObject(PointData) Then Marshal.ReleaseComObject(PointData)
    End Sub

    ''' <summary>PutData, then releases PointData.</summary>
    <Extension()>
    Public Function PutDataRelease(ByVal FeatureCmd As FeatCmd, ByVal PointData As PCDLRN.PointData, ByVal DataType As FDATA_TYPES, ByVal DataSet As FDATA_DATASET, ByVal CoordSys As FDATA_COORDSYS, ByVal AlignID As String, ByVal PlaneType As ENUM_PLANE_TYPE) As Boolean
        PutDataRelease = FeatureCmd.PutData(PointData, DataType, DataSet, CoordSys, AlignID, PlaneType)
        ReleasePointData(PointData)
    End Function

End Module
