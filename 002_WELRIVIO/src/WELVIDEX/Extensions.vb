' Helpers for angle conversion, rounding, culture-aware number text, testing whether a file is
' locked, zooming the AutoCAD editor view to world extents, and testing whether a point lies
' inside a closed polyline. Both AsString overloads share sC, the current culture's currency
' decimal separator. The helpers are independent and can be called in any order.
Imports WELRIVIO
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.WELVIDEX
Public Module Extensions

    ''' <summary>
    ''' Read once when the module is first used, so a later culture change in the session is not
    ''' picked up.
    ''' </summary>
    Private sC As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

    <System.Runtime.CompilerServices.Extension()>
    Public Function RadToGra(ByVal radianes As Double) As Double
        ' Pi/2 gives 90.
        Return radianes * 180 / Math.PI
    End Function

    Public Function GraToRad(ByVal grados As Double) As Double
        Return grados * (Math.PI / 180)
    End Function

    Public Function AsInt(ByVal n As Double, Optional decimales As Integer = 2) As Double
        ' Math.Round uses banker's rounding, so 2.5 with decimales 0 gives 2.
        Return Math.Round(n, decimales)
    End Function

    ''' Remarks:
    '''      This method does not support Regex. It matches a single substring.
    Function Contains(str As String,
    substring As String,
    comp As StringComparison) As Boolean

        If substring Is Nothing Then
            Throw New ArgumentNullException("substring",
                                        "substring cannot be null.")
        ElseIf Not [Enum].IsDefined(GetType(StringComparison), comp) Then
            Throw New ArgumentException("comp is not a member of StringComparison",
                                        "comp")
        End If
        ' IndexOf returns 0 for a match at the start, so any non-negative index counts as found.
        Return str.IndexOf(substring, comp) >= 0
    End Function

    Public Function AsString(ByVal n As Double, Optional decimales As Integer = 2) As String
        Dim sRet = n.ToString()
        ' Digit grouping is off, so with sC = "," and decimales 2, 3.14159 becomes 3,14; any other
        ' separator falls back to plain ToString.
        If sC = "." Then
            sRet = FormatNumber(n, decimales, TriState.False, TriState.False, TriState.False).Replace(",", sC)
        ElseIf sC = "," Then
            sRet = FormatNumber(n, decimales, TriState.False, TriState.False, TriState.False).Replace(".", sC)
        End If
        Return sRet
    End Function

    Public Function AsString(ByVal n As Long, Optional decimales As Integer = 2) As String
        Dim sRet = n.ToString()
        ' Whole numbers still get decimales places, so 7 gives 7.00 or 7,00 depending on the
        ' separator.
        If sC = "." Then
            sRet = FormatNumber(n, decimales, TriState.False, TriState.False, TriState.False).Replace(",", sC)
        ElseIf sC = "," Then
            sRet = FormatNumber(n, decimales, TriState.False, TriState.False, TriState.False).Replace(".", sC)
        End If
        Return sRet
    End Function

    Public Function IsOpen(ByVal FullFile As String) As Boolean
        IsOpen = False
        ' A missing file counts as not open.
        If Not IO.File.Exists(FullFile) Then
            Return IsOpen
        End If

        Dim info As New IO.FileInfo(FullFile)
        Dim fs As IO.FileStream = Nothing

        Try
            ' Read/write access with no sharing fails if another process holds the file; any
            ' exception, including access denied, is reported as open.
            fs = info.Open(IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            fs.Close()
        Catch ex As Exception
            IsOpen = True
        End Try

        Return IsOpen
    End Function

    Function EstaAbierto(FullFile As String) As Boolean
        Return IsOpen(FullFile)
    End Function

    Sub Zoom(ByVal ed As Editor, ByVal extents As Extents3d)
        Using view As ViewTableRecord = ed.GetCurrentView()
            Dim NewViewMatrix As Matrix3d
            ' Maps world coordinates into the view plane (the inverse of the view's own placement
            ' in the world), so extents must be in world coordinates.
            NewViewMatrix = (Matrix3d.Rotation(-view.ViewTwist, view.ViewDirection, view.Target) *
                    Matrix3d.Displacement(view.Target - Point3d.Origin) *
                    Matrix3d.PlaneToWorld(view.ViewDirection)).Inverse()
            ' After this the extents lie in view coordinates, so their X and Y spans are the
            ' on-screen width and height.
            extents.TransformBy(NewViewMatrix)
            view.Width = extents.MaxPoint.X - extents.MinPoint.X
            view.Height = extents.MaxPoint.Y - extents.MinPoint.Y
            view.CenterPoint = New Point2d(((extents.MaxPoint.X + extents.MinPoint.X) / 2.0),
                           ((extents.MaxPoint.Y + extents.MinPoint.Y) / 2.0))
            ed.SetCurrentView(view)
        End Using
    End Sub

    Function EstaPuntoDentro(pol As Polyline, pt As Point3d) As Boolean
        ' Only a closed polyline encloses an area; an open one always gives False.
        If Not pol.Closed Then
            Return False
        End If
        Dim tol As Double = Tolerance.Global.EqualPoint
        Using mpg As New MPolygon()
            ' A temporary MPolygon built from the polyline's boundary does the containment test
            ' and is disposed by Using.
            mpg.AppendLoopFromBoundary(pol, True, tol)
            Dim ip = mpg.IsPointInsideMPolygon(pt, tol)
            ' The result lists the loops that contain the point, so a non-empty list means inside.
            Return ip.Count > 0
        End Using
    End Function

End Module
End Namespace
