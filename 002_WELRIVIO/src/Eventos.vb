Imports Autodesk.AutoCAD.ApplicationServices
Imports AcAp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The host's objects that the add-in follows: its document collection and, through automation, the active drawing.
''' </summary>
Public Module Eventos
    Public AXDocM As DocumentCollection

    ''' <summary>
    ''' The active drawing as an automation document.
    ''' </summary>
    Public ReadOnly Property COMDoc As Autodesk.AutoCAD.Interop.AcadDocument
        Get
            Return CType(AcAp.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument)
        End Get
    End Property

    Public Sub Eventos_Inicializa()
        AXDocM = AcAp.DocumentManager
    End Sub
End Module
