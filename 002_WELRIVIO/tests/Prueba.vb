Imports System.Reflection
Imports System.Threading
Imports CONFIGURACION
Imports WELRIVIO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test opens its own copy of the example drawing in a folder of its own and loads the add-in as the host does;
''' the windows are driven through their controls.
''' </summary>
Public MustInherit Class Prueba
    Implements IDisposable

    Protected ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "welrivio-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Dibujo As String = Path.Combine(Carpeta, "002_WELRIVIO.json")
    Private ReadOnly _cultura As CultureInfo = Thread.CurrentThread.CurrentCulture

    Protected Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Directory.CreateDirectory(Carpeta)
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(Prueba).Assembly.Location), "002_WELRIVIO.json"), Dibujo)
        AutoCADHost.Open(Dibujo)
        AutoCADHost.Load(GetType(SOLID3DPNG.MyPlugin).Assembly)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Close()
        Next
        Dim dm = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        While dm.Count > 0
            dm.Remove(dm.MdiActiveDocument)
        End While
        Thread.CurrentThread.CurrentCulture = _cultura
        Directory.Delete(Carpeta, True)
    End Sub

    Protected Shared Function Control(Of T As Control)(f As Form, nombre As String) As T
        Return CType(f.Controls.Find(nombre, True).Single, T)
    End Function

    ''' <summary>
    ''' Selects the tree's node as a click of the mouse does.
    ''' </summary>
    Protected Shared Sub EligeConRaton(tv As TreeView, texto As String)
        Dim nodo As TreeNode = tv.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = texto)
        tv.SelectedNode = nodo
        GetType(TreeView).GetMethod("OnAfterSelect", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tv, {New TreeViewEventArgs(nodo, TreeViewAction.ByMouse)})
    End Sub

    Protected Shared Function Rejilla(dgv As DataGridView) As List(Of String())
        Dim l As New List(Of String()) From {dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray}
        For Each r As DataGridViewRow In dgv.Rows
            If Not r.IsNewRow Then l.Add(r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray)
        Next
        Return l
    End Function

    ''' <summary>
    ''' Clicks Informe. The window opens the workbook at the end with the desktop's program; Mono here has none to open
    ''' it with (Win32Exception), which leaves the workbook written.
    ''' </summary>
    Protected Shared Sub Informe(f As Form)
        Dim e As Exception = Record.Exception(Sub() Control(Of Button)(f, "btnInforme").PerformClick())
        If e IsNot Nothing Then Assert.IsType(Of ComponentModel.Win32Exception)(e)
    End Sub

    Protected Shared Function Celda(fichero As String, hoja As Integer, celdas As String) As String()
        Using libro As New XLWorkbook(fichero)
            Return libro.Worksheet(hoja).Range(celdas).Cells.Select(Function(c) c.GetString).ToArray
        End Using
    End Function

    Protected Shared Function Hojas(fichero As String) As String()
        Using libro As New XLWorkbook(fichero)
            Return libro.Worksheets.Select(Function(h) h.Name).ToArray
        End Using
    End Function
End Class
