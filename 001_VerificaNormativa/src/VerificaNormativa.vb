' Groups helpers that run inside AutoCAD Civil 3D. GetCivilObject caches the active drawing's
' editor, database and Civil document, while several other members read the active document
' directly. A point-in-polygon test sums the signed angles that each edge of a fixed 29-vertex
' outline subtends at the point; it comes in two versions, each with its own angle helper.
' WriteObjectXDATA tags an entity with a type string and a rounded speed, and ScriviProgressiva
' formats a distance in metres as kilometres plus metres. FormRisultatiAnalisi_Prepara fills the
' single shared palette with a results form, which needs m_Alignment to be set, and
' FormRisultatiAnalisi_Mostra then shows and centres it, while ZoomToSegment zooms to corner
' points stored on that form's tree nodes.
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.Geometry

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Windows

Imports System.Drawing

Imports System.Runtime.InteropServices

Imports System.Math
Imports Autodesk.AutoCAD.GraphicsInterface

Imports System.Security.AccessControl

Imports System.IO

Imports System.Data.OleDb


Partial Public Class VerificaNormativa
    Implements IExtensionApplication

    ''' <summary>
    ''' Filled by GetCivilObject. If it fails partway, fields assigned before the failure keep their
    ''' new values and the rest keep their old ones.
    ''' </summary>
    Private docCol As DocumentCollection
    Private m_doc As CivilDocument = Nothing
    Private m_Database As Database = Nothing

    Public Input_tipo_strada As String = Nothing
    Public Input_max_speed As Double = 0

    Public m_LargCorsia As Double
    Public m_DistAsseCiglio As Double

    ''' <summary>
    ''' Created on the first FormRisultatiAnalisi_Prepara call and attached to the results tree, so
    ''' a node's image key such as "OK" or "STOP" resolves against this list.
    ''' </summary>
    Private myImages As System.Windows.Forms.ImageList = Nothing

    ' Variabili private Predisposte Classificazione Strutturale (va fatta qui la primizzazione altrimenti ricarico tutto ad ogni classificazione !)
    Private Const N_Rettilineo_No_Curva_Prec As Integer = 1
    Private Const N_Rettilineo_No_Curva_Succ As Integer = 2
    Private Const N_Rettilineo_No_Curva_2_Prec As Integer = 3
    Private Const N_Rettilineo_No_Curva_2_Succ As Integer = 4
    Private Const N_Rettilineo_Connesso_direttamente_a_Curva As Integer = 5

    Private Const Entita_Prec As Integer = -1
    Private Const Entita_Succ As Integer = 1
    Private Const TrovataSpirale As Integer = 1
    Private Const NonTrovataSpirale As Integer = 0
    Private Const NonSoCosaHoTrovato As Integer = -1

    ''' <summary>
    ''' Shared, so every instance and the shared zoom helpers see the same editor and alignment.
    ''' GetCivilObject overwrites m_Editor on each call, and FormRisultatiAnalisi_Prepara reads
    ''' m_Alignment.Name.
    ''' </summary>
    Private Shared m_Editor As Editor = Nothing
    Private Shared m_Alignment As Alignment = Nothing

    ''' <summary>
    ''' Created once on first use of the class and shared by all instances.
    ''' FormRisultatiAnalisi_Prepara uses its palette count to tell a first call from later ones.
    ''' </summary>
    Private Shared m_PaletteSet_ProfileCheck As New PaletteSet("Contoso - Verifica Normativa")

    ''' <summary>
    ''' The one results form hosted in the palette; later runs reuse it and only clear its tree.
    ''' </summary>
    Private Shared myPalette As New FormMostraRisultatiAnalisi()
    Private Shared _reportFilePath As String = Nothing

    ''' <summary>
    ''' Used as the size and minimum size of the form, as the palette's minimum size, and to centre
    ''' the palette on the primary screen.
    ''' </summary>
    Private Const FormRisultatiAnalisiSizeX As Integer = 415
    Private Const FormRisultatiAnalisiSizeY As Integer = 725

    ''' <summary>
    ''' Parallel arrays of 16 entries each. Index i pairs l_min_vel(i) with l_min(i), so index 8
    ''' pairs 80 with 90, and the -1 entries sit at indices 0 to 3 and 15.
    ''' </summary>
    Public l_min_vel() As Integer = New Integer() {0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150}
    Public l_min() As Integer = New Integer() {-1, -1, -1, -1, 30, 40, 50, 65, 90, 115, 150, 190, 250, 300, 360, -1}

    Public m_ProfiloVel As Profile = Nothing

    ''' <summary>
    ''' AutoCAD calls Initialize when the assembly loads and Terminate when it unloads. Both are
    ''' empty, so setup happens in GetCivilObject and in the shared field initialisers.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

    ''' <summary>
    ''' With no active document, MdiActiveDocument is Nothing and reading its Editor throws. Any
    ''' such failure ends in the message box rather than propagating to the caller.
    ''' </summary>
    Public Sub GetCivilObject()
        Try
            docCol = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager

            m_Editor = docCol.MdiActiveDocument.Editor

            m_doc = CivilApplication.ActiveDocument
            m_Database = docCol.MdiActiveDocument.Database
        Catch
            MsgBox("Error al obtener Objetos de Civil 3D")
        End Try
    End Sub

    ''' <summary>
    ''' Prints to the debug output whether (X, Y) lies inside the polygon according to
    ''' InZonaEvitare_v2; Debug.Print has an effect only in builds with DEBUG defined.
    ''' </summary>
    Public Sub test(ByVal X As Double, ByVal Y As Double)
        Dim result As Boolean


        result = InZonaEvitare_v2(X, Y)

        If result Then
            Debug.Print("El punto (" & X & "," & Y & ") es interno!!!")
        Else
            Debug.Print("El punto (" & X & "," & Y & ") *NO* es interno.")
        End If

    End Sub


    ''' <summary>
    ''' The 29 vertices are stored as (X, Y) rows, with X from 11.97 to 100 and Y from 0 to 53.18.
    ''' The outline is closed implicitly, because the wrap-around in the tests joins (100, 0) back
    ''' to (11.970094, 0).
    ''' </summary>
    Private PolygonZonaEvitare(,) As Double = {{11.970094, 0.0},
                               {12.54914, 0.540012},
                               {13.203733, 1.144929},
                               {15.207928, 3.004634},
                               {17.659319, 5.266858},
                               {20.36331, 7.764897},
                               {22.226334, 9.518006},
                               {22.954591, 10.195485},
                               {24.94931, 11.839216},
                               {27.78725, 14.125694},
                               {28.501475, 14.692205},
                               {29.619608, 15.534583},
                               {31.096629, 16.521714},
                               {32.778033, 17.631187},
                               {34.171273, 18.542474},
                               {36.324107, 19.892565},
                               {42.669924, 23.271384},
                               {52.757211, 29.253119},
                               {56.278785, 31.529376},
                               {61.100273, 35.117909},
                               {66.651453, 39.206879},
                               {73.593216, 43.41799},
                               {76.112426, 44.728713},
                               {81.035756, 47.080432},
                               {82.228499, 47.607749},
                               {85.517539, 48.998266},
                               {93.205709, 51.534071},
                               {100, 53.179788},
                               {100, 0}}

    ''' <summary>
    ''' Winding-angle test: as each edge is walked, the direction from p to the vertex turns, and
    ''' the turns add up to about ±2π when p is inside and to about 0 when it is outside. For (50,
    ''' 10) the sum is near ±2π and the result is True. For (50, 40), which lies above the upper
    ''' boundary (about Y 27.6 at X 50), the sum is near 0 and the result is False.
    ''' </summary>
    Public Function InZonaEvitare_v2(ByVal ptX As Double, ByVal ptY As Double) As Boolean
        Dim n As Integer
        Dim angle As Double = 0.0#
        Dim p1 As SimplePoint
        Dim p2 As SimplePoint
        Dim p As SimplePoint

        p.X = ptX
        p.Y = ptY

        ' n is the last index, 28, so (i + 1) Mod (n + 1) sends i = 28 back to vertex 0 and closes
        ' the outline.
        n = PolygonZonaEvitare.GetUpperBound(0)

        For i As Integer = 0 To n
            p1.X = PolygonZonaEvitare(i, 0) - p.X
            p1.Y = PolygonZonaEvitare(i, 1) - p.Y
            p2.X = PolygonZonaEvitare((i + 1) Mod (n + 1), 0) - p.X
            p2.Y = PolygonZonaEvitare((i + 1) Mod (n + 1), 1) - p.Y
            ' Both vectors are shifted so that p is the origin, and Angle2D_v2 returns the signed
            ' sweep between them, so each edge adds its own contribution as seen from p.
            angle += Angle2D_v2(p1.X, p1.Y, p2.X, p2.Y)
        Next

        ' π is the midpoint between the inside total (about 2π) and the outside total (about 0).
        ' Walking the vertices clockwise or counter-clockwise only flips the sign, which is why
        ' Abs is taken.
        If Abs(angle) < PI Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Takes the difference of the two vectors' Atan2 directions and wraps it into [-π, π]. For (1,
    ''' 0) and (0, 1) it gives π/2. For (-1, 0.1) and (-1, -0.1) the raw difference is about -6.08,
    ''' and adding 2π gives about 0.20.
    ''' </summary>
    Public Function Angle2D_v2(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim result As Double
        Dim m1 As Double = atan2(y1, x1)
        Dim m2 As Double = atan2(y2, x2)
        result = m2 - m1

        ' Both Atan2 values lie in [-π, π], so their difference lies in [-2π, 2π], and each loop
        ' runs at most once.
        While result > PI
            result -= (2 * PI)
        End While
        While result < -PI
            result += (2 * PI)
        End While
        Return result
    End Function


    ''' <summary>
    ''' Integer form of the same winding test on its own copy of the vertices, returning 1 for
    ''' inside and 0 for outside. It differs from InZonaEvitare_v2 in three ways: it swaps the
    ''' coordinates first, adds quarter turns for endpoints on the point's vertical, and returns 1
    ''' at once when the point equals a vertex.
    ''' </summary>
    Public Function InZonaEvitare(ByVal pt_X As Double, ByVal pt_Y As Double) As Integer

        Dim n As Integer
        Dim angle As Double

        Dim Polygon(,) As Double = {{11.970094, 0.0},
                                    {12.54914, 0.540012},
                                    {13.203733, 1.144929},
                                    {15.207928, 3.004634},
                                    {17.659319, 5.266858},
                                    {20.36331, 7.764897},
                                    {22.226334, 9.518006},
                                    {22.954591, 10.195485},
                                    {24.94931, 11.839216},
                                    {27.78725, 14.125694},
                                    {28.501475, 14.692205},
                                    {29.619608, 15.534583},
                                    {31.096629, 16.521714},
                                    {32.778033, 17.631187},
                                    {34.171273, 18.542474},
                                    {36.324107, 19.892565},
                                    {42.669924, 23.271384},
                                    {52.757211, 29.253119},
                                    {56.278785, 31.529376},
                                    {61.100273, 35.117909},
                                    {66.651453, 39.206879},
                                    {73.593216, 43.41799},
                                    {76.112426, 44.728713},
                                    {81.035756, 47.080432},
                                    {82.228499, 47.607749},
                                    {85.517539, 48.998266},
                                    {93.205709, 51.534071},
                                    {100, 53.179788},
                                    {100, 0}}


        Dim p1_X As Double
        Dim p1_Y As Double
        Dim p2_X As Double
        Dim p2_Y As Double
        ' n counts the vertices, so the Mod n below pairs the last vertex with the first.
        n = Polygon.GetUpperBound(0) + 1
        angle = 0.0#

        Dim Tmp As Double

        ' When Y > X the coordinates are exchanged before the test. For example, (10, 50) is
        ' tested as (50, 10), which lies inside, so the function returns 1.
        If pt_Y > pt_X Then
            Tmp = pt_X
            pt_X = pt_Y
            pt_Y = Tmp
        End If

        For i As Integer = 0 To (n - 1)
            p1_X = Polygon(i, 0) - pt_X
            p1_Y = Polygon(i, 1) - pt_Y
            p2_X = Polygon((i + 1) Mod n, 0) - pt_X
            p2_Y = Polygon((i + 1) Mod n, 1) - pt_Y

            ' An endpoint with the same X as the point adds +π/2 if it is above the point and -π/2
            ' if below, on top of the Angle2D term. Each vertex is p1 of one edge and p2 of the
            ' next, so it is checked twice per pass.
            If p1_X = 0 Then
                If p1_Y > 0 Then
                    angle = angle + (PI / 2)
                Else
                    If p1_Y < 0 Then
                        angle = angle - (PI / 2)
                    Else
                        Return 1
                    End If
                End If
            End If
            If p2_X = 0 Then
                If p2_Y > 0 Then
                    angle = angle + (PI / 2)
                Else
                    If p2_Y < 0 Then
                        angle = angle - (PI / 2)
                    Else
                        Return 1
                    End If
                End If
            End If
            angle = angle + Angle2D(p1_X, p1_Y, p2_X, p2_Y)
        Next

        If Math.Abs(angle) < PI Then
            Return 0
        End If

        Return 1
    End Function


    ''' <summary>
    ''' Same computation as Angle2D_v2, wrapping m2 - m1 into [-π, π]. InZonaEvitare uses this
    ''' version.
    ''' </summary>
    Public Function Angle2D(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        If x1 = 0 Then
        End If

        Dim m1 As Double
        Dim m2 As Double
        Dim result As Double
        m1 = atan2(y1, x1)
        m2 = atan2(y2, x2)
        result = m2 - m1
        While result > Math.PI
            result -= (2 * Math.PI)
        End While
        While result < (-Math.PI)
            result += (2 * Math.PI)
        End While
        Return result
    End Function


    ''' <summary>
    ''' Registers "C3DCKIT" in the RegApp table when it is absent, because XData must name a
    ''' registered application. It then sets the entity's XData to that name plus "T=" &amp; tipo
    ''' and "V=" &amp; vel with no decimals; tipo "C" and vel 89.6 give "T=C" and "V=90". It returns
    ''' True or throws, and an exception disposes the uncommitted transaction.
    ''' </summary>
    Public Function WriteObjectXDATA(ByVal id As ObjectId, ByVal tipo As String, ByVal vel As Double) As Boolean
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Inizio ad aggiungere le info XDATA in corrispondenza dell'id del Pline
            Dim acRegAppTbl As RegAppTable
            ' Opened for write because a new record may have to be added to it.
            acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForWrite)

            If Not acRegAppTbl.Has("C3DCKIT") Then
                Dim acRegAppNew As RegAppTableRecord = New RegAppTableRecord
                acRegAppNew.Name = "C3DCKIT"
                acRegAppTbl.Add(acRegAppNew)
                acTrans.AddNewlyCreatedDBObject(acRegAppNew, True)
            End If

            ' The id must refer to an entity, otherwise the implicit conversion from the returned
            ' object fails.
            Dim acObj As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(id, OpenMode.ForWrite)

            ' At this point we have the object ... lets see if there is already xdata
            Dim rBuffer As ResultBuffer = acObj.GetXDataForApplication("C3DCKIT")

            ' Code 1001 names the owning application and code 1000 marks each ordinary string.
            ' Because the buffer starts with the 1001 name, assigning XData replaces the data
            ' stored under that name.
            Dim acString(2) As TypedValue
            acString(0) = New TypedValue(1001, "C3DCKIT")
            acString(1) = New TypedValue(1000, "T=" & tipo)
            acString(2) = New TypedValue(1000, "V=" & vel.ToString("F0"))

            acObj.XData = New ResultBuffer(acString)

            acTrans.Commit()

            Return True
        End Using
    End Function

    ''' <summary>
    ''' Starts msg on a new command-line line of the active document and holds a document lock only
    ''' while writing.
    ''' </summary>
    Private Sub ScriviMsgRigaComando(ByVal msg As String)
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acEd As Editor = acDoc.Editor

        Using acDoc.LockDocument()
            ' Scrivo un messaggio sulla Cmd Line
            acEd.WriteMessage(vbNewLine & msg)
        End Using
    End Sub

    ''' <summary>
    ''' Whole kilometres come from Truncate, and the sign is added separately, so the metre part is
    ''' never negative. Because only five digits of the fraction are kept, digits beyond the
    ''' hundredths of a metre are cut rather than rounded.
    ''' </summary>
    Public Function ScriviProgressiva(ByVal p As Double) As String
        Dim cifreMetri As String

        Dim progCKm As Double = p / 1000
        ' Builds the metre part from the fractional kilometres and pads it with zeros. For p =
        ' 1500, the fraction 0.5 becomes "5" + "00000", giving "1+500.00" ("-1+500.00" for -1500).
        ' For p = 3000, the fraction prints as "0", giving "3+000.00". The fraction is written
        ' with a point whatever the culture, and never in exponent form (1000.05 gives "1+000.05").
        cifreMetri = Abs(progCKm - Truncate(progCKm)).ToString("0.###############", Globalization.CultureInfo.InvariantCulture).Replace("0.", "") & "00000"
        ' The sign is taken from p, not from the truncated kilometres, so values between -1000 and
        ' 0 keep their minus. For example, -500 truncates to -0, which prints as "0", and gives
        ' "-0+500.00".
        If p >= 0 Then
            Return Convert.ToString(System.Math.Abs(System.Math.Truncate(progCKm))) & "+" & cifreMetri.Substring(0, 3) & "." & cifreMetri.Substring(3, 2)
        Else
            Return "-" & Convert.ToString(System.Math.Abs(System.Math.Truncate(progCKm))) & "+" & cifreMetri.Substring(0, 3) & "." & cifreMetri.Substring(3, 2)
        End If
    End Function


    ''' <summary>
    ''' The first call builds the form, icons and palette. Later calls clear the tree. Every call
    ''' shows the alignment's name. Returns True when the palette already existed.
    ''' </summary>
    Public Function FormRisultatiAnalisi_Prepara() As Boolean
        Dim fs_EsisteGia As Boolean = False

        ' Count is the number of palettes added. It becomes nonzero only after the Add at the end
        ' of the first call, which is how later calls are recognised.
        If m_PaletteSet_ProfileCheck.Count > 0 Then
            fs_EsisteGia = True
        End If

        If fs_EsisteGia = False Then

            myPalette.Size = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)
            myPalette.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)

            ' Prepara le immagini nella ImageList
            myImages = New System.Windows.Forms.ImageList()
            ' Each icon is loaded from an embedded resource through GetIcon. The first argument is
            ' the key that a tree node's image key can refer to once the list is attached below.
            myImages.Images.Add("DOC", GetIcon("doc.ico"))
            myImages.Images.Add("STOP", GetIcon("NO.ico"))
            myImages.Images.Add("OK", GetIcon("OK.ico"))
            myImages.Images.Add("BOOK", GetIcon("book.ico"))
            myImages.Images.Add("BUG", GetIcon("bug_error.ico"))
            myImages.Images.Add("FOLDER", GetIcon("folder.ico"))
            myImages.Images.Add("BUBBLE", GetIcon("fumetto.ico"))
            myImages.Images.Add("LENS", GetIcon("lente.ico"))
            myImages.Images.Add("PIN_BK", GetIcon("pin_black.ico"))
            myImages.Images.Add("PIN_BL", GetIcon("pin_blue.ico"))
            myImages.Images.Add("PIN_GR", GetIcon("pin_green.ico"))
            myImages.Images.Add("PIN_YE", GetIcon("pin_yellow.ico"))
            myImages.Images.Add("RED_WARNING", GetIcon("red_warning.ico"))
            myImages.Images.Add("WARNING", GetIcon("warning.ico"))
            myImages.Images.Add("BLUE_WARNING", GetIcon("blue_warning.ico"))
            myPalette.TreeView1.ImageList = myImages

            ' Mostra finestra
            m_PaletteSet_ProfileCheck.Icon = GetIcon("ESPAÑA.ico")
            ' The palette starts floating, and the user may dock it only at the left or right
            ' edge.
            m_PaletteSet_ProfileCheck.Dock = DockSides.None
            m_PaletteSet_ProfileCheck.DockEnabled = DockSides.Left Or DockSides.Right
            m_PaletteSet_ProfileCheck.Size = New Size(600, 550)
            m_PaletteSet_ProfileCheck.Style = PaletteSetStyles.ShowCloseButton Or PaletteSetStyles.ShowPropertiesMenu Or PaletteSetStyles.Snappable
            m_PaletteSet_ProfileCheck.Opacity = 100
            m_PaletteSet_ProfileCheck.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)

            m_PaletteSet_ProfileCheck.Add("Verifica Normativa", myPalette)
        Else
            myPalette.TreeView1.Nodes.Clear()

        End If
        ' m_Alignment must be set before each call, because its Name is read here.
        myPalette.TextBoxNomeTracciato.Text = m_Alignment.Name
        Return fs_EsisteGia
    End Function

    ''' <summary>
    ''' Makes the palette visible, undocked, with its corner placed to centre the form size on the
    ''' primary screen. On a 1920x1080 screen, (1505/2, 355/2) is (752.5, 177.5), which Integer
    ''' conversion rounds to even, giving (752, 178). FormRisultatiAnalisi_Prepara should already
    ''' have added the form.
    ''' </summary>
    Public Sub FormRisultatiAnalisi_Mostra()
        ' Mostra finestra
        m_PaletteSet_ProfileCheck.Visible = True

        m_PaletteSet_ProfileCheck.Dock = DockSides.None
        ' non so perchè ma A volte il comando sotto genera un eccezione, allora prima leggo e poi imposto 
        Dim position As Point2d = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SCREENSIZE")
        m_PaletteSet_ProfileCheck.Location = New System.Drawing.Point((Screen.PrimaryScreen.Bounds.Width - FormRisultatiAnalisiSizeX) / 2, (Screen.PrimaryScreen.Bounds.Height - FormRisultatiAnalisiSizeY) / 2)

        m_PaletteSet_ProfileCheck.Visible = True
    End Sub

    Public Shared Function ReportFileName() As String
        Return _reportFilePath
    End Function

    ''' <summary>
    ''' Builds "&lt;assembly name&gt;." once and keeps it in a Static local shared by all calls.
    ''' GetIcon prefixes it to every resource name.
    ''' </summary>
    Public Shared Function AssemblyName() As String
        Static ProjectLabel As String
        If ProjectLabel Is Nothing Then
            ProjectLabel = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "."
        End If
        Return ProjectLabel
    End Function

    ''' <summary>
    ''' Appends ".ico" only when the lower-cased name has no ".ico" anywhere, so "OK" and "OK.ico"
    ''' both look up "&lt;assembly&gt;.OK.ico". Manifest resource lookup is case-sensitive, and
    ''' Nothing is returned when no resource matches.
    ''' </summary>
    Public Function GetIcon(ByVal IconName As String) As Icon
        ' Get the Assembly object.
        Dim myAssembly As System.Reflection.Assembly = _
        System.Reflection.Assembly.GetExecutingAssembly
        Dim myIconName As String = IconName
        If InStr(myIconName.ToLower, ".ico") <= 0 Then
            myIconName = myIconName & ".ico"
        End If
        Dim iName As String = AssemblyName() & myIconName
        Dim ico As Stream = myAssembly.GetManifestResourceStream(iName)
        If ico IsNot Nothing Then
            Return New Icon(ico)
        Else
            Return Nothing
        End If
    End Function

    ''Funzioni che zoommano un viewport per mettere a fuoco un tratto di tracciato
    Public Overloads Shared Sub ZoomToSegment(ByVal nodo As TreeNode)
        ' Node can be P1 or p2
        Dim RootNode As TreeNode = nodo

        ' vado al root
        While RootNode.Level > 0
            ' Level 0 marks a top-level node, so the loop stops at the root of the clicked node's
            ' branch.
            RootNode = RootNode.Parent
        End While

        ' Searches the whole branch, at any depth, for the first nodes keyed "P1" and "P2" and
        ' reads their Tags as Point2d. The root must hold both: First throws when nothing is
        ' found, and CType throws for any other tag type.
        Dim PunAcad As Object = Nothing

        ' ottengo P1, se esiste, se puo esistere che io non abbia il tag definito ? non so se puo' succedere, non dovrebbe
        PunAcad = RootNode.Nodes.Find("P1", True).First.Tag
        Dim p1 As Point2d = CType(PunAcad, Point2d)

        ' ottengo P2, se esiste
        PunAcad = RootNode.Nodes.Find("P2", True).First.Tag
        Dim p2 As Point2d = CType(PunAcad, Point2d)

        ' P1 and P2 can be any two opposite corners, because ZoomToWindow orders them itself.
        ZoomToWindow(p1, p2)
    End Sub

    ' BE CAREFUL: ZoomWindow lo fa con tutta la vista, lo zoom su un segmento
    Private Shared Sub ZoomToWindow(ByVal PointA As Point2d, ByVal PointB As Point2d)
        ' Sets the current view to the bounding box of the two points. For (10, 50) and (30, 20)
        ' this gives width 20, height 30 and centre (20, 35). Only AutoCAD runtime exceptions are
        ' caught and shown; any other exception propagates.
        Try
            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

            Dim VP As ViewTableRecord = ed.GetCurrentView()

            Using tr As Transaction = db.TransactionManager.StartTransaction()
                VP.Target = New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
                VP.Width = Math.Abs(PointB.X - PointA.X)
                VP.Height = Math.Abs(PointB.Y - PointA.Y)
                VP.CenterPoint = New Point2d(Math.Min(PointA.X, PointB.X) + VP.Width / 2, Math.Min(PointA.Y, PointB.Y) + VP.Height / 2)
                ed.SetCurrentView(VP)

                tr.Commit() '' this will update the Current Viewport
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ZOOMTO")
        End Try
    End Sub

    ' Visto che uso i tipi inglesi delle strade ANAS, tiro fuori un valore di costante di default che poi posso
    ' modificare a manina valutando anche altri paramentri disponibili di Civil 3D. Facendo variare il raggio minimo
    ' posso variare il tipo di funzione che stabilizzo nei passaggi Tratto a curvatura progressiva -> Tratto a 
    ' curvatura costante e penso di sistemare contestualmente le spirali busate.
    Private Function RaggioMinimo(ByVal TipoStrada As String) As Double

        ' The string must match a Case label exactly, and any other string, Nothing included,
        ' returns -1. For example, "Cat. C (Extraurbana Secondaria)" returns 118.
        Select Case TipoStrada
            Case "Cat. A (Autostrada Extraurbana)"
                Return 339
            Case "Cat. A (Autostrada Extraurbana di Servizio)"
                Return 45
            Case "Cat. A (Autostrada Urbana)"
                Return 252
            Case "Cat. A (Autostrada Urbana di Servizio)"
                Return 51

            Case "Cat. B (Extraurbana Principale)"
                Return 178
            Case "Cat. B (Extraurbana di Servizio)"
                Return 45

            Case "Cat. C (Extraurbana Secondaria)"
                Return 118

            Case "Cat. D (Urbana Scorrimento)"
                Return 77
            Case "Cat. D (Urbana di Servizio)"
                Return 19

            Case "Cat. E (Urbana di Quartiere)"
                Return 51

            Case "Cat. F (Locale Extraurbana)"
                Return 45
            Case "Cat. F (Locale Urbana)"
                Return 19
            Case Else
                Return -1
        End Select

    End Function


End Class
