Imports ClosedXML.Excel

Namespace Global.WELVIDEX
    ''' <summary>
    ''' Processes and Excel workbooks. Each Excel_ call opens the workbook, changes it and saves it; a sheet is named by its
    ''' place, from 1 (0 is the first). A failure is written to the debug output and the call gives False.
    ''' </summary>
    Public Module Utiles

        ''' <summary>
        ''' Ends every process of that name (the program's name without its extension, e.g. "EXCEL").
        ''' </summary>
        Public Sub Process_Close(nombre As String)
            For Each p As Process In Process.GetProcessesByName(nombre)
                Try
                    p.Kill()
                    p.WaitForExit(5000)
                Catch ex As System.Exception
                    Debug.Print(ex.ToString)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Gives the sheet its name, adding sheets up to its place. Excel's rules are kept: at most 31 characters, none of
        ''' []:*?/\, and no name twice in a workbook (a repeated one ends in " (2)", " (3)"...).
        ''' </summary>
        Public Function Excel_PonNombreHoja(fichero As String, hoja As Integer, nombre As String) As Boolean
            Return EnLibro(fichero, Sub(libro)
                                        Dim h As IXLWorksheet = Hoja_Dame(libro, hoja)
                                        Dim limpio As String = String.Concat(nombre.Where(Function(c) Not "[]:*?/\".Contains(c))).Trim
                                        If limpio = "" Then limpio = "Hoja" & hoja
                                        Dim final As String = Left(limpio, 31)
                                        Dim n As Integer = 2
                                        While libro.Worksheets.Any(Function(x) x IsNot h AndAlso String.Equals(x.Name, final, StringComparison.OrdinalIgnoreCase))
                                            Dim sufijo As String = " (" & n & ")"
                                            final = Left(limpio, 31 - sufijo.Length) & sufijo
                                            n += 1
                                        End While
                                        h.Name = final
                                    End Sub)
        End Function

        ''' <summary>
        ''' Writes the text in the cell with the horizontal alignment given; ajustar widens the column to its contents.
        ''' </summary>
        Public Function Excel_EscribeCell(fichero As String, celda As String, texto As String, hoja As Integer, ajustar As Boolean, alineacion As XLAlignmentHorizontalValues) As Boolean
            Return EnLibro(fichero, Sub(libro)
                                        Dim c As IXLCell = Hoja_Dame(libro, hoja).Cell(celda)
                                        c.SetValue(texto)
                                        c.Style.Alignment.Horizontal = alineacion
                                        If ajustar Then c.WorksheetColumn.AdjustToContents()
                                    End Sub)
        End Function

        ''' <summary>
        ''' Writes each text in the cell at the same place of celdas; ajustar widens the columns to their contents.
        ''' </summary>
        Public Function Excel_EscribeCellsColeccion(fichero As String, celdas() As String, textos() As String, hoja As Integer, ajustar As Boolean) As Boolean
            Return EnLibro(fichero, Sub(libro)
                                        Dim h As IXLWorksheet = Hoja_Dame(libro, hoja)
                                        For i As Integer = 0 To celdas.Length - 1
                                            h.Cell(celdas(i)).SetValue(textos(i))
                                        Next
                                        If ajustar Then h.Columns().AdjustToContents()
                                    End Sub)
        End Function

        ''' <summary>
        ''' Draws the range's borders in the style and colour given (Nothing: black): its top, bottom, left and right
        ''' sides, and the lines between its rows and between its columns, each when asked.
        ''' </summary>
        Public Function Excel_BorderEnRango(fichero As String, rango As String, hoja As Integer, arriba As Boolean, abajo As Boolean, izquierda As Boolean, derecha As Boolean,
                                            entreFilas As Boolean, entreColumnas As Boolean, estilo As XLBorderStyleValues, color As XLColor) As Boolean
            Return EnLibro(fichero, Sub(libro)
                                        Dim r As IXLRange = Hoja_Dame(libro, hoja).Range(rango)
                                        Dim col As XLColor = If(color, XLColor.Black)
                                        If arriba Then r.FirstRow().Style.Border.SetTopBorder(estilo).Border.SetTopBorderColor(col)
                                        If abajo Then r.LastRow().Style.Border.SetBottomBorder(estilo).Border.SetBottomBorderColor(col)
                                        If izquierda Then r.FirstColumn().Style.Border.SetLeftBorder(estilo).Border.SetLeftBorderColor(col)
                                        If derecha Then r.LastColumn().Style.Border.SetRightBorder(estilo).Border.SetRightBorderColor(col)
                                        If entreFilas Then
                                            For Each f As IXLRangeRow In r.Rows().Take(r.RowCount - 1)
                                                f.Style.Border.SetBottomBorder(estilo).Border.SetBottomBorderColor(col)
                                            Next
                                        End If
                                        If entreColumnas Then
                                            For Each c As IXLRangeColumn In r.Columns().Take(r.ColumnCount - 1)
                                                c.Style.Border.SetRightBorder(estilo).Border.SetRightBorderColor(col)
                                            Next
                                        End If
                                    End Sub)
        End Function

        Private Function Hoja_Dame(libro As XLWorkbook, hoja As Integer) As IXLWorksheet
            While libro.Worksheets.Count < Math.Max(1, hoja)
                Dim n As Integer = libro.Worksheets.Count + 1
                While libro.Worksheets.Contains("Hoja" & n)
                    n += 1
                End While
                libro.Worksheets.Add("Hoja" & n)
            End While
            Return libro.Worksheet(Math.Max(1, hoja))
        End Function

        Private Function EnLibro(fichero As String, cambio As Action(Of XLWorkbook)) As Boolean
            Try
                Using libro As New XLWorkbook(fichero)
                    cambio(libro)
                    libro.Save()
                End Using
                Return True
            Catch ex As System.Exception
                Debug.Print(ex.ToString)
                Return False
            End Try
        End Function
    End Module
End Namespace
