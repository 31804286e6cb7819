' Implements a modal WinForms picker that lets the user drill from a menu category to a
' subcategory and then to a dish, and hands back the chosen dish's button caption in ReturnValue.
' On load it hides the fixed button sets (8 category, 6 subcategory, 10 dish), wires their clicks
' by name prefix and fills the category buttons from r_clasificacion, filtered by the
' R_MOSTRARTODO entry of MyParameters. Each click reloads the next level's DataTable with a query
' on the chosen captions and repaints that level's buttons. The arrow buttons shift a per-level
' offset (var, varSub, varPlat) that maps buttons to rows. Accept requires a dish and Cancel
' returns an empty string, while messages go through a database-stored script run by
' EjecutaNetScript and errors are appended to a daily log file under AppPath.
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports SQLCloudV24 

Public Class MainClass
  ''' <summary>
  ''' ConnectionString, AppPath and MyParameters are read in the Load handler, so the caller must
  ''' set them before Main; scriptsConnectionString is the database that EjecutaNetScript reads its
  ''' scripts from.
  ''' </summary>
  Public ConnectionString As String = ""
  Public sql As New SQLServerTools
  Public sq As New SQLCloud
  Public gf As New SQLCloudV24.GlobalFunctions
  Public scriptsConnectionString As String
  Public AppPath As String = ""
  Public Uid As String = ""
  Public Estacion As String = ""
  Public MyParameters As String = ""
  ''' <summary>
  ''' Holds the selected dish caption after Accept, or "" after Cancel; read it once Main returns,
  ''' since ShowDialog blocks until the form closes.
  ''' </summary>
  Public ReturnValue As String = ""
  
  Public Image As Image
  Public Color As Color
  Public nColor1 As Color
  Public nColor2 As Color
  Public nColor3 As Color
  Public nColor4 As Color
  Public nColor5 As Color
  Public nColor6 As Color
  
  Public dtClasificacion As DataTable
  Public dtSubClasificacion As DataTable
  Public dtPlatillos As DataTable
  
  ''' <summary>
  ''' Filled by splitting the dish caption on ":", so element 0 holds the zero-padded id with a
  ''' trailing space, e.g. "000012 " from "000012 : description".
  ''' </summary>
  Public idPlatillo() As String
  ''' <summary>
  ''' Alternation flag shared by all three button sets: each visible button flips it, so the first
  ''' colour of a freshly filled list depends on how many buttons the previous fill coloured.
  ''' </summary>
  Public nCambio As Integer = 0
  ''' <summary>
  ''' Row offsets for each button set: button zz shows row zz minus the offset, so the fill routines
  ''' reset them to 1 and the arrows move them by one.
  ''' </summary>
  Public var As Integer = 0
  Public varSub As Integer = 0
  Public varPlat As Integer = 0
  ''' <summary>
  ''' Pads the integer dish id to six digits, e.g. 12 becomes "000012"; the ".##" part adds nothing
  ''' for whole numbers.
  ''' </summary>
  Public fmt As String = "000000.##"
  
  Public Sub Main()
    
    InitializeComponent()
    ' Opens modally, so Main returns only after Accept or Cancel closes the form.
    Me.ShowDialog()
  End Sub ' Main
  
  Private Sub Form8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim ctl As Object
    Me.Text = "Menu"
    
    sql.SetConnection(ConnectionString)
    
    Try
      dtClasificacion = Nothing
      
      ' Start with every button hidden; the fill routines show only those that get a row.
      For zz As Integer = 1 To 8
        Me.Controls("btnClasificacion" & zz).Visible = False
      Next
      For zz As Integer = 1 To 6
        Me.Controls("btnSubClasif" & zz).Visible = False
      Next
      For zz As Integer = 1 To 10
        Me.Controls("btnPlatillo" & zz).Visible = False
      Next
                
      ' Handlers are attached by name prefix instead of Handles clauses, so each button set shares
      ' one click routine that passes its caption and level on.
      For Each ctl In Me.Controls
        If TypeOf ctl Is Button Then
          Dim btn As Button = CType(ctl, Button)
          
          If btn.Name.StartsWith("btnClasificacion") Then
            AddHandler btn.Click, AddressOf Boton_Click
          End If
          If btn.Name.StartsWith("btnSubClasif") Then
            AddHandler btn.Click, AddressOf Boton2_Click
          End If
          If btn.Name.StartsWith("btnPlatillo") Then
            AddHandler btn.Click, AddressOf Boton3_Click
          End If
                    
        End If
      Next
      
      ' A missing image file makes FromFile throw, and the Catch then skips the rest of the setup,
      ' including the category query and fill.
      btnArriba.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
      btnArriba.Text = ""
      btnAbajo.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
      btnAbajo.Text = ""
      btnProductoArriba.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
      btnProductoArriba.Text = ""
      btnProductoAbajo.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
      btnProductoAbajo.Text = ""
      btnLeft.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
      btnLeft.Text = ""
      btnRigth.Image = System.Drawing.Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
      btnRigth.Text = ""
      
      btnCancelar.BackColor = Color.FromArgb(205,97,85)
      btnCancelar.ForeColor = Color.FromArgb(251,251,251)
      btnAceptar.BackColor = Color.FromArgb(0,177,105)
      btnAceptar.ForeColor = Color.FromArgb(251,251,251)
      nColor1 = Color.FromArgb(200,255,200)
      nColor2 = Color.FromArgb(200,200,255)
      nColor3 = Color.FromArgb(255,255,200)
      nColor4 = Color.FromArgb(200,255,255)
      nColor5 = Color.FromArgb(255,200,150)
      nColor6 = Color.FromArgb(150,200,255)
      
      Dim cMostrarTodo As String
      
      ' Only the exact uppercase value "SI" lists every category; any other or absent value keeps
      ' the incluirencarta = 1 filter.
      cMostrarTodo = ObtieneParametro("R_MOSTRARTODO")
      If cMostrarTodo = "SI" Then
        dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion ORDER BY clasificacion")
      Else
        dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion WHERE incluirencarta = 1 ORDER BY clasificacion")
      End If  
                        
      dtSubClasificacion = Nothing
      txtClasificacion.Enabled = False
      txtSubClasificacion.Enabled = False
      txtPlatillo.Enabled = False
      
      
      For zz As Integer = 1 To 8
        Me.Controls("btnClasificacion" & zz).Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
      Next

      ' An empty step resets the category offset to 1, so buttons 1 to 8 show rows 0 to 7.
      llenaBotones("")
      
    Catch ex As Exception
      logErrorFile("Error Form: " & ex.ToString())
    End Try
    
  End Sub 
  
  Private Sub Boton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim boton As Button = CType(sender, Button)
    llenartxtClasi( boton.Text, "Clasi" )
  End Sub
  
  Private Sub Boton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim boton As Button = CType(sender, Button)
    llenartxtClasi( boton.Text, "Sub" )
  End Sub
  
  Private Sub Boton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim boton As Button = CType(sender, Button)
    llenartxtClasi( boton.Text, "Plat" )
  End Sub
  
  ''' <summary>
  ''' Handles a click at the level given by Type. Picking a category clears the subcategory and dish
  ''' state and loads that category's subcategories. Picking a subcategory clears the dish and loads
  ''' the dishes matching both captions, and picking a dish only records it. Captions become query
  ''' values with single quotes doubled, so button text must equal the stored column value.
  ''' </summary>
  Public Sub llenartxtClasi( controlCaption As String, Type As String )
    
    If Type = "Clasi" Then
      Dim RowClasi As System.Data.DataTable
      RowClasi = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "'", ConnectionString) 
      txtClasificacion.Text = controlCaption
      txtSubClasificacion.Text = ""
      For zz As Integer = 1 To 6
        Me.Controls("btnSubClasif" & zz).Visible = False
      Next
      For zz As Integer = 1 To 10
        Me.Controls("btnPlatillo" & zz).Visible = False
      Next
      txtPlatillo.Text = ""
      
      dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "' ORDER BY clasificacion", ConnectionString)
      llenaBotonesSubClasif("")
    ElseIf Type = "Sub" Then 
      txtSubClasificacion.Text = controlCaption
      For zz As Integer = 1 To 10
        Me.Controls("btnPlatillo" & zz).Visible = False
      Next
      txtPlatillo.Text = ""
      
      ' Uses the textbox contents rather than the parameter, so the category caption stored by the
      ' earlier click is combined with this subcategory.
      dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" & Replace(txtClasificacion.Text, "'", "''") & "' AND subclasificacion = '" & Replace(txtSubClasificacion.Text, "'", "''") & "' ORDER BY clasificacion", ConnectionString)
      llenaBotonesPlatillos("")
    ElseIf Type = "Plat" Then
      txtPlatillo.Text = controlCaption
      idPlatillo = Split( controlCaption, ":" )
    End If 
    
  End Sub
  
  Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
    finalizaOperacion()
  End Sub
  
  Private Sub finalizaOperacion()
    ' With no dish chosen the form stays open after the message; otherwise the full caption, id
    ' and description together, becomes ReturnValue.
    If txtPlatillo.Text = "" Then
      MyMessage( "Es necesario que indique el platillo" )
    Else
      ReturnValue = txtPlatillo.Text
      Me.Close()
    End If
  End Sub
  
  Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
    ReturnValue = ""
    Me.Close()
  End Sub
  
  Private Sub btnArriba_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArriba.Click
    llenaBotones("up")
  End Sub
  
  Private Sub btnAbajo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbajo.Click
    llenaBotones("down")
  End Sub
  
  Private Sub btnLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeft.Click
    
    ' Subcategory paging only has rows after a category click has filled dtSubClasificacion; this
    ' guard stops the call before that.
    If txtClasificacion.Text = "" Then
      MyMessage("Es necesario que indique la clasificación del menú")
      Return
    End If
    llenaBotonesSubClasif("left")
    
  End Sub
  
  Private Sub btnRigth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRigth.Click
    
    If txtClasificacion.Text = "" Then
      MyMessage("Es necesario que indique la clasificación del menú")
      Return
    End If
    
    llenaBotonesSubClasif("rigth")
  End Sub
  
  Private Sub btnProductoArriba_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProductoArriba.Click
    
    If txtClasificacion.Text = "" Then
      MyMessage("Es necesario que indique la clasificación del menú")
      Return
    End If 
    
    llenaBotonesPlatillos("up")
    
  End Sub
  
  Private Sub btnProductoAbajo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProductoAbajo.Click
    
    If txtClasificacion.Text = "" Then
      MyMessage("Es necesario que indique la clasificación del menú")
      Return
    End If 
    
    llenaBotonesPlatillos("down")
    
  End Sub
  
  ''' <summary>
  ''' Maps button zz to row zz - var and hides buttons whose row falls outside the table. With var =
  ''' 1, buttons 1..8 show rows 0..7; "up" makes var 2, so button 1 is hidden and button 2 shows row
  ''' 0; "down" makes var 0, so button 1 shows row 1. The offset has no bounds, so repeated presses
  ''' can hide every button.
  ''' </summary>
  Private Sub llenaBotones(steps As String)
        
    Dim ptr As Integer
    
    Try
      
      ' An empty table leaves the buttons as they are and the offset unchanged.
      If dtClasificacion.Rows.Count = 0 Then Return
      
      If steps = "" Then
        var = 1
      End If
      If steps = "up" Then
        var = var + 1
      End If
      If steps = "down" Then
        var = var - 1
      End If
      
      
      For zz As Integer = 1 To 8
        
        ptr = zz - var
        If ptr < dtClasificacion.Rows.Count And ptr >= 0 Then
          If nCambio = 0 Then
            Me.Controls("btnClasificacion" & zz).BackColor = nColor1
            nCambio = 1
          Else
            Me.Controls("btnClasificacion" & zz).BackColor = nColor2
            nCambio = 0
          End If
          Me.Controls("btnClasificacion" & zz).Text = dtClasificacion.Rows(zz - var)("clasificacion")
          Me.Controls("btnClasificacion" & zz).Visible = True
        Else
          Me.Controls("btnClasificacion" & zz).Visible = False
        End If  
      Next
    Catch ex As Exception
      logErrorFile("Error: " & ex.ToString())
    End Try
  End Sub
  
  ''' <summary>
  ''' Same row mapping as llenaBotones over ten buttons using varPlat; each caption is the padded
  ''' id, " : " and descripcion1, which llenartxtClasi later splits on ":".
  ''' </summary>
  Public Sub llenaBotonesPlatillos(steps As String)
        
    Dim ptr As Integer
    Dim id As Integer
    
    Try
      
      ' dtPlatillos is Nothing until a subcategory is picked, so the dish arrows throw here before
      ' that. The Catch below writes any error from this routine to the log file.
      If dtPlatillos.Rows.Count = 0 Then Return
      
      If steps = "" Then
        varPlat = 1
      End If
      If steps = "up" Then
        varPlat = varPlat + 1
      End If
      If steps = "down" Then
        varPlat = varPlat - 1
      End If
      
      ptr = 0
      id = 0
      For zz As Integer = 1 To 10
        
        ptr = zz - varPlat
        If ptr < dtPlatillos.Rows.Count And ptr >= 0 Then
          If nCambio = 0 Then
            Me.Controls("btnPlatillo" & zz).BackColor = nColor1
            nCambio = 1
          Else
            Me.Controls("btnPlatillo" & zz).BackColor = nColor2
            nCambio = 0
          End If
          ' The id column is converted to Integer here; a value that does not convert throws, the
          ' Catch logs it, and the later buttons keep their previous state.
          id = dtPlatillos.Rows(zz - varPlat)("id")
          Me.Controls("btnPlatillo" & zz).Text = "" & id.ToString(fmt) & " : " & dtPlatillos.Rows(zz - varPlat)("descripcion1")
          Me.Controls("btnPlatillo" & zz).Visible = True
        Else
          Me.Controls("btnPlatillo" & zz).Visible = False
        End If  
      Next
    Catch ex As Exception
      logErrorFile("Error: " & ex.ToString())
    End Try
  End Sub
  
  
  ''' <summary>
  ''' Six-button version of the same mapping using varSub; "left" raises the offset and "rigth"
  ''' lowers it, matching the strings passed by the arrow handlers.
  ''' </summary>
  Public Sub llenaBotonesSubClasif(steps As String)
        
    Dim ptr As Integer
    
    Try
      
      If dtSubClasificacion.Rows.Count = 0 Then Return
      
      If steps = "" Then
        varSub = 1
      End If
      If steps = "left" Then
        varSub = varSub + 1
      End If
      If steps = "rigth" Then
        varSub = varSub - 1
      End If
      
            
      For zz As Integer = 1 To 6
        
        ptr = zz - varSub
        If ptr < dtSubClasificacion.Rows.Count And ptr >= 0 Then
          If nCambio = 0 Then
            Me.Controls("btnSubClasif" & zz).BackColor = nColor1
            nCambio = 1
          Else
            Me.Controls("btnSubClasif" & zz).BackColor = nColor2
            nCambio = 0
          End If
          Me.Controls("btnSubClasif" & zz).Text = dtSubClasificacion.Rows(zz - varSub)("subclasificacion")
          Me.Controls("btnSubClasif" & zz).Visible = True
        Else
          Me.Controls("btnSubClasif" & zz).Visible = False
        End If  
      Next
    Catch ex As Exception
      logErrorFile("Error: " & ex.ToString())
    End Try
    
    
  End Sub
  
  ''' <summary>
  ''' Returns the trimmed string, or "" when dato is Nothing, because the Trim call then throws and
  ''' is caught.
  ''' </summary>
  Private Function cNull(dato As String) As String    
    Try
      Return dato.Trim()
    Catch
      Return ""
    End Try  
  End Function
  
  Private Sub MyMessage(mensaje As String)
    ' Builds the script parameters in the same "?Name=value" format that ObtieneParametro reads,
    ' passing the message text as is.
    EjecutaNetScript( "MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
  End Sub
  
  ''' <summary>
  ''' Finds a named value in MyParameters, written as "?Name=value?Name2=value2", comparing names
  ''' case-insensitively. Returns "" when MyParameters is empty or the name is absent. The name is
  ''' cut with Mid from position 2, so the string must begin with "?".
  ''' </summary>
  Public Function ObtieneParametro(strParametro As String) As String
    
    Dim fin As Integer
    Dim longitud As Integer
    
    Dim EncuentraParametro As String
    
    Dim cadena As String
    Dim vuelta As Boolean
    
    '  ? Parameters    
    cadena = MyParameters
    vuelta = True
    If MyParameters = "" Then Return ""
    
    While vuelta 
      
      fin = cadena.IndexOf("?")
      longitud = cadena.IndexOf("=")
      
      If fin >= 0 And longitud >= 0 Then
      
        ' Trace for "?R_MOSTRARTODO=SI?X=1": "?" is at index 0 and "=" at index 14, so Mid(cadena,
        ' 2, 13) gives "R_MOSTRARTODO".
        EncuentraParametro = Mid(cadena, fin + 2, longitud - 1)
      
        If UCase(EncuentraParametro) = UCase(strParametro) Then
          vuelta = False
        
          ' Skips past "=": Mid(cadena, 16) gives "SI?X=1", and the cut at the next "?" leaves
          ' "SI". The last value in the string runs to its end.
          fin = longitud + 2
          cadena = Mid(cadena, fin)
          longitud = cadena.IndexOf("?")
        
          If longitud >= 0 Then
            cadena = Mid(cadena, 1, longitud)
          End If  
        
        Else
          ' On no match, drops through "=" and resumes at the next "?": "?A=1?X=2" becomes "1?X=2"
          ' and then "?X=2", keeping the leading "?" that the name extraction expects.
          cadena = Mid(cadena, longitud + 2)
          fin = cadena.IndexOf("?")
          longitud = cadena.IndexOf("=")
          If fin >= 0 And longitud >= 0 Then
            cadena = Mid(cadena, fin + 1)
          Else
            vuelta = False
            cadena = ""
          End If
        End If
      Else
        vuelta = False
        cadena = ""
      End If
    
    End While
    
    Return cadena
  
  End Function  
  
  ''' <summary>
  ''' Loads the script named Procedimiento (its code, a date and references) from formatosdelta in
  ''' the scripts database and runs it through SQLCloudTools.RunAssembly, returning the script's
  ''' return value. It returns "" when no row matches and returns error text instead of throwing on
  ''' any failure, so callers get a string in every case.
  ''' </summary>
  Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
    
    Dim dtEvalRun As System.Data.DataTable
        
    Try
        
      ' This local shadows the sql field, which this routine does not use.
      Dim sql As New SQLCloudTools
      dtEvalRun = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
      
      If dtEvalRun Is Nothing = True OrElse dtEvalRun.Rows.Count = 0 Then
        Return ""
      End If
       If Referencias <> "" Then 
        ' Stored references have {app} replaced by AppPath and are appended after the caller's
        ' references with a ";" separator.
        Referencias = Referencias & ";" & Replace(dtEvalRun.Rows(0)("referencias").ToString(), "{app}", AppPath)
      Else
        Referencias = "" & Replace(dtEvalRun.Rows(0)("referencias").ToString(), "{app}", AppPath)
      End If   
      
      ' usufecha is converted to DateTime via its string form; a value that does not convert
      ' throws and ends in the error text below.
      Console.WriteLine( sql.RunAssembly( dtEvalRun.Rows(0)("codigo").ToString(), Procedimiento, CType(dtEvalRun.Rows(0)("usufecha").ToString(), System.DateTime), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString) )  
      Return sql.getReturnValue()
    
    Catch ex As Exception
      Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
    End Try  
    
  End Function
  
  Public Sub logErrorFile(sData As String)
    Dim eRaiz As String 
    sData = sData & vbCrLf
    ' Gives one file per day: "Log MENUCOMPONEN", the date as yyyyMMdd digits and ".txt", inside
    ' AppPath.
    eRaiz = String.Format("{0}\Log MENUCOMPONEN{1:yyyyMMdd}.txt", AppPath, DateTime.Now)
    Try
      ' Write failures are swallowed, so logging never raises from inside the Catch blocks that
      ' call it; the text still goes to the console.
      System.IO.File.AppendAllText(eRaiz, DateTime.Now.ToString() & " --- " & sData)
    Catch
    End Try          
    Console.Write(sData)
  End Sub   

    
  
End Class
