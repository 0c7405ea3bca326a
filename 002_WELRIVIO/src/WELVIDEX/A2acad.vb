Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

Namespace Global.WELVIDEX
    ''' <summary>
    ''' Kinds of entity that the library reads.
    ''' </summary>
    Public Enum EntityEnum
        Solid3d
        Body
    End Enum

    ''' <summary>
    ''' Reading the active drawing: its solids and bodies, an object's names and properties, and highlighting.
    ''' </summary>
    Public Module A2acad

        Public Function Solid3D_Dame() As List(Of Solid3d)
            Return ModelSpace_Dame(Of Solid3d)()
        End Function

        Public Function Solid3D_DameBody() As List(Of Body)
            Return ModelSpace_Dame(Of Body)()
        End Function

        ''' <summary>
        ''' The model space's entities of the type, in drawing order.
        ''' </summary>
        Private Function ModelSpace_Dame(Of T As Entity)() As List(Of T)
            Dim lista As New List(Of T)
            Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each id As ObjectId In ms
                    Dim o As DBObject = tr.GetObject(id, OpenMode.ForRead)
                    If TypeOf o Is T Then lista.Add(DirectCast(o, T))
                Next
                tr.Commit()
            End Using
            Return lista
        End Function

        ''' <summary>
        ''' The object's class name; its DXF name when codigo is set, its .NET type's name when tipo is set.
        ''' </summary>
        Public Function Object_DameNombre(id As ObjectId, codigo As Boolean, tipo As Boolean) As String
            If codigo Then Return id.ObjectClass.DxfName
            If tipo Then Return id.GetObject(OpenMode.ForRead).GetType.Name
            Return id.ObjectClass.Name
        End Function

        ''' <summary>
        ''' The object's own properties (ObjectId, Handle, TipoName, DxfName, ClassName, Capa) and its extended ones: each
        ''' text "Clave=Valor" of its extended data, of any application, which gives one more.
        ''' </summary>
        Public Function Properties_DameTodasExtendidas(id As ObjectId) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            Dim ent As Entity = id.GetObject(OpenMode.ForRead)
            d("ObjectId") = id.OldIdPtr.ToString
            d("Handle") = ent.Handle.ToString
            d("TipoName") = Object_DameNombre(id, False, True)
            d("DxfName") = Object_DameNombre(id, True, False)
            d("ClassName") = Object_DameNombre(id, False, False)
            d("Capa") = ent.Layer
            If ent.XData IsNot Nothing Then
                For Each tv As TypedValue In ent.XData
                    Dim texto As String = If(tv.TypeCode = DxfCode.ExtendedDataAsciiString, CStr(tv.Value), "")
                    Dim p As Integer = texto.IndexOf("="c)
                    If p > 0 Then d(texto.Substring(0, p).Trim) = texto.Substring(p + 1).Trim
                Next
            End If
            Return d
        End Function

        ''' <summary>
        ''' Highlights the entities and, when quitar is set, takes the highlight off again after the milliseconds given
        ''' (the windows stay in use meanwhile).
        ''' </summary>
        Public Sub Seleccion_CreaResaltaTiempo(ents As List(Of AcadEntity), milisegundos As Integer, quitar As Boolean)
            For Each e As AcadEntity In ents
                e.Highlight(True)
            Next
            If Not quitar Then Exit Sub
            Dim t As New System.Windows.Forms.Timer With {.Interval = Math.Max(1, milisegundos)}
            AddHandler t.Tick, Sub()
                                   t.Dispose()
                                   For Each e As AcadEntity In ents
                                       e.Highlight(False)
                                   Next
                               End Sub
            t.Start()
        End Sub
    End Module
End Namespace
