' Holds one feature line point, its parameter along the line and its point type.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil

Public Class featurelinepointdata
    Public Property Param As Double

    Public Property Punto As Point3d
    Public Property TipoPunto As FeatureLinePointType

End Class
