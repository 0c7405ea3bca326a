' Holds one entity together with the full subentity path and subentity ID that locate a part of
' it, plus its EntityEnum type.
Imports WELRIVIO
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.WELVIDEX
Public Class SubEntityData
    Public Property oEntity As Entity
    Public Property oFullSubentityPath As FullSubentityPath
    Public Property oSubentityId As SubentityId
    Public Property Tipo As EntityEnum
End Class
End Namespace
