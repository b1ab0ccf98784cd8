Public Class FormEnvioExcel

    Dim FicheroCreado As String
    Dim RutaOrigen As String
    Dim UltimaFila As Integer
    Dim UltimaColumna As String
    Dim columnasMarcadas As String = ""
    Dim PrimeraLinea As New ArrayList

    Private Sub FormEnvioExcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        optCompleto.Checked = True
        optColumnas.Checked = False
        optAuto.Checked = True
        OptCabeNo.Checked = False
        OptCabeSi.Checked = False
        optAuto.Enabled = True

        ' AnalizarFichero opens varios.RutaXls through Excel and builds the column boxes, so the
        ' path must be set before the dialog loads.
        AnalizarFichero()

        ' Centring comes last because AnalizarFichero can grow the form by 20 px per extra row of
        ' boxes.
        CentrarEnPantalla()
    End Sub

    ''' <summary>
    ''' Makes room for one more row of column boxes by moving every control below them down 20 px
    ''' and growing the form and panel by the same amount.
    ''' </summary>
    Private Sub BajarTodo()
        Label2.Top += 20
        txtPrevisualizacion.Top += 20
        GroupBox1.Top += 20
        lblMensaje.Top += 20
        cmdAceptar.Top += 20
        cmdCancelar.Top += 20
        Me.Height += 20
        GradientPanelXP1.Height += 20

    End Sub

    Private Sub cmdAceptar_Click(sender As System.Object, e As System.EventArgs) Handles cmdAceptar.Click

        ' ******************************************************************
        ' Funcion: cmdAceptar_Click
        ' Descripción: procesa la información que viene en el formulario
        ' y envía al proceso de conversión completo o selectivo.
        ' Una vez acabado, acaba con el formulario.
        ' *******************************************************************
        Me.Cursor = Cursors.WaitCursor

        If optCompleto.Checked = True Then
            FicheroCreado = xls_txt_completo()
        Else
            ' Comprobamos que se haya seleccionado alguna columna
            If columnasMarcadas.Length = 0 Then
                ' The dialog stays open so the user can mark a column and try again.
                Dim m As New MsgBoxError("No hay ninguna columna seleccionada.")
                Me.Cursor = Cursors.Default
                m.ShowDialog()
                Exit Sub
            End If

            ' LLamamos al proceso de selección de columnas
            FicheroCreado = xls_txt()
        End If

        Me.Cursor = Cursors.Default

        ' Nothing means a step stopped early (failed header detection or a rewrite error). The
        ' dialog stays open and varios.RutaXls is left unchanged.
        If FicheroCreado Is Nothing Then Exit Sub

        ' On success varios.RutaXls is replaced by the path of the generated .txt file.
        varios.RutaXls = FicheroCreado
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancelar_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancelar.Click

        ' varios.RutaXls is left untouched; only the Aceptar path sets OK.
        Me.DialogResult = Windows.Forms.DialogResult.None
        Me.Close()

    End Sub

    Function xls_txt() As String

        ' ******************************************************************
        ' Funcion: xls_txt
        ' Descripción: transforma un fichero xls a txt.
        ' ******************************************************************

        ' Declaramos las variables objeto necesarias para la apertura del libro.
        Dim objAppc As Object
        Dim objLibros As Object
        Dim objBook As Object
        Dim objSheet As Object
        Dim objBooktemp As Object
        Dim objSheettemp As Object
        Dim vColumnas() As String
        Dim colleft As String
        Dim i As Integer
        Dim texto As String
        Dim FilaInicio As Integer
        Dim reg As reg_ex
        Dim Nombre_txt As String

        ' Creamos el objeto application Excel y lo iniciamos
        objAppc = CreateObject("Excel.Application")
        objLibros = objAppc.Workbooks
        objBook = objLibros.Open(varios.RutaXls)

        objSheet = objBook.Worksheets(1)
        objBooktemp = objAppc.Workbooks.Add()
        objSheettemp = objBooktemp.Worksheets(1)
        ' The same trailing ";" rule applies here: "B;D;" splits into "B", "D" and "", hence the
        ' Length - 2 bound in the compact loop.
        vColumnas = columnasMarcadas.Split(";")

        ' Recorremos las columnas marcadas
        If radioMantener.Checked Then

            ' Recorremos desde la última columna que hemos leído del 1
            ' hasta la última columna datos en que terminaba la hoja origen
            ' (para no coger celdas vacías).
            For i = 65 To Asc(UltimaColumna)

                ' Convertimos el valor de i en una letra.
                If i <= 90 Then
                    colleft = Chr(i)
                Else
                    ' Codes above 90 stand for two-letter columns. For example, i = 91 gives "A" &
                    ' Chr(65) = "AA", matching how UltimaColumna encodes column 27.
                    colleft = "A" & Chr(i - 26)
                End If

                ' Miramos si esta letra obtenida corresponde con una de las columnas marcadas
                Dim vdatos() As String
                vdatos = columnasMarcadas.Split(";")
                Dim encontrado As Boolean = False

                ' columnasMarcadas always ends in ";", e.g. "B;D;". Split therefore leaves an
                ' empty last element, which the loop skips by stopping at Length - 2.
                For jj As Integer = 0 To vdatos.Length - 2
                    If vdatos(jj) = colleft Then
                        encontrado = True
                        Exit For
                    End If
                Next

                If encontrado Then

                    ' Copiamos los datos a una hoja nueva y luego pegamos en el fichero tmp.
                    objSheet.Columns(colleft & ":" & colleft).EntireColumn.Copy

                    ' In this mode each marked column lands under its own letter in the temporary
                    ' sheet, so unmarked columns stay empty and the original positions are kept.
                    colleft = colleft & ":" & colleft
                    objSheettemp.Columns(colleft).Select()
                    objSheettemp.Paste()

                    ' Borramos el portapapeles
                    Clipboard.Clear()
                End If
            Next

        Else

            ' Recorremos las columnas marcadas
            For i = 0 To vColumnas.Length - 2

                ' Copiamos los datos a una hoja nueva y luego pegamos en el fichero tmp.
                objSheet.Columns(vColumnas(i) & ":" & vColumnas(i)).EntireColumn.Copy

                ' Compact mode packs the marked columns from A onwards in the order they were
                ' checked. For example, "D;B;" copies D to A and B to B.
                colleft = Chr(i + 65) & ":" & Chr(i + 65)
                objSheettemp.Columns(colleft).Select()
                objSheettemp.Paste()

                ' Borramos el portapapeles
                Clipboard.Clear()

            Next

        End If

        ' The source is closed unsaved once its columns are copied. All later deletions and
        ' rewrites happen on the temporary workbook only.
        objBook.Close(False)

        ' Buscamos la primera fila con datos y la borramos
        reg = New reg_ex

        ' Analizamos si se han especificado fila de inicio en las cabeceras(suele ser la 1ª)
        ' (en ese caso eliminamos el resto de filas desde la fila 1 hasta curFila-1 y
        ' dejamos la fila seleccionada como primera a analizar)
        FilaInicio = 1
        If OptCabeSi.Checked Then

            ' Hay cabeceras y se ha especificado el # de fila
            ' en que empiezan los datos
            FilaInicio = CInt(numFilaInicio.Value)
            ' Worked: a start row of 4 deletes rows 1:3, so the first data row becomes row 1.
            If FilaInicio > 1 Then objSheettemp.Rows("1:" & (FilaInicio - 1)).Delete()

        ElseIf optAuto.Checked Then
            Dim lc As String
            ' Detectar automáticamente si hay cabeceras:
            ' Cogemos el primer campo de textoy nos fijamos si corresponde
            ' con un formato numérico. De ser así, no hay cabeceras y forzamos
            ' una en la primera fila sin borrar nada.
            lc = objSheettemp.Cells(1, If(radioMantener.Checked, vColumnas(0), "A")).Value()

            ' If row 1 already holds one of the three code patterns, there is no header and
            ' nothing is deleted.
            If (reg.MatchRegex(lc, "[0-9]{23}") Or reg.MatchRegex(lc, "[0-9]{15}") Or reg.MatchRegex(lc, "A[0-9]{22}")) Then
                ' No hay cabecera
            Else
                ' En la fila 1 no hay nada numérico. Comprobamos la fila 2
                lc = objSheettemp.Cells(2, If(radioMantener.Checked, vColumnas(0), "A")).Value()
                ' Only one header row is detected: when row 2 holds a code, row 1 alone is
                ' removed.
                If (reg.MatchRegex(lc, "[0-9]{23}") Or reg.MatchRegex(lc, "[0-9]{15}") Or reg.MatchRegex(lc, "A[0-9]{22}")) Then
                    ' El valor de la segunda línea sí es numérico. Borramos la primera.
                    FilaInicio = 2
                    objSheettemp.Rows("1:" & (FilaInicio - 1)).Delete()
                Else
                    ' En la segunda tampoco hay datos 
                    ' se forzar el uso de cabeceras y obligamos al usuario
                    ' a indicar la fila de inicio de datos.
                    objBooktemp.close(False)
                    objAppc.Quit()

                    ' Realizamos los cambios en la pantalla
                    OptCabeSi.Checked = True
                    optAuto.Enabled = False
                    ' OptCabeSi.Checked fires OptCabeSi_CheckedChanged, which resets numFilaInicio
                    ' to 1, so the proposed start row of 2 has to be set after it.
                    numFilaInicio.Value = 2
                    numFilaInicio.Enabled = True

                    ' Nothing keeps the dialog open in cmdAceptar with the header choice switched
                    ' to manual, so the user confirms the start row and presses Aceptar again.
                    Return Nothing
                End If
            End If
        End If

        ' Localizamos el primer valor de la columna A (la correspondiente al 1er fichero del logotipo
        ' Según el tipo de formato del fichero (A000000000000000000000, A000000000000000 00000000000)
        texto = objSheettemp.Cells(1, "A").Value()
        If (reg.MatchRegex(texto, "A[0-9]{22}")) Then

            ' Si la celda contiene un codigo de fichero, la modificamos para eliminar la A
            ' Muchos lectores son capaces de procesar los números que empiezan por 0 sin el apostrofe,
            ' pero con el apóstrofe ya no tiene ninguna duda de que el valor es una cadena, por lo cual solo
            ' en esta primera celda A1 lo ponemos, porque en el resto de filas, ya lo ha entendido como un numero.
            i = 1
            Try
                Do
                    ' Aquí, por instruccion de la analista orgánica, recalculamos el
                    ' valor del primer fichero del año a 1, para que sirva de ejemplo. Si no podía salir un 11 o un 12
                    ' si se hacen envios por cada mes.
                    objSheettemp.Cells(i, "a").value() = objSheettemp.Cells(i, "a").value().ToString().Replace("A", "'1")
                    i += 1
                Loop Until objSheettemp.Cells(i, "a").Value() Is Nothing
            Catch ex As Exception
                MsgBox("Se ha producido un error en la adaptación al formato del lector.", MsgBoxStyle.Critical, "ERROR")
                Return Nothing
            End Try
        End If

        ' Generamos el fichero txt.tmp
        Nombre_txt = varios.RutaXls.Substring(0, varios.RutaXls.LastIndexOf(".")) & ".txt.tmp"
        objBooktemp.SaveAs(Nombre_txt, 24)
        objBooktemp.close(False)
        objAppc.Quit()

        ' Pasamos un proceso adicional para eliminar la última columna de cada registro añadiendole
        ' el último punto y coma.
        Dim objStream As System.IO.StreamReader
        Dim objStreamW As System.IO.StreamWriter
        objStream = New System.IO.StreamReader(Nombre_txt)
        objStreamW = New System.IO.StreamWriter(Nombre_txt.Replace(".tmp", ""))

        ' Every record gets exactly one extra ";" at its end, e.g. "x;y" becomes "x;y;".
        Do Until objStream.EndOfStream = True
            objStreamW.WriteLine(objStream.ReadLine() & ";")
        Loop

        objStream.Close()
        objStreamW.Close()

        ' Borramos el fichero tmp
        System.IO.File.Delete(Nombre_txt)

        Return Nombre_txt.Replace(".tmp", "")

    End Function

    Private Sub txtColumnas_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)

        ' ******************************************************************
        ' Funcion: txtColumnas_KeyPress
        ' Descripción: controla la entrada de caracteres.
        ' ******************************************************************

        If Char.IsLetter(e.KeyChar) Then
            e.KeyChar = Char.ToUpper(e.KeyChar)
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If CStr(e.KeyChar) <> "," Then e.KeyChar = ""
        Else
            If Asc(e.KeyChar) <> 8 Then
                e.KeyChar = ""
            End If
        End If
    End Sub

    Private Function xls_txt_completo() As String

        ' ******************************************************************
        ' Funcion: xls_txt_completo
        ' Descripción: transforma un fichero xls a txt en distribución
        ' completa.
        ' ******************************************************************

        Dim objAppc As Object
        Dim objLibros As Object
        Dim objBook As Object
        Dim objSheet As Object
        Dim FilaInicio As Integer
        Dim reg As reg_ex
        Dim result As String

        ' Creamos el objeto application Excel y lo iniciamos
        objAppc = CreateObject("Excel.Application")
        objLibros = objAppc.Workbooks
        objBook = objLibros.Open(varios.RutaXls)
        objSheet = objBook.Worksheets(1)

        ' Analizamos si se han especificado fila de inicio en las cabeceras(suele ser la 1ª)
        ' (en ese caso eliminamos el resto de filas y dejamos la fila seleccionada como primera)
        FilaInicio = 1
        reg = New reg_ex
        If OptCabeSi.Checked Then

            ' Hay cabeceras y se ha especificado el # de fila
            ' en que empiezan los datos
            FilaInicio = CInt(numFilaInicio.Value)
            If FilaInicio > 1 Then objSheet.Rows("1:" & (FilaInicio - 1)).Delete()

        ElseIf optAuto.Checked Then
            Dim lc As String
            ' Detectar automáticamente si hay cabeceras:
            ' (en ese caso eliminamos el resto de filas desde la 1 hasta curFila-1 y dejamos la curFila)
            ' Cogemos el primer campo de texto y nos fijamos si corresponde
            ' con un formato numérico. De ser así, no hay cabeceras y forzamos
            ' una en la primera fila sin borrar nada.
            lc = objSheet.Cells(1, "A").Value()

            If (reg.MatchRegex(lc, "[0-9]{23}") Or reg.MatchRegex(lc, "[0-9]{15}") Or reg.MatchRegex(lc, "A[0-9]{22}")) Then
                ' No hay cabecera
            Else
                ' En la fila 1 no hay nada numérico. Comprobamos la fila 2
                lc = objSheet.Cells(2, "A").Value()
                If (reg.MatchRegex(lc, "[0-9]{23}") Or reg.MatchRegex(lc, "[0-9]{15}") Or reg.MatchRegex(lc, "A[0-9]{22}")) Then
                    ' El valor de la segunda línea sí es numérico. Borramos la primera.
                    FilaInicio = 2
                    objSheet.Rows("1:" & (FilaInicio - 1)).Delete()
                Else
                    ' En la segunda tampoco hay datos 
                    ' se forza el uso de cabeceras y obligamos al usuario
                    ' a indicar la fila de inicio de datos.
                    objBook.close(False)
                    objAppc.Quit()

                    ' Realizamos los cambios en la pantalla
                    OptCabeSi.Checked = True
                    optAuto.Enabled = False
                    ' As in xls_txt, this is set after OptCabeSi is checked, because that handler
                    ' resets the value to 1.
                    numFilaInicio.Value = 2
                    numFilaInicio.Enabled = True

                    Return Nothing
                End If
            End If
        End If

        ' Localizamos el primer valor de la columna A (la correspondiente al 1er fichero del logotipo
        ' Según el tipo de formato del fichero (A000000000000000000000, A000000000000000 00000000000)
        result = objSheet.Cells(1, "A").Value()
        If (reg.MatchRegex(result, "A[0-9]{22}")) Then

            ' Si la celda contiene un codigo de fichero, la modificamos para eliminar la A
            ' Muchos lectores son capaces de procesar los números que empiezan por 0 sin el apostrofe,
            ' pero con el apóstrofe ya no tiene ninguna duda de que el valor es una cadena, por lo cual solo
            ' en esta primera celda A1 lo ponemos, porque en el resto de filas, ya lo ha entendido como un numero.
            Dim i As Integer = 1
            Try
                ' Here the test runs before each row, so the loop stops at the first empty cell in
                ' column A and nothing further down is rewritten.
                Do Until objSheet.Cells(i, "a").Value() Is Nothing
                    ' Aquí, por instruccion de la analista orgánica, recalculamos el
                    ' valor del primer fichero del año a 1, para que sirva de ejemplo. Si no podía salir un 11 o un 12
                    ' si se hacen envios por cada mes.
                    objSheet.Cells(i, "a") = objSheet.Cells(i, "a").value().ToString().Replace("A", "'1")
                    i += 1
                Loop
            Catch ex As Exception
                MsgBox("Se ha producido un error en la adaptación al formato del lector.", MsgBoxStyle.Critical, "ERROR")
                Return Nothing
            End Try
        End If

        ' Generamos el fichero txt.tmp
        objSheet.SaveAs(Strings.Replace(varios.RutaXls, ".xls", ".txt.tmp", Compare:=CompareMethod.Text), 24)
        ' The row deletions and code rewrites reach only the .txt.tmp file through SaveAs.
        ' close(False) then discards them, so the source workbook on disk is left as it was.
        objBook.close(False)
        objAppc.Quit()

        ' Añadimos el último punto y coma a cada registro
        Dim objStream As System.IO.StreamReader
        Dim objStreamW As System.IO.StreamWriter
        objStream = New System.IO.StreamReader(Strings.Replace(varios.RutaXls, ".xls", ".txt.tmp", Compare:=CompareMethod.Text))
        objStreamW = New System.IO.StreamWriter(Strings.Replace(varios.RutaXls, ".xls", ".txt", Compare:=CompareMethod.Text))

        Do Until objStream.EndOfStream = True
            objStreamW.WriteLine(objStream.ReadLine() & ";")
        Loop

        objStream.Close()
        objStreamW.Close()

        ' Borramos el fichero tmp
        System.IO.File.Delete(Strings.Replace(varios.RutaXls, ".xls", ".txt.tmp", Compare:=CompareMethod.Text))

        Return Strings.Replace(varios.RutaXls, ".xls", ".txt", Compare:=CompareMethod.Text)

    End Function

    Private Sub optCompleto_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optCompleto.CheckedChanged

        txtPrevisualizacion.Text = ""

        If optCompleto.Checked = False Then
            CajaOpciones.Enabled = True
        Else
            CajaOpciones.Enabled = False
            For Each c As Control In GradientPanelXP1.Controls
                If c.Name.ToUpper.StartsWith("CHK") Then CType(c, CheckBox).Checked = False
            Next
            ' Unchecking the boxes runs RecogerCheck, which first checks optColumnas. This line
            ' makes sure optCompleto is still selected once the loop ends.
            optCompleto.Checked = True
        End If
    End Sub

    Private Sub optColumnas_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optColumnas.CheckedChanged
        If optColumnas.Checked = True Then
            CajaOpciones.Enabled = True
        Else
            CajaOpciones.Enabled = False
        End If
    End Sub

    Private Sub OptCabeSi_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles OptCabeSi.CheckedChanged
        If OptCabeSi.Checked = True Then
            numFilaInicio.Enabled = True
            ' In both branches the start row returns to 1, so a value from an earlier choice never
            ' carries over.
            numFilaInicio.Value = 1
        Else
            numFilaInicio.Enabled = False
            numFilaInicio.Value = 1
        End If
    End Sub

    Private Sub AnalizarFichero()
        ' **************************************************
        ' Funcion: AnalizarFichero
        ' Descripción: crea las casillas de verificación para marcar
        ' durante la selección de los datos.
        ' Lee y carga la primera linea para tener luego como referencia.
        ' **************************************************

        Dim valor As Object = New Object
        Dim i As Integer
        Dim objAppc As Object
        Dim objLibros As Object
        Dim objBook As Object
        Dim objSheet As Object

        ' Abrimos el fichero y creamos el objeto activesheet

        objAppc = CreateObject("Excel.Application")
        objLibros = objAppc.Workbooks
        objBook = objLibros.Open(varios.RutaXls)
        objSheet = objBook.Worksheets(1)

        ' Localizamos cuál es la última columna con datos
        UltimaColumna = Chr(CInt(64 + objSheet.Range("A1").SpecialCells(11).column))

        ' Inicializamos la primera línea de datos
        For i = 65 To Asc(Me.UltimaColumna)
            valor = CStr(objSheet.Cells(2, i).Value())
            PrimeraLinea.Add(valor)
        Next

        objAppc.Quit()
        objSheet = Nothing
        objBook = Nothing
        objAppc = Nothing


        ' Hacemos un bucle para recorrer todas las columnas con datos para incluir
        ' una casilla de verificación
        ' Empezamos por el 66 porque el 65 ó A ya la tenemos incluida en el formulario
        ' Además, controlamos el alto y el ancho para ir ordenando las casillas.
        Dim alto As Integer = 0
        Dim Ancho As Integer = 0
        Dim cont As Integer = 1
        ' Worked positions: the first row holds ChkA plus B to H, since cont starts at 1 and
        ' reaches 8 on H. After each wrap, Ancho of -52 cancels the 45 width plus the 7 gap, so
        ' the next box lines up under ChkA. Each later row holds 8 boxes.
        For i = 66 To Asc(UltimaColumna)
            Dim chk As New CheckBox
            Dim columna As String

            If i <= 90 Then
                columna = Chr(i)
            Else
                ' Same mapping as in xls_txt: 91 becomes "AA", so each box name and text uses the
                ' real column letters.
                columna = "A" & Chr(i - 26)
            End If

            ' The name must be "Chk" plus the column letter. RecogerCheck strips "Chk" to get the
            ' letter, and optCompleto_CheckedChanged finds the boxes by this prefix.
            chk.Name = "Chk" & columna
            chk.Width = ChkA.Width
            chk.Height = ChkA.Height
            chk.Top = ChkA.Top + alto
            chk.Left = ChkA.Left + ChkA.Width + Ancho + 7
            chk.BackColor = Color.Transparent

            Ancho += 52
            chk.Text = columna

            AddHandler chk.CheckedChanged, AddressOf RecogerCheck

            Me.Controls.Add(chk)
            ' A control has only one parent, so this second Add moves the box into the panel,
            ' where optCompleto_CheckedChanged looks for it.
            GradientPanelXP1.Controls.Add(chk)
            chk.Visible = True

            cont += 1
            If cont Mod 8 = 0 Then
                BajarTodo()
                alto = alto + 20
                Ancho = -52
                cont = 0
            End If
        Next

    End Sub

    Private Sub RecogerCheck(sender As Object, e As System.EventArgs) Handles ChkA.CheckedChanged

        ' ******************************************************************
        ' Funcion: RecogerCheck
        ' Descripción: Recoge si cada check está marcado o no
        ' ******************************************************************

        Dim nom As String = sender.name.ToString.Replace("Chk", "")

        ' Checking or clearing any column box moves the choice to column mode, which also enables
        ' CajaOpciones.
        If optColumnas.Checked = False Then
            optColumnas.Checked = True
        End If

        If sender.checked Then
            ' Marcar casillas de las columnas marcadas
            columnasMarcadas &= nom & ";"
        Else
            ' Removing "nom;" keeps the trailing ";" format. An empty list sends the dialog back
            ' to whole-file mode.
            columnasMarcadas = (";" & columnasMarcadas).Replace(";" & nom & ";", ";").Substring(1)
            If columnasMarcadas.Length = 0 Then
                optCompleto.Checked = True
            End If
        End If

        ' Pintamos la previsualización
        Previsualizacion()

    End Sub

    Public Sub New(ByVal _rutaOrigen As String)

        RutaOrigen = _rutaOrigen
        varios.RutaXls = _rutaOrigen

        ' Necesario para el Diseñador de Windows Forms
        InitializeComponent()

    End Sub

    '*******************************************************************
    ' Funcion: Previsualizacion
    ' Descripción: Mostramos una linea de previsualización de como
    ' quedaría despues de procesarlo.
    ' ******************************************************************
    Private Sub Previsualizacion()

        Dim colleft As String
        Dim i As Integer

        Try
            ' Limpiamos la caja de previsualización para evitar repeticiones
            txtPrevisualizacion.Text = ""

            ' Separamos el array de columnas para ver solo las que nos interesan
            Dim vColumnas() As String

            ' Worked: with UltimaColumna "D" and "B;D;" marked, this mode previews
            ' ";Col_B;;Col_D;" and the compact mode previews "Col_B;Col_D;".
            If radioMantener.Checked Then

                ' Recorremos desde la última columna que hemos leído del 1
                ' hasta la última columna datos en que terminaba la hoja origen
                ' (para no coger celdas vacías).
                For i = 65 To Asc(Me.UltimaColumna)

                    ' Convertimos el valor de i en una letra.
                    If i <= 90 Then
                        colleft = Chr(i)
                    Else
                        colleft = "A" & Chr(i - 26)
                    End If

                    ' Miramos si esta letra obtenida corresponde con una de las columnas marcadas
                    vColumnas = columnasMarcadas.Split(";")
                    Dim encontrado As Boolean = False
                    For ii As Integer = 0 To vColumnas.Length - 2
                        If vColumnas(ii) = colleft Then
                            encontrado = True
                            Exit For
                        End If
                    Next

                    If encontrado Then
                        txtPrevisualizacion.Text += "Col_" & colleft & ";"
                    Else
                        txtPrevisualizacion.Text += ";"
                    End If
                Next

            ElseIf radioMantener.Checked = False Then

                ' Recorremos desde la última columna que hemos leído del 1
                ' hasta la última columna datos en que terminaba la hoja origen
                ' (para no coger celdas vacías).
                For i = 65 To Asc(Me.UltimaColumna)

                    ' Convertimos el valor de i en una letra.
                    If i <= 90 Then
                        colleft = Chr(i)
                    Else
                        colleft = "A" & Chr(i - 26)
                    End If

                    ' Miramos si esta letra obtenida corresponde con una de las columnas marcadas
                    vColumnas = columnasMarcadas.Split(";")
                    Dim encontrado As Boolean = False
                    For ii As Integer = 0 To vColumnas.Length - 2
                        If vColumnas(ii) = colleft Then
                            encontrado = True
                            Exit For
                        End If
                    Next

                    If encontrado Then
                        txtPrevisualizacion.Text += "Col_" & colleft & ";"
                    End If
                Next

            End If
        Catch ex As Exception
            ' Si se produce alguna inconsistencia durante la previsualización, no
            ' tenemos que hacer nada, solo continuar.
        End Try
    End Sub

    ''' <summary>
    ''' Checking radioNo unchecks radioMantener, so this one handler refreshes the preview for both
    ''' choices.
    ''' </summary>
    Private Sub radioMantener_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles radioMantener.CheckedChanged
        Previsualizacion()
    End Sub

    Private Sub txtPrevisualizacion_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrevisualizacion.KeyPress
        ' Discards every typed key so the preview cannot be edited from the keyboard.
        e.KeyChar = ""
    End Sub

    Private Sub CentrarEnPantalla()

        ' ******************************************************************
        ' Funcion: CentrarEnPantalla
        ' Descripción: Centra el formulario en la pantalla.
        '******************************************************************
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2

    End Sub


End Class
